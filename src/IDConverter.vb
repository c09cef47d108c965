Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

''' <summary>
''' Turns numeric codes into display names for WPF bindings, with the converter parameter choosing
''' which category's table applies. Convert first checks that the value is numeric, then branches on
''' the parameter text. Inside the chosen category it compares the value with each code in turn.
''' Converting back always throws, so only one-way bindings can use it.
''' </summary>
Public Class IDConverter
    Implements IValueConverter

    ''' <summary>
    ''' Maps numeric codes to names by category: Tanktype 1-3, Water 1-3, Entry 1-2. Unknown codes,
    ''' unknown categories and non-numeric values all give empty text.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim sValues As String = ""
        ' This guard matters because the later tests compare an Object with integers late-bound.
        ' Text such as "abc" would raise a conversion error there instead of giving empty text.
        If IsNumeric(value) Then
            If IsNothing(parameter) Then
                ' A missing parameter becomes "" so that Select Case falls through to Case Else.
                parameter = ""
            End If

            Select Case parameter
                Case "Tanktype"
                    ' The comparison is late-bound, so the string "2" and the Double 2.0 both
                    ' match code 2, while 2.5 matches no code.
                    If value = 1 Then
                        sValues = "Aluminum"
                    ElseIf value = 2 Then
                        sValues = "Steel"
                    ElseIf value = 3 Then
                        sValues = "Carbon"
                    Else
                        sValues = ""
                    End If
                Case "Water"
                    If value = 1 Then
                        sValues = "Salt"
                    ElseIf value = 2 Then
                        sValues = "Fresh"
                    ElseIf value = 3 Then
                        sValues = "Brackish"
                    Else
                        sValues = ""
                    End If
                Case "Entry"
                    If value = 1 Then
                        sValues = "Shore"
                    ElseIf value = 2 Then
                        sValues = "Boat"
                    Else
                        sValues = ""
                    End If
                Case Else
                    sValues = ""
            End Select
            Return sValues
        Else
            Return ""
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
