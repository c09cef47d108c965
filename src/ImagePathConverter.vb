' Builds image paths for WPF bindings by putting a shared prefix in front of the bound value; only
' the forward conversion works.
Imports System.IO
Imports System.Windows.Data
Imports System.Globalization

Public Class ImagePathConverter
    Implements IValueConverter

    ''' <summary>
    ''' Shared by every instance; String.Format renders Nothing as empty text.
    ''' </summary>
    Private Shared path As String

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' With path "C:\img\" and value "a.png", this returns "C:\img\a.png".
        Return String.Format("{0}{1}", path, CStr(value))

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Throw New Exception("The method or operation is not implemented.")

    End Function
End Class
