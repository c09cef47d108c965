' Helpers for moving values between user input, SQL text and database fields. They escape text for
' SQL literals, replace DBNull with a default chosen by field type, and read numbers typed with
' either a comma or a period. AppPath gives the application's folder or the full path of its
' assembly.
Imports System.Reflection

Module Main

    Public Enum FTyp
        Text
        Zahl
        ZahlToText
        Dropdown
        Datum
        JaNein
        GetNothing
    End Enum

    Public Function SQLExpr(ByVal sExpr As String) As String
        Dim i As Integer
        i = -1
        Do
            ' Searching from i + 2 skips the quote just doubled. For "O'Neil", the quote is found
            ' at 2, the text becomes "O''Neil", the next search from 4 finds nothing, and the loop
            ' ends.
            i = InStr(i + 2, sExpr, "'")
            If i > 0 Then sExpr = Mid(sExpr, 1, i) + "'" + Mid(sExpr, i + 1)
        Loop Until i = 0

        ' Every comma becomes a period, including commas in ordinary text, not only decimal
        ' commas.
        sExpr = Replace(sExpr, ",", ".")
        SQLExpr = sExpr
    End Function

    Public Function NullCheck(ByVal Feld As Object, ByVal Typ As FTyp) As Object

        ' Dropdown and Datum take the final Else branch and also yield an empty string; any
        ' non-null value is returned unchanged.
        If IsDBNull(Feld) Then
            If Typ = FTyp.Text Then
                Return ""
            ElseIf Typ = FTyp.Zahl Then
                Return 0
            ElseIf Typ = FTyp.ZahlToText Then
                Return ""
            ElseIf Typ = FTyp.JaNein Then
                Return False
            ElseIf Typ = FTyp.GetNothing Then
                Return Nothing
            Else
                Return ""
            End If
        Else
            Return Feld
        End If

    End Function

    Public Function TextToDbl(ByVal TextStr As String) As Object

        ' Empty or non-numeric text gives DBNull, so the field can be written as NULL; IsNumeric
        ' follows the current culture.
        If TextStr = "" Then Return DBNull.Value

        If IsNumeric(TextStr) Then
            Return Double.Parse(TextStr)
        Else
            Return DBNull.Value
        End If


    End Function

    'Zahl als Double Wert zurückgeben
    '
    'Kann nur interpretieren, da es auch Kommas geben kann:
    'Div-Tauchnr: 1111-22-3,33

    Public Function ToKomma(ByVal Numwert) As Double
        Dim NStr As String


        Dim nfi As System.Globalization.NumberFormatInfo = System.Globalization.NumberFormatInfo.CurrentInfo
        ' Both comma and period become the culture's decimal separator, so "0,75" and "0.75" both
        ' give 0.75; "1.234,5" ends up with two separators and falls through to 0.
        NStr = Numwert.Replace(",", nfi.NumberDecimalSeparator)
        NStr = NStr.Replace(".", nfi.NumberDecimalSeparator)

        'Kommazahlen wie z.B 0,75 auch akzeptieren als Eingabe.
        If IsNumeric(NStr) Then
            Return CDbl(NStr)
        End If

        ' Non-numeric input yields 0 and raises no error.
        Return 0

    End Function

    Public Function AppPath(Optional ByVal WithFilename As Boolean = False) As String
        If Not WithFilename Then
            Return My.Application.Info.DirectoryPath
        Else
            Return Assembly.GetExecutingAssembly.Location
        End If

    End Function

End Module
