Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

Public Class PhotoConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' A late-bound comparison, made for numbers only. Positive values pass through unchanged;
        ' anything else, DBNull too, becomes the string "0".
        If IsNumeric(value) AndAlso value > 0 Then
            Return value
        Else
            Return "0"
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
