Imports AstroSubscribeDLL
Imports Xunit

''' <summary>
''' Expected values come from published sources, not from this code: geocentric longitudes at
''' J2000.0 (1 January 2000, 12:00 UT) from the Astronomical Almanac, Placidus cusps for
''' Greenwich (51.48 N) worked out from RAMC 280.46 and obliquity 23.439, the KP sub table and
''' Delhi's sunrise and sunset of 21 June 2024.
''' </summary>
Public Class AstroCalTests
    Friend Shared Sub Near(expected As Double, actual As Double, Optional tolerance As Double = 0.05)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    Private Shared Function Western(Optional trueNode As Boolean = False) As astrocal
        Return New astrocal(astrocal.TypeOfMethod.western, astrocal.TypeOfAyan.sayan, astrocal.TypeofChart.birth, trueNode)
    End Function

    <Fact>
    Public Sub PlanetsAtJ2000MatchTheEphemeris()
        Dim chart = Western()
        chart.planetcal(1, 1, 2000, 12.0, 0, 0, 51.48)
        Dim expected = {280.38, 223.32, 327.96, 271.89, 25.25, 241.57, 40.4, 125.04, 305.04, 314.81, 303.19, 251.45}
        Dim tolerance = {0.05, 0.2, 0.2, 0.2, 0.2, 0.2, 0.2, 0.05, 0.05, 0.5, 0.5, 0.5}
        For i = 1 To 12
            Assert.InRange(CDbl(chart.planetvalue(i)), expected(i - 1) - tolerance(i - 1), expected(i - 1) + tolerance(i - 1))
        Next
        ' Saturn turned direct on 12 January 2000; Mars and Jupiter were direct.
        Assert.True(chart.planetretro(7))
        Assert.False(chart.planetretro(3))
        Assert.False(chart.planetretro(1))
    End Sub

    <Fact>
    Public Sub TrueNodeAndAyanamsaShiftTheLongitudes()
        Dim trueNode = Western(True)
        trueNode.planetcal(1, 1, 2000, 12.0, 0, 0, 51.48)
        ' The true node stood near 123.95 at J2000.0, the mean node at 125.04.
        Assert.InRange(CDbl(trueNode.planetvalue(8)), 123.85, 124.05)
        Assert.Equal(CDbl(trueNode.planetvalue(8)) + 180, CDbl(trueNode.planetvalue(9)), 6)
        ' 03:00 in zone +5.5 on 2 January is 21:30 UT on 1 January: the node is that of the UT date.
        Dim local = Western(True), utc = Western(True)
        local.planetcal(2, 1, 2000, 3.0, 5.5, 77.2, 28.6)
        utc.planetcal(1, 1, 2000, 21.5, 0, 77.2, 28.6)
        Assert.Equal(CDbl(utc.planetvalue(8)), CDbl(local.planetvalue(8)), 6)

        ' Lahiri was 23 deg 51' (23.857) at 2000.0: the Vedic Sun is the tropical one less that.
        Dim vedic As New astrocal(astrocal.TypeOfMethod.vedic, astrocal.TypeOfAyan.Lahiri, astrocal.TypeofChart.birth, False)
        vedic.planetcal(1, 1, 2000, 12.0, 0, 0, 51.48)
        Assert.InRange(280.38 - CDbl(vedic.planetvalue(1)), 23.8, 23.92)
        For Each ayan In {astrocal.TypeOfAyan.Kpold, astrocal.TypeOfAyan.KpNew, astrocal.TypeOfAyan.Raman, astrocal.TypeOfAyan.kpstline}
            Dim kp As New astrocal(astrocal.TypeOfMethod.Kp, ayan, astrocal.TypeofChart.birth, False)
            kp.planetcal(1, 1, 2000, 12.0, 0, 0, 51.48)
            Near(280.38 - kp.ayanamsha(ayan, 1.0, 2000.0), CDbl(kp.planetvalue(1)))
        Next
        ' kpstline takes the chart's own date, not the one an earlier housecal left behind.
        Dim stale As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.kpstline, astrocal.TypeofChart.birth, False)
        stale.housecal(1, 1, 1950, 12.0, 0, 0, 51.48)
        stale.planetcal(1, 1, 2000, 12.0, 0, 0, 51.48)
        Near(280.38 - stale.ayanamsha(astrocal.TypeOfAyan.kpstline, 1.0, 2000.0), CDbl(stale.planetvalue(1)))
    End Sub

    <Fact>
    Public Sub WesternCuspsArePlacidus()
        Dim chart = Western()
        chart.housecal(1, 1, 2000, 12.0, 0, 0, 51.48)
        Dim expected = {24.28, 61.15, 82.03, 99.61, 119.06, 147.7}
        For i = 1 To 6
            Near(expected(i - 1), CDbl(chart.housevalue(i)))
            Near(expected(i - 1) + 180, CDbl(chart.housevalue(i + 6)))
        Next
        ' housevalue(i, relation) counts relation - 1 houses on from i.
        Assert.Equal(CDbl(chart.housevalue(1)), CDbl(chart.housevalue(11, 3)))
    End Sub

    <Fact>
    Public Sub KpCuspsArePlacidusLessTheAyanamsa()
        Dim kp As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.birth, False)
        kp.housecal(1, 1, 2000, 12.0, 0, 0, 51.48)
        Dim western = {24.28, 61.15, 82.03, 99.61, 119.06, 147.7}
        For i = 1 To 6
            Near(western(i - 1) - kp.chart_ayan, CDbl(kp.housevalue(i)))
        Next
    End Sub

    <Fact>
    Public Sub VedicCuspsSplitEachQuadrantEqually()
        Dim vedic As New astrocal(astrocal.TypeOfMethod.vedic, astrocal.TypeOfAyan.Lahiri, astrocal.TypeofChart.birth, False)
        vedic.housecal(1, 1, 2000, 12.0, 0, 0, 51.48)
        Dim c = Enumerable.Range(0, 14).Select(Function(i) If(i = 0 Or i = 13, 0.0, CDbl(vedic.housevalue(i)))).ToArray()
        ' Ascendant and MC as for Placidus, less Lahiri.
        Near(24.28 - vedic.chart_ayan, c(1))
        Near(279.61 - vedic.chart_ayan, c(10))
        Assert.Equal(c(2) - c(1), c(3) - c(2), 6)
        Assert.Equal((c(4) - c(1)) / 3, c(2) - c(1), 6)
        Assert.Equal(c(5) - c(4), c(6) - c(5), 6)

        ' Without Bhava Madhya each cusp moves back to the midpoint before it.
        vedic.housecal(1, 1, 2000, 12.0, 0, 0, 51.48, False)
        For i = 2 To 6
            Assert.Equal((c(i - 1) + c(i)) / 2, CDbl(vedic.housevalue(i)), 6)
        Next
        Assert.Equal(((c(6) + c(7)) / 2 + 180) Mod 360, CDbl(vedic.housevalue(1)), 6)
    End Sub

    <Fact>
    Public Sub GmtBeforeMidnightRollsBackToThePreviousYear()
        Dim local = Western(), utc = Western()
        ' 03:00 in zone +5.5 on 1 January 2000 is 21:30 UT on 31 December 1999.
        local.housecal(1, 1, 2000, 3.0, 5.5, 77.2, 28.6)
        utc.housecal(31, 12, 1999, 21.5, 0, 77.2, 28.6)
        Assert.Equal(21.5, local.chart_GMT, 6)
        Assert.Equal(utc.chart_ST, local.chart_ST, 6)
        Assert.Equal(CDbl(utc.housevalue(1)), CDbl(local.housevalue(1)), 6)
        ' And past midnight forward: 23:00 in zone -3 on 31 December is 02:00 UT on 1 January.
        local.housecal(31, 12, 1999, 23.0, -3, 0, 51.48)
        utc.housecal(1, 1, 2000, 2.0, 0, 0, 51.48)
        Assert.Equal(2.0, local.chart_GMT, 6)
        Assert.Equal(utc.chart_ST, local.chart_ST, 6)
    End Sub

    <Fact>
    Public Sub KpHoraryCuspOneFollowsTheSubTable()
        Dim kp249 As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.Kp249, False)
        ' Number 2 starts at 0 deg 46' 40" (Ketu's sub of Ashwini), 249 at 357 deg 53' 20".
        kp249.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 2)
        Near(0.7778, CDbl(kp249.housevalue(1)), 0.005)
        kp249.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 249)
        Near(357.8889, CDbl(kp249.housevalue(1)), 0.005)
        Assert.Equal(CDbl(kp249.housevalue(1)) - 180, CDbl(kp249.housevalue(7)), 6)

        Dim kp2193 As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.Kp2193, False)
        ' The first sub-sub of Ashwini spans 7 x 7 / 1080 deg.
        kp2193.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 2)
        Near(49.0 / 1080, CDbl(kp2193.housevalue(1)), 0.005)
        kp2193.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 2193)
        Assert.InRange(CDbl(kp2193.housevalue(1)), 359.0, 360.0)
    End Sub

    <Fact>
    Public Sub KpNumbersOutOfRangeAreRefused()
        Dim kp249 As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.Kp249, False)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() kp249.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() kp249.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 250))
        Dim kp2193 As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.Kp2193, False)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() kp2193.kphousecal(1, 1, 2000, 12.0, 0, 0, 51.48, 2194))
    End Sub

    <Fact>
    Public Sub SunriseAndSunsetInDelhi()
        Dim chart = Western()
        ' 21 June 2024, New Delhi: sunrise 05:24, sunset 19:22 IST.
        Near(5.4, chart.FindSunRiseTime(77.21, 28.61, 21, 6, 2024, 5.5))
        Near(19.37, chart.FindSunSetTime(77.21, 28.61, 21, 6, 2024, 5.5))
        Assert.Throws(Of ArgumentException)(Sub() chart.FindSunRiseTime(18.9, 69.6, 21, 6, 2024, 1))
        Assert.Throws(Of ArgumentException)(Sub() chart.FindSunSetTime(18.9, -67.0, 21, 6, 2024, 1))
    End Sub

    <Fact>
    Public Sub CalculationsNeedInitialization()
        Dim chart As New astrocal()
        Assert.Throws(Of InvalidOperationException)(Sub() chart.planetcal(1, 1, 2000, 12.0, 0, 0, 51.48))
    End Sub

    <Fact>
    Public Sub FortunaByDayAndByNight()
        Dim chart = Western()
        ' Ascendant 100, Moon 200, Sun 50: by day 100 + 200 - 50, by night 100 + 50 - 200.
        Assert.Equal(250.0, chart.FortunaValue(12, 6, 18, 50, 200, 100), 6)
        Assert.Equal(310.0, chart.FortunaValue(22, 6, 18, 50, 200, 100), 6)
        Assert.Equal(310.0, chart.FortunaValue(5.9, 6, 18, 50, 200, 100), 6)
    End Sub

    <Fact>
    Public Sub DateAndAngleHelpers()
        Dim chart = Western()
        Assert.Equal(2451545.0, chart.julian(1, 1, 2000))
        Dim d, m, y As Integer, h As Double
        chart.julianToDate(2460763.5, d, m, y, h)
        Assert.Equal({29, 3, 2025}, {d, m, y})
        Assert.Equal(0.0, h, 6)
        Assert.True(chart.blnLeapYear(2000))
        Assert.False(chart.blnLeapYear(1900))
        Assert.True(chart.blnLeapYear(2024))
        Assert.Equal(2000 + 184 / 365.25, chart.DecimalYear(2000, 7, 2), 9)
        ' 12.3456 deg is 12 deg 20' 44".
        Assert.Equal({12, 20, 44}, {chart.degOfLong(12.3456), chart.minOfLong(12.3456), chart.secOfLong(12.3456)})
        ' Lahiri at J2000.0 is 23 deg 51' 25" = 23.857, by both overloads.
        Near(23.857, chart.ayanamsha(astrocal.TypeOfAyan.Lahiri, 1.0), 0.005)
        Near(23.857, chart.ayanamsha(astrocal.TypeOfAyan.Lahiri, 1, 1, 2000, 17.5, 5.5), 0.005)
        Assert.Equal(0.0, chart.ayanamsha(astrocal.TypeOfAyan.sayan, 1, 1, 2000, 12.0, 0))
    End Sub
End Class
