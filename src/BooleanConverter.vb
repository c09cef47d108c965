Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

''' <summary>
''' Turns a bound value into the display text "Yes" or "No" for WPF bindings, leaving the decision
''' to the shared NullCheck helper in its FTyp.JaNein mode. Converting back always throws, so only
''' one-way bindings can use this converter.
''' </summary>
Public Class BooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Shows "Yes" only when NullCheck with FTyp.JaNein returns True; any other result shows
        ' "No".
        If NullCheck(value, FTyp.JaNein) = True Then
            Return "Yes"
        Else
            Return "No"
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
