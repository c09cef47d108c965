Imports WPFViewer
Imports Xunit

''' <summary>
''' ProfileBuilder reads back what its Append methods wrote: the samples that Profile.DrawProfile
''' turns into the profile view's points.
''' </summary>
Public Class ProfileBuilderTests

    <Fact>
    Public Sub DepthProfileGivesItsDepthsAndFigures()
        ' The Append methods add one sample each to their profile; CalcValues must run before the
        ' counts, samples and figures are read.
        Dim clsProfileB As New ProfileBuilder
        clsProfileB.Append1(12.5)
        clsProfileB.Append1(25.25, True, False, True, False, True)
        clsProfileB.Append1(18.5)
        ' Interval is in seconds, so DiveTime counts 3 * 20 = 60 s as 1.
        clsProfileB.Interval = 20
        clsProfileB.CalcValues()

        Assert.Equal(3, clsProfileB.ProfilePoints(1))
        ' Samples are numbered from 1, as Profile.DrawProfile reads them, and come back as Single.
        Assert.Equal(12.5F, clsProfileB.GetDepth(1))
        Assert.Equal(25.25F, clsProfileB.GetDepth(2))
        Assert.Equal(18.5F, clsProfileB.GetDepth(3))
        Assert.Equal(25.25F, clsProfileB.MaxDepth)
        ' AvgDepth is the mean of the three depths: (12.5 + 25.25 + 18.5) / 3 = 18.75.
        Assert.Equal(18.75F, clsProfileB.AvgDepth)
        Assert.Equal(1, clsProfileB.DiveTime)
    End Sub

    <Fact>
    Public Sub SecondProfileGivesTemperaturePressureAndRBT()
        Dim clsProfileB As New ProfileBuilder
        clsProfileB.Append2(21.5, 200, 1, 45)
        clsProfileB.Append2(18.5, 150.5, 1, 30)
        clsProfileB.CalcValues()

        ' Profile 2 keeps the temperature, tank 1 pressure and RBT of each sample; MinTemp and
        ' MaxTemp span its temperatures.
        Assert.Equal(2, clsProfileB.ProfilePoints(2))
        Assert.Equal(21.5F, clsProfileB.GetTemperature(1))
        Assert.Equal(18.5F, clsProfileB.GetTemperature(2))
        Assert.Equal(200.0F, clsProfileB.GetPress1(1))
        Assert.Equal(150.5F, clsProfileB.GetPress1(2))
        Assert.Equal(45.0F, clsProfileB.GetRBT(1))
        Assert.Equal(30.0F, clsProfileB.GetRBT(2))
        Assert.Equal(18.5F, clsProfileB.MinTemp)
        Assert.Equal(21.5F, clsProfileB.MaxTemp)
    End Sub

    <Fact>
    Public Sub ThirdProfileGivesTanksTwoAndThreeAndHeartrate()
        Dim clsProfileB As New ProfileBuilder
        clsProfileB.Append3(180.5, 95, 120, 0)
        clsProfileB.Append3(170, 90.5, 98, 0)
        clsProfileB.CalcValues()

        Assert.Equal(2, clsProfileB.ProfilePoints(3))
        ' The first three arguments of Append3 are tank 2, tank 3 and heart rate.
        Assert.Equal(180.5F, clsProfileB.GetPress2(1))
        Assert.Equal(90.5F, clsProfileB.GetPress3(2))
        Assert.Equal(120.0F, clsProfileB.GetHeartrate(1))
        Assert.Equal(98.0F, clsProfileB.GetHeartrate(2))
    End Sub

    <Fact>
    Public Sub EmptyProfileGivesZero()
        ' With no samples, the count is 0 and each getter gives 0 even for sample 1, a call that
        ' DrawProfile never makes because it stops on a count of 0.
        Dim clsProfileB As New ProfileBuilder
        clsProfileB.CalcValues()
        Assert.Equal(0, clsProfileB.ProfilePoints(1))
        Assert.Equal(0.0F, clsProfileB.GetDepth(1))
        Assert.Equal(0.0F, clsProfileB.GetTemperature(1))
        Assert.Equal(0.0F, clsProfileB.GetHeartrate(1))
    End Sub
End Class
