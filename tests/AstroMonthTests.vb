Imports AstroSubscribeDLL
Imports Xunit

''' <summary>
''' Published dates: new moons of 29 March 2025 (10:58 UT) and 17 July 2023 (18:32 UT), full
''' moon of 14 March 2025 (06:55 UT); Chaitra 2025 begins at the first, 2023's Adhika Shravana
''' at the second. Places: New Delhi, zone +5.5.
''' </summary>
Public Class AstroMonthTests
    Private ReadOnly month As New AstroMonth()
    Private ReadOnly sun As AstroMonth.LonProvider = month.CreateSunLonProvider(5.5, 77.2, 28.6)
    Private ReadOnly moon As AstroMonth.LonProvider = month.CreateMoonLonProvider(5.5, 77.2, 28.6)
    Private Const NewMoon2025 As Double = 2460763.957   ' 29 March 2025, 10:58 UT
    Private Const FullMoon2025 As Double = 2460748.789   ' 14 March 2025, 06:55 UT
    Private Const NewMoon2023 As Double = 2460143.272   ' 17 July 2023, 18:32 UT

    <Fact>
    Public Sub ChaitraOf2025StartsAtTheMarchNewMoon()
        Dim chaitra = month.FindAmantaChaitra(2025, 5.5, 77.2, 28.6)
        Assert.Equal("Chaitra", chaitra.Name)
        AstroCalTests.Near(NewMoon2025, chaitra.StartJD, 0.01)
        Assert.InRange(chaitra.EndJD - chaitra.StartJD, 29.2, 29.9)
        ' On 29 March 2025 the new moon falls at 16:28 IST: Phalguna ends that morning.
        Assert.Equal("Phalguna", month.GetIndianMonthName(29, 3, 2025, 6.0, 5.5, 77.2, 28.6))
        Assert.Equal("Chaitra", month.GetIndianMonthName(29, 3, 2025, 18.0, 5.5, 77.2, 28.6))
    End Sub

    <Fact>
    Public Sub AdhikaShravanaOf2023()
        Dim months = month.BuildLunarMonths(month.julian(1, 7, 2023), month.julian(1, 8, 2023), 5.5, 77.2, 28.6)
        AstroCalTests.Near(NewMoon2023, months(0).StartJD, 0.01)
        Assert.Equal("Adhika Shravana", months(0).Name)
        Assert.True(months(0).IsAdhika)
        Assert.False(months(0).IsKshaya)
        ' 1 August 2023, noon IST, lies in that month.
        Dim names = month.GetBothIndianMonthNames(1, 8, 2023, 12.0, 5.5, 77.2, 28.6)
        Assert.Equal("Adhika Shravana", names.Amanta)
        Assert.Equal("Adhika Shravana", month.GetIndianMonthName(1, 8, 2023, 12.0, 5.5, 77.2, 28.6))
        Assert.Equal(names.Purnimanta, month.GetIndianMonthName(1, 8, 2023, 12.0, 5.5, 77.2, 28.6, False))
        Assert.Equal(names.ToString(), month.MonthNamesAt(month.julian(1, 8, 2023) - 0.5 + 6.5 / 24, 5.5, 77.2, 28.6).ToString())
        Assert.Contains("Previous New Moon", month.GetMonthBoundaryDiagnostics(1, 8, 2023, 12.0, 5.5, 77.2, 28.6))
    End Sub

    <Fact>
    Public Sub MonthJumpNamesAdhikaAndKshaya()
        ' Made-up skies: the moon gains 12 deg a day; the sun stays in one sign, or crosses two.
        Dim moonLon As AstroMonth.LonProvider = Function(jd) (jd - 1000.0) * 12.0
        Dim still As AstroMonth.LonProvider = Function(jd) 15.0
        Dim fast As AstroMonth.LonProvider = Function(jd) 25.0 + (jd - 1000.0) * 1.5
        Dim adhika = month.BuildLunarMonths(1001.0, 1020.0, still, moonLon)(0)
        Assert.True(adhika.IsAdhika)
        Assert.StartsWith("Adhika ", adhika.Name)
        Dim kshaya = month.BuildLunarMonths(1001.0, 1020.0, fast, moonLon)(0)
        Assert.True(kshaya.IsKshaya)
        Assert.StartsWith("Kshaya ", kshaya.Name)
    End Sub

    <Fact>
    Public Sub NewAndFullMoonsAroundMarch2025()
        Dim jd = month.julian(20, 3, 2025)
        AstroCalTests.Near(NewMoon2025, month.NextNewMoon(jd, sun, moon), 0.01)
        AstroCalTests.Near(FullMoon2025, month.PrevFullMoon(jd, sun, moon), 0.01)
        AstroCalTests.Near(NewMoon2025, month.PrevNewMoon(jd + 10, sun, moon), 0.01)
        AstroCalTests.Near(FullMoon2025, month.NextFullMoon(jd - 10, sun, moon), 0.01)
        Dim d, m, y As Integer, h As Double
        month.JDToDate(month.NextNewMoon(jd, sun, moon), d, m, y, h)
        Assert.Equal({29, 3, 2025}, {d, m, y})
        AstroCalTests.Near(11.0, h, 0.1)
    End Sub

    <Fact>
    Public Sub TithiPakshaAndSigns()
        Assert.Equal(1, month.TithiIndex(100, 105))
        Assert.Equal(2, month.TithiIndex(100, 112))
        Assert.Equal(30, month.TithiIndex(100, 99))
        Assert.Equal("Shukla", month.Paksha(100, 279))
        Assert.Equal("Krishna", month.Paksha(100, 281))
        Assert.Equal(0, month.SolarSign(359.9 + 0.2))
        Assert.Equal(11, month.SolarSign(-1))
        Assert.Equal("Chaitra", month.LunarMonthName(5))
        Assert.Equal("Phalguna", month.LunarMonthName(4))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() month.LunarMonthName(12))
        ' The next tithi after the 2025 new moon begins when the moon is 12 deg ahead, about 22 h on.
        Dim change = month.NextTithiChange(NewMoon2025 + 0.01, sun, moon)
        Assert.InRange(change - NewMoon2025, 0.7, 1.2)
        Assert.Equal(2, month.TithiIndex(sun(change + 0.01), moon(change + 0.01)))
    End Sub
End Class
