' Turns a bound value into display text for one-way bindings. A value with three pipe-separated
' parts of date, time and minutes becomes a start and end time range. A date followed by a
' non-date becomes a short date. A value with any other number of parts becomes a short time.
' Values that don't parse, and any exception, give an empty string.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Math

Public Class DateTimeConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim dtd As Date
        Dim vntSplit() As Object
        Dim sSD As String = ""

        Try
            vntSplit = Split(CStr(value), "|")
            ' Only exactly three parts take this path. Two or four parts fall to the branch below,
            ' where the whole string must parse as a date.
            If UBound(vntSplit) = 2 Then
                If IsDate(vntSplit(0)) And IsDate(vntSplit(1)) Then
                    'date with time and time sum
                    dtd = CDate(vntSplit(0) & " " & vntSplit(1))
                    sSD = dtd.ToShortTimeString()
                    ' A start of 08:00 plus 90 minutes shows 08:00 - 09:30. A non-numeric third
                    ' part throws here, and the Catch returns empty text, dropping the start time
                    ' already in sSD.
                    dtd = dtd.AddMinutes(CDbl(vntSplit(2)))
                    sSD = sSD + " - " + dtd.ToShortTimeString()
                ElseIf IsDate(vntSplit(0)) And Not IsDate(vntSplit(1)) Then
                    dtd = CDate(vntSplit(0))
                    sSD = dtd.ToShortDateString()
                Else
                    sSD = ""
                End If
            Else
                ' A value without three parts shows only its time of day.
                If IsDate(value) Then
                    dtd = CDate(value)
                    sSD = dtd.ToShortTimeString()
                Else
                    sSD = ""
                End If
            End If

        Catch ex As Exception
            sSD = ""
        End Try

        Return sSD
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("The method or operation is not implemented.")
    End Function
End Class
