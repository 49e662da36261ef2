Imports System.Globalization
Imports System.Windows.Forms
Imports AstroSubscribeDLL

''' <summary>
''' Does the main astrology program's part: the chart is computed only with a valid licence,
''' otherwise the activation dialog opens.
''' Usage: AstroExample.exe dd/MM/yyyy HH:mm timezone longitude latitude
''' </summary>
Module Program
    Sub Main(args As String())
        ' The constructor runs the licence check before LicenseValidity is read below; False keeps
        ' the moon's mean node in slots 8 and 9.
        Dim chart As New astrocal(astrocal.TypeOfMethod.Kp, astrocal.TypeOfAyan.KpNew, astrocal.TypeofChart.birth, False)
        If Not astrocal.LicenseValidity Then
            Console.WriteLine("No valid licence: opening the activation dialog.")
            Application.Run(New FormActivation())
            Return
        End If
        If args.Length < 5 Then
            Console.WriteLine("Usage: AstroExample.exe dd/MM/yyyy HH:mm timezone longitude latitude")
            Return
        End If

        Dim inv = CultureInfo.InvariantCulture
        Dim birth = DateTime.ParseExact(args(0) & " " & args(1), "dd/MM/yyyy HH:mm", inv)
        ' Clock time as decimal hours, e.g. 14:30 gives 14.5; the calculations subtract tz from it
        ' to reach GMT.
        Dim localTime As Double = birth.Hour + birth.Minute / 60.0
        ' Longitude is east positive, as sideraltime and the sunrise routines expect.
        Dim tz = Single.Parse(args(2), inv), lon = Double.Parse(args(3), inv), lat = Double.Parse(args(4), inv)
        Dim show = Function(x As Double) $"{chart.degOfLong(x),3}° {chart.minOfLong(x):00}' {chart.secOfLong(x):00}"""

        ' Slot order 1 to 12 matches names, so names(i - 1) labels slot i; planetcal must run
        ' before planetvalue and planetretro are read.
        chart.planetcal(birth.Day, birth.Month, birth.Year, localTime, tz, lon, lat)
        Dim names = {"Sun", "Moon", "Mars", "Mercury", "Jupiter", "Venus", "Saturn", "Rahu", "Ketu", "Uranus", "Neptune", "Pluto"}
        For i = 1 To 12
            Console.WriteLine($"{names(i - 1),-8} {show(chart.planetvalue(i))} {If(chart.planetretro(i), "R", "")}")
        Next
        ' With TypeOfMethod.Kp, cusps 2, 3, 5 and 6 come from Placidus, and cusps 7 to 12 are the
        ' points opposite cusps 1 to 6.
        chart.housecal(birth.Day, birth.Month, birth.Year, localTime, tz, lon, lat)
        For i = 1 To 12
            Console.WriteLine($"Cusp {i,-3} {show(chart.housevalue(i))}")
        Next
        ' Both sun routines throw beyond 66.5 degrees latitude or when the sun neither rises nor
        ' sets.
        Dim hm = Function(h As Double) TimeSpan.FromHours(h).ToString("hh\:mm")
        Console.WriteLine($"Sunrise {hm(chart.FindSunRiseTime(lon, lat, birth.Day, birth.Month, birth.Year, tz))}, sunset {hm(chart.FindSunSetTime(lon, lat, birth.Day, birth.Month, birth.Year, tz))}")
        Dim months = New AstroMonth().GetBothIndianMonthNames(birth.Day, birth.Month, birth.Year, localTime, tz, lon, lat)
        Console.WriteLine($"Month: {months.Amanta} (Amanta), {months.Purnimanta} (Purnimanta)")
    End Sub
End Module
