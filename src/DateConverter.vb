' Formats a bound value as a short date for one-way bindings. Anything IsDate accepts becomes a
' date string, and anything else, Nothing included, becomes an empty string. ConvertBack always
' throws.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

Public Class DateConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If IsDate(value) Then
            ' ToShortDateString follows the thread's current culture, not the culture argument.
            Return CDate(value).ToShortDateString()
        Else
            Return ""
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
