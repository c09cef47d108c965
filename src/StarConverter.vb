Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

''' <summary>
''' Turns a numeric rating code into a word for WPF bindings. Convert checks that the value is
''' numeric, then matches it by Select Case against the three codes and returns at the first match.
''' Converting back always throws, so only one-way bindings can use it.
''' </summary>
Public Class StarConverter
    Implements IValueConverter

    ''' <summary>
    ''' Rating codes map to 1 Good, 2 Average, 3 Bad. Any other number, such as 1.5 or 4, and any
    ''' non-numeric value gives empty text.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If IsNumeric(value) Then
            ' Select Case compares the Object late-bound, so the string "2" matches Case 2 just as
            ' the Integer 2 does.
            Select Case value
                Case 1
                    Return "Good"
                Case 2
                    Return "Average"
                Case 3
                    Return "Bad"
                Case Else
                    Return ""
            End Select
        Else
            Return ""
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
