' Rounds a bound number for one-way bindings. The binding parameter gives the number of decimals,
' one by default. Non-numeric values become DBNull. ConvertBack always throws.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

Public Class NumericConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim ndigit As Integer

        If IsNumeric(parameter) Then
            ' CInt rounds the parameter, so "2" gives two decimals. Math.Round rejects values
            ' below 0 or above 15.
            ndigit = CInt(parameter)
        Else
            ndigit = 1
        End If

        If IsNumeric(value) Then
            ' Midpoints round to even, so 2.5 with parameter 0 gives 2.
            Return Round(CDbl(value), ndigit)
        Else
            Return DBNull.Value
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
