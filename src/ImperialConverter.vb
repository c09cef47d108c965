' Converts a bound quantity between metric and imperial units for one-way bindings. The binding
' parameter picks a member of ImperialConvert.impConvert, which chooses both the call made on
' clsImpConv and the number of decimals kept. The two volume cases expect a string "x|y", where y
' is the quantity. The result is rounded before it is returned. A missing parameter, or a value
' that is neither numeric nor contains "|", gives DBNull.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

Public Class ImperialConverter
    Implements IValueConverter
    ''' <summary>
    ''' A single converter object, reused for every value this instance converts.
    ''' </summary>
    Private clsImpConv As New ImperialConvert

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim ndigit As Integer
        Dim vntArr() As Object
        Dim dblValues As Double

        ' Only numbers, or non-null values whose text contains a pipe, are converted. Everything
        ' else falls to DBNull below.
        If IsNumeric(value) Or (Not IsNothing(value) AndAlso value.ToString.Contains("|")) Then
            If IsNothing(parameter) Then
                ' A missing parameter is set to 99, which Case 99 below answers with DBNull.
                parameter = 99
            End If

            ' The parameter is compared late-bound against the enum values. Each case fixes the
            ' decimals: one for lengths and temperatures, none for pressure, weight and volume.
            Select Case parameter
                Case ImperialConvert.impConvert.MeterToFeet
                    ndigit = 1
                    dblValues = clsImpConv.impConv(value, ImperialConvert.impConvert.MeterToFeet, ndigit, False, False, 0)
                Case ImperialConvert.impConvert.BarToPsi
                    ndigit = 0
                    dblValues = clsImpConv.impConv(value, ImperialConvert.impConvert.BarToPsi, ndigit, False, False, 0)
                Case ImperialConvert.impConvert.CelsiusToFahrenh
                    ndigit = 1
                    dblValues = clsImpConv.impConv(value, ImperialConvert.impConvert.CelsiusToFahrenh, ndigit, False, False, 0)
                Case ImperialConvert.impConvert.KgToLbs
                    ndigit = 0
                    dblValues = clsImpConv.impConv(value, ImperialConvert.impConvert.KgToLbs, ndigit, False, False, 0)
                Case ImperialConvert.impConvert.LiterToCuft
                    vntArr = Split(CStr(value), "|")
                    ' A non-numeric first part is replaced by "0" and passed as the last argument
                    ' of impConv, as a Single.
                    If Not IsNumeric(vntArr(0)) Then
                        vntArr(0) = "0"
                    End If
                    ' The second part is the quantity itself. If it isn't numeric, nothing is
                    ' converted.
                    If Not IsNumeric(vntArr(1)) Then
                        Return DBNull.Value
                    End If
                    ndigit = 0
                    dblValues = clsImpConv.impConv(vntArr(1), ImperialConvert.impConvert.LiterToCuft, ndigit, False, False, CSng(vntArr(0)))
                Case ImperialConvert.impConvert.CuftToLiter
                    vntArr = Split(CStr(value), "|")
                    If Not IsNumeric(vntArr(1)) Then
                        Return DBNull.Value
                    End If
                    ndigit = 0
                    ' This case returns the second part as it stands, rounded to a whole number,
                    ' without calling impConv.
                    dblValues = CDbl(vntArr(1))
                Case 99
                    Return DBNull.Value
                Case Else
                    ' Any other parameter returns the value itself, rounded to one decimal.
                    ndigit = 1
                    dblValues = CDbl(value)
            End Select
            ' Math.Round rounds midpoints to even, so 2.5 at zero decimals gives 2 and 3.5 gives
            ' 4.
            Return Round(dblValues, ndigit)
        End If
        Return DBNull.Value
    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
