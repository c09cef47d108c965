Imports System.Globalization
Imports WPFViewer
Imports Xunit

''' <summary>
''' Main's helpers for database fields, SQL text and typed numbers.
''' </summary>
Public Class MainTests

    <Fact>
    Public Sub NullCheckGivesEachTypeItsDefaultForANullField()
        ' Each FTyp gives its own default for DBNull: empty text for the text, number-to-text,
        ' dropdown and date kinds, Integer 0 for Zahl, False for JaNein and Nothing for
        ' GetNothing.
        Assert.Equal(Of Object)("", NullCheck(DBNull.Value, FTyp.Text))
        Assert.Equal(Of Object)(0, NullCheck(DBNull.Value, FTyp.Zahl))
        Assert.Equal(Of Object)("", NullCheck(DBNull.Value, FTyp.ZahlToText))
        Assert.Equal(Of Object)("", NullCheck(DBNull.Value, FTyp.Dropdown))
        Assert.Equal(Of Object)("", NullCheck(DBNull.Value, FTyp.Datum))
        Assert.Equal(Of Object)(False, NullCheck(DBNull.Value, FTyp.JaNein))
        Assert.Null(NullCheck(DBNull.Value, FTyp.GetNothing))
        ' A value that is not null comes back unchanged, whatever the type.
        For Each Typ As FTyp In [Enum].GetValues(GetType(FTyp))
            Assert.Equal(Of Object)(42, NullCheck(42, Typ))
        Next
    End Sub

    <Fact>
    Public Sub SQLExprDoublesQuotesAndTurnsCommasIntoPoints()
        ' Every single quote is doubled for SQL text, and a comma turns into a point even inside
        ' plain words: 3,5 becomes 3.5.
        Assert.Equal("O''Brien''s Reef 3.5", SQLExpr("O'Brien's Reef 3,5"))
        Assert.Equal("''''", SQLExpr("''"))
    End Sub

    <Fact>
    Public Sub ToKommaTakesCommaOrPointAsDecimalSeparator()
        ' The culture is switched for the test and restored in Finally, so other tests keep
        ' theirs.
        Dim Culture As CultureInfo = CultureInfo.CurrentCulture
        Try
            For Each Name As String In {"de-DE", "en-US"}
                CultureInfo.CurrentCulture = New CultureInfo(Name)
                ' Under both cultures, a comma and a point each read as the decimal separator.
                Assert.Equal(0.75, ToKomma("0,75"))
                Assert.Equal(0.75, ToKomma("0.75"))
                ' Text that does not parse as one number gives 0.
                Assert.Equal(0.0, ToKomma("1111-22-3,33"))
            Next
        Finally
            CultureInfo.CurrentCulture = Culture
        End Try
    End Sub
End Class
