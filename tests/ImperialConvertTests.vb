Imports WPFViewer
Imports Xunit
Imports Conv = WPFViewer.ImperialConvert.impConvert

''' <summary>
''' impConv, on which the grid's unit display and the number search rest.
''' </summary>
Public Class ImperialConvertTests
    Private ReadOnly clsImpConv As New ImperialConvert

    <Fact>
    Public Sub EachConversionRoundsToItsDigits()
        ' Assert.Equal(Of Object) compares with Equals, so each result must come back as a Double:
        ' 10 m gives 32.8 ft at one digit, and 200 bar gives 2901.0 psi even at zero digits.
        Assert.Equal(Of Object)(32.8, clsImpConv.impConv(10, Conv.MeterToFeet, 1))
        Assert.Equal(Of Object)(30.48, clsImpConv.impConv(100, Conv.FeetToMeter, 2))
        Assert.Equal(Of Object)(2901.0, clsImpConv.impConv(200, Conv.BarToPsi, 0))
        Assert.Equal(Of Object)(206.8, clsImpConv.impConv(3000, Conv.PsiToBar, 1))
        Assert.Equal(Of Object)(22.0, clsImpConv.impConv(10, Conv.KgToLbs, 1))
        Assert.Equal(Of Object)(9.98, clsImpConv.impConv(22, Conv.LbsToKg, 2))
        ' The temperature pair reverses: 25 °C gives 77 °F, and 77 °F gives 25 °C back.
        Assert.Equal(Of Object)(77.0, clsImpConv.impConv(25, Conv.CelsiusToFahrenh, 1))
        Assert.Equal(Of Object)(25.0, clsImpConv.impConv(77, Conv.FahrenhToCelsius, 1))
    End Sub

    <Fact>
    Public Sub TankVolumeUsesTheWorkingPressureWhenGiven()
        ' Without a working pressure, 12 gives 84.0; a working pressure of 200 in the sixth
        ' argument changes the factor, giving 84.81, and turns 80 back into 11.32.
        Assert.Equal(Of Object)(84.0, clsImpConv.impConv(12, Conv.LiterToCuft, 2))
        Assert.Equal(Of Object)(84.81, clsImpConv.impConv(12, Conv.LiterToCuft, 2, False, False, 200))
        Assert.Equal(Of Object)(12.0, clsImpConv.impConv(84, Conv.CuftToLiter, 2))
        Assert.Equal(Of Object)(11.32, clsImpConv.impConv(80, Conv.CuftToLiter, 2, False, False, 200))
    End Sub

    <Fact>
    Public Sub EmptyValuesGiveEmptyTextUnlessAskedOtherwise()
        ' A DBNull, Nothing or empty value gives empty text by default; True in the fifth argument
        ' keeps DBNull as it is, True in the fourth gives Nothing for Nothing, and empty text
        ' stays empty text either way.
        Assert.Equal(Of Object)("", clsImpConv.impConv(DBNull.Value, Conv.MeterToFeet, 1))
        Assert.Equal(Of Object)(DBNull.Value, clsImpConv.impConv(DBNull.Value, Conv.MeterToFeet, 1, False, True))
        Assert.Equal(Of Object)("", clsImpConv.impConv(Nothing, Conv.MeterToFeet, 1))
        Assert.Null(clsImpConv.impConv(Nothing, Conv.MeterToFeet, 1, True))
        Assert.Equal(Of Object)("", clsImpConv.impConv("", Conv.MeterToFeet, 1))
        Assert.Equal(Of Object)("", clsImpConv.impConv("", Conv.MeterToFeet, 1, True, True))
    End Sub

    <Fact>
    Public Sub NonNumericTextConvertsAsZero()
        ' Text that is no number converts as 0 °C, which is 32 °F.
        Assert.Equal(Of Object)(32.0, clsImpConv.impConv("warm", Conv.CelsiusToFahrenh, 1))
    End Sub
End Class
