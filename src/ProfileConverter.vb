Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

''' <summary>
''' Turns a bound value into a text flag for WPF bindings by passing it through the shared NullCheck
''' helper in its FTyp.Text mode. Converting back always throws, so only one-way bindings can use
''' it.
''' </summary>
Public Class ProfileConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Returns the strings "True" and "False", not Boolean values. "True" means NullCheck with
        ' FTyp.Text gave non-empty text.
        If NullCheck(value, FTyp.Text) <> "" Then
            Return "True"
        Else
            ' Only a result equal to the empty string reaches here; a result made only of spaces
            ' still counts as non-empty.
            Return "False"
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
