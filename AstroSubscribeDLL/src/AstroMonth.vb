Public Class AstroMonth
    Public Const EPS = 1 / 86400.0 ' One second
    'returns the julian date
    Public Function julian(ByVal d As Integer, ByVal M As Integer, ByVal y As Long) As Double
        Dim aa As Double, gy As Double
        gy = 12 * (y + 4800) + M - 3
        aa = (2 * (gy - Int(gy / 12) * 12) + 7 + 365 * gy) / 12
        aa = Int(aa) + d + Int(gy / 48) - 32083
        If (aa > 2299171) Then
            aa = aa + Int(gy / 4800) - Int(gy / 1200) + 38
        End If
        julian = aa
    End Function


    ''' <summary>
    ''' Convert a full Julian Date (fractional, UTC‐based) into Y/M/D hh:mm:ss
    ''' Valid for dates after 1582‐10‐15 (Gregorian).
    ''' </summary>
    ''' <param name="jd">Julian Date, e.g. 2460676.75</param>
    ''' <param name="day">Output DD</param>
    ''' <param name="month">Output MM</param>
    ''' <param name="year">Output YYYY</param>
    ''' <param name="hourDecimal">Output hh:mms in decimal (e.g. 18.5 → 18:30:00)</param>
    Public Sub JDToDate(ByVal jd As Double,
                    ByRef day As Integer,
                    ByRef month As Integer,
                    ByRef year As Integer,
                    ByRef hourDecimal As Double)
        ' 1) Offset to midnight‐based day numbering
        '    .5 then shifts to the previous midnight
        Dim Z As Long = CLng(Math.Floor(jd + 0.5))
        Dim dayFraction As Double = (jd + 0.5) - Z  ' fractional day

        ' 2) Gregorian reform correction
        Dim a As Long = 0
        If Z >= 2299161 Then
            a = CLng(Math.Floor((Z - 1867216.25) / 36524.25))
            Z = Z + 1 + a - CLng(Math.Floor(a / 4.0))
        End If

        ' 3) Standard Meeus constants
        Dim e As Long = Z + 1524
        Dim d As Long = CLng(Math.Floor((e - 122.1) / 365.25))
        Dim f As Long = CLng(Math.Floor(365.25 * d))
        Dim g As Long = CLng(Math.Floor((e - f) / 30.6001))

        ' 4) Day of month
        day = CInt(e - f - CLng(Math.Floor(30.6001 * g)))

        ' 5) Month
        If g <= 13 Then
            month = CInt(g - 1)
        Else
            month = CInt(g - 13)
        End If

        ' 6) Year (adjust for BC/AD transition)
        If month > 2 Then
            year = CInt(d - 4716)
        Else
            year = CInt(d - 4715)
        End If

        ' 7) Time: dayFraction is fraction of *current* day
        '    multiply by 24 to get decimal hours
        hourDecimal = dayFraction * 24
    End Sub

    ' ------------------------------------------------------------------------
    ' HELPER: Normalize any angle (deg) into [0, 360).
    ' ------------------------------------------------------------------------
    Private Function Norm(ByVal deg As Double) As Double
        deg = deg Mod 360
        If deg < 0 Then deg += 360
        Return deg
    End Function

    ' ------------------------------------------------------------------------
    ' HELPER: floor(dividend/divisor)
    ' ------------------------------------------------------------------------
    Private Function FloorDiv(ByVal dividend As Double, ByVal divisor As Double) As Integer
        Return CInt(Math.Floor(dividend / divisor))
    End Function

    ' ------------------------------------------------------------------------
    ' TITHI INDEX: 1 (Shukla Pratipada) through 30 (Amavasya)
    ' – ΔL = 0°  → Tithi 1, ΔL = 12°→ Tithi 2, …, ΔL = 348°→ Tithi 30
    ' ------------------------------------------------------------------------
    Public Function TithiIndex(ByVal sidLonSun As Double,
                           ByVal sidLonMoon As Double) As Integer
        Dim dL As Double = Norm(sidLonMoon - sidLonSun) ' Δlongitude ∈[0,360)
        Return FloorDiv(dL, 12.0) + 1                   ' integer division by 12°, + 1
    End Function

    ' ------------------------------------------------------------------------
    ' PAKSHA: “Shukla” for tithi ≤ 15, “Krishna” for tithi > 15
    ' ------------------------------------------------------------------------
    Public Function Paksha(ByVal sidLonSun As Double,
                       ByVal sidLonMoon As Double) As String
        Dim t As Integer = TithiIndex(sidLonSun, sidLonMoon)
        Return If(t <= 15, "Shukla", "Krishna")
    End Function

    ' ------------------------------------------------------------------------
    ' SOLAR SIGN: 0=Aries (0–30°), 1=Taurus (30–60°), …, 11=Pisces (330–360°)
    ' ------------------------------------------------------------------------
    Public Function SolarSign(ByVal sidLonSun As Double) As Integer
        Return FloorDiv(Norm(sidLonSun), 30.0)  ' 0…11
    End Function

    ' ------------------------------------------------------------------------
    ' MONTH NAME at full moon, given the Moon’s sidereal sign index
    ' ------------------------------------------------------------------------
    Public Function LunarMonthName(ByVal moonSignAtFull As Integer) As String
        Select Case moonSignAtFull
            Case 5 : Return "Chaitra"
            Case 6 : Return "Vaishakha"
            Case 7 : Return "Jyeshtha"
            Case 8 : Return "Ashadha"
            Case 9 : Return "Shravana"
            Case 10 : Return "Bhadrapada"
            Case 11 : Return "Ashvina"
            Case 0 : Return "Karttika"
            Case 1 : Return "Margashirsha"
            Case 2 : Return "Pausha"
            Case 3 : Return "Magha"
            Case 4 : Return "Phalguna"
            Case Else
                Throw New ArgumentOutOfRangeException("moonSignAtFull")
        End Select
    End Function

    ' ------------------------------------------------------------------------
    ' Delegate type: LonProvider(jd) -> sidereal longitude in degrees.
    ' ------------------------------------------------------------------------
    Public Delegate Function LonProvider(ByVal jd As Double) As Double

    ' ------------------------------------------------------------------------
    ' Overload: Create a sidereal‐longitude provider for the Sun at a given location,
    ' so you don’t have to define your own astrocal instance.
    ' ------------------------------------------------------------------------
    Public Function CreateSunLonProvider(ByVal tz As Double,
                                     ByVal lon As Double,
                                     ByVal lat As Double) As LonProvider

        '' planet 1 for sun , planet 2 for moon

        Return Function(jd As Double) As Double
                   Dim dd, em, yyyy As Integer
                   Dim hr As Double, lst As Double

                   JDToDate(jd, dd, em, yyyy, hr)
                   lst = hr + tz

                   ' Call the core tropical & sidereal routines
                   Dim t1 = New astrocal(astrocal.TypeOfMethod.vedic, astrocal.TypeOfAyan.Lahiri,
                                              astrocal.TypeofChart.birth, False)
                   t1.planetcal(dd, em, yyyy, lst, tz, lon, lat)
                   Return CDbl(t1.planetvalue(1))
               End Function
    End Function

    ' ------------------------------------------------------------------------
    ' Overload: Create a sidereal‐longitude provider for the Moon at a given location.
    ' ------------------------------------------------------------------------
    Public Function CreateMoonLonProvider(ByVal tz As Double,
                                      ByVal lon As Double,
                                      ByVal lat As Double) As LonProvider

        Return Function(jd As Double) As Double
                   Dim dd, em, yyyy As Integer
                   Dim hr As Double, lst As Double

                   JDToDate(jd, dd, em, yyyy, hr)
                   lst = hr + tz

                   ' Call the core tropical & sidereal routines
                   Dim t1 = New astrocal(astrocal.TypeOfMethod.vedic, astrocal.TypeOfAyan.Lahiri,
                                              astrocal.TypeofChart.birth, False)
                   t1.planetcal(dd, em, yyyy, lst, tz, lon, lat)
                   Return CDbl(t1.planetvalue(2))
               End Function
    End Function

    ' ------------------------------------------------------------------------
    ' BISECT to find exact root within [jd1, jd2] for a boolean predicate.
    ' ------------------------------------------------------------------------
    Private Function Bisect(ByVal jd1 As Double,
                        ByVal jd2 As Double,
                        ByVal pred As Func(Of Double, Boolean),
                        Optional ByVal tol As Double = EPS) As Double
        Dim a = jd1, b = jd2
        Dim fA As Boolean = pred(a), fB As Boolean = pred(b)

        If fA = fB Then
            Throw New ArgumentException("Predicate has same value at interval endpoints.")
        End If

        ' At this point fA != fB, so exactly one endpoint has the predicate true.
        Do While Math.Abs(b - a) > tol
            Dim m = 0.5 * (a + b)
            Dim fM = pred(m)
            If fM = fA Then
                a = m
                fA = fM
            Else
                b = m
                fB = fM
            End If
        Loop

        Return 0.5 * (a + b)
    End Function

    ' ------------------------------------------------------------------------
    ' FIND NEXT exact Tithi‐change (a transition from Tithi k→k+1) after jdStart
    ' ------------------------------------------------------------------------
    Public Function NextTithiChange(ByVal jdStart As Double,
                                ByVal sunLon As LonProvider,
                                ByVal moonLon As LonProvider) As Double

        ' 1) Compute initial Tithi index at jdStart
        Dim startTithi = TithiIndex(sunLon(jdStart), moonLon(jdStart))

        ' 2) March forward in small steps until Tithi index changes
        Dim [step] As Double = 0.25 ' 6 hours
        Dim t As Double = jdStart + [step]
        Dim maxIter As Integer = 200
        For i As Integer = 0 To maxIter - 1
            If TithiIndex(sunLon(t), moonLon(t)) <> startTithi Then
                ' Found a bracket [t - step, t]
                Return Bisect(t - [step], t,
                          Function(x) TithiIndex(sunLon(x), moonLon(x)) = startTithi,
                          EPS)
            End If
            t += [step]
        Next

        Throw New Exception("NextTithiChange failed to converge")
    End Function

    ' ------------------------------------------------------------------------
    ' FIND NEXT New Moon (Amavasya: Tithi 30 → Tithi 1) after jdStart
    ' ------------------------------------------------------------------------
    Public Function NextNewMoon(ByVal jdStart As Double,
                            ByVal sunLon As LonProvider,
                            ByVal moonLon As LonProvider) As Double

        Dim [step] As Double = 1.0 ' 1-day steps
        Dim t As Double = jdStart
        Dim maxIter As Integer = 60

        For i As Integer = 0 To maxIter - 1
            Dim Δ0 = Norm(moonLon(t) - sunLon(t))
            Dim Δ1 = Norm(moonLon(t + [step]) - sunLon(t + [step]))

            ' Bracket when Δ crosses from >180° (Tithi 30) to <180° (Tithi 1)
            If Δ0 > 180.0 AndAlso Δ1 < 180.0 Then
                Return Bisect(t, t + [step],
                          Function(x) Norm(moonLon(x) - sunLon(x)) > 180.0,
                          EPS)
            End If

            t += [step]
        Next

        Throw New Exception("NextNewMoon failed to converge")
    End Function

    ' ------------------------------------------------------------------------
    ' FIND NEXT Full Moon (Purnima: Tithi 15 → Tithi 16) after jdStart
    ' ------------------------------------------------------------------------
    Public Function NextFullMoon(ByVal jdStart As Double,
                             ByVal sunLon As LonProvider,
                             ByVal moonLon As LonProvider) As Double

        Dim [step] As Double = 1.0                ' 1-day steps
        Dim t As Double = jdStart
        Dim maxIter As Integer = 60

        Dim prevΔ As Double = Norm(moonLon(t) - sunLon(t))
        For i As Integer = 0 To maxIter - 1
            t += [step]
            Dim Δ As Double = Norm(moonLon(t) - sunLon(t))

            ' The full moon happens when Δ crosses from <180° (Tithi 15) to ≥180° (Tithi 16)
            If Δ >= 180.0 AndAlso prevΔ < 180.0 Then
                Return Bisect(t - [step], t,
                          Function(x) Norm(moonLon(x) - sunLon(x)) < 180.0,
                          EPS)
            End If

            prevΔ = Δ
        Next

        Throw New Exception("NextFullMoon failed to converge")
    End Function
    '--------------------------------------------------------
    ' A simple struct/class to hold the results for each month
    Public Structure LunarMonth
        ' In BuildLunarMonths, we set:
        '   StartJD = boundary (new‐ or full‐moon applied),
        '   EndJD   = next boundary.
        Public StartJD As Double   ' the month’s named boundary JD (new/full), UTC
        Public EndJD As Double   ' the next boundary after StartJD, UTC
        Public Name As String
        Public IsAdhika As Boolean
        Public IsKshaya As Boolean
        Public BoundaryJD As Double   ' Same as StartJD here
    End Structure

    ' ---------------------------------------------------------------------------
    ' Build a chronological list of “LunarMonth” structures covering [jdStart, jdEnd).
    '    sunLon, moonLon = sidereal‐longitude delegates (e.g. CreateSunLonProvider(...))
    '    amanta   If True (default), months run from new moon to next new moon;
    '             if False, months run from full moon to next full moon.
    ' ---------------------------------------------------------------------------
    Public Function BuildLunarMonths(ByVal jdStart As Double,
                                 ByVal jdEnd As Double,
                                 ByVal sunLon As LonProvider,
                                 ByVal moonLon As LonProvider,
                                 Optional ByVal amanta As Boolean = True,
                                 Optional ByVal useNorthIndianPurnimanta As Boolean = False) _
                                 As List(Of LunarMonth)

        If jdEnd <= jdStart Then Throw New ArgumentException("jdEnd must be greater than jdStart")

        Dim monthsList As New List(Of LunarMonth)()
        Dim t As Double

        ' 1) Find the first boundary (new or full moon) ON OR AFTER (jdStart – some margin).
        '    A margin of about ~25–30 days before jdStart helps catch any full/new moon
        '    that might occur just at jdStart.
        If amanta Then
            ' Start scanning from a bit before jdStart so that if a new moon occurs *just* at jdStart:
            t = NextNewMoon(jdStart - 30.0, sunLon, moonLon)
            ' ensure t ≥ jdStart
            Do While t < jdStart
                t = NextNewMoon(t + 1.0, sunLon, moonLon)
            Loop
        Else
            ' purnimanta
            t = NextFullMoon(jdStart - 30.0, sunLon, moonLon)
            ' ensure t ≥ jdStart
            Do While t < jdStart
                t = NextFullMoon(t + 1.0, sunLon, moonLon)
            Loop
        End If

        ' `b` will stand for the “named boundary” new or full moon.
        Dim b As Double = t
        Dim nameBoundary As Double = b

        Do While b < jdEnd

            ' 2) Find the very next boundary after b:
            '    • If amavasya: that is the next new moon JD.
            '    • If full‐moon: that is the next full‐moon JD.
            Dim nextBoundary As Double
            If amanta Then
                nextBoundary = NextNewMoon(b + 1.0, sunLon, moonLon)
            Else
                nextBoundary = NextFullMoon(b + 1.0, sunLon, moonLon)
            End If

            ' 3) Identify into which sign the moon falls at the naming full moon to pick up the month’s name.
            Dim sidLonAtBoundary As Double
            If amanta Then
                ' two full moons between 2 new moons will always be in same sign , lets check a new moon midpoint
                Dim period_check As Double = NextFullMoon(b + EPS, sunLon, moonLon) ' b is new moon, immediately next full moon is midpoint 
                If period_check >= nextBoundary Then
                    ' no full moon between two new moon
                    ' possible in case polarity has shifted but actually not shifted . leads to wrong full moon
                    ' in such cases give previous full moon instead ( the non real one , as two full moon have never occured so close)
                    period_check = PrevFullMoon(nextBoundary - EPS, sunLon, moonLon)
                End If
                sidLonAtBoundary = moonLon(period_check)
            Else
                ' Check whether full moon should be calculated from starting boundary it represents or end boundary
                If useNorthIndianPurnimanta Then
                    sidLonAtBoundary = moonLon(nextBoundary)
                Else
                    sidLonAtBoundary = moonLon(nameBoundary)
                End If
            End If


            ' 4) The month is named after the moon's sign found above
            Dim Name As String = LunarMonthName(SolarSign(sidLonAtBoundary))

            ' 5) Detect Adhika/Kshaya by comparing the sun's sign at both boundaries
            Dim solarsign_start_num As Integer = SolarSign(sunLon(nameBoundary))
            Dim solarsign_end_num As Integer = SolarSign(sunLon(nextBoundary))
            ' Calculate solar month change
            Dim month_jump As Integer = (solarsign_end_num - solarsign_start_num + 12) Mod 12

            ' Solar month not crossed: month jump is zero , Adhika month
            ' Two Solar month crossed: month jump is two, Kshaya month
            Dim Adhika As Boolean = False
            Dim kshaya As Boolean = False
            If month_jump = 0 Then
                Adhika = True
            End If
            If month_jump = 2 Then
                kshaya = True
            End If


            ' 6) Construct the month record
            '    StartJD = nameBoundary, EndJD = nextBoundary
            Dim month As New LunarMonth With {
            .BoundaryJD = b,
            .StartJD = b,
            .EndJD = nextBoundary,
            .Name = If(Adhika, "Adhika ", "") + If(kshaya, "Kshaya ", "") + Name,
            .IsAdhika = Adhika,
                .IsKshaya = kshaya
        }

            monthsList.Add(month)

            ' 7) Advance b to nextBoundary, then loop
            b = nextBoundary
            nameBoundary = b
        Loop

        Return monthsList
    End Function

    ' ----------------------------------------------------------------------------
    ' Overload that automatically supplies the Sun/Moon longitude delegates
    ' (same idea as before, you can define just with (jdStart,jdEnd,tz,lon,lat,amanta))
    ' ----------------------------------------------------------------------------
    Public Function BuildLunarMonths(ByVal jdStart As Double,
                                 ByVal jdEnd As Double,
                                 ByVal tz As Double,
                                 ByVal lon As Double,
                                 ByVal lat As Double,
                                 Optional ByVal amanta As Boolean = True,
                                 Optional ByVal useNorthIndianPurnimanta As Boolean = False) _
                                 As List(Of LunarMonth)

        Dim sunProv = CreateSunLonProvider(tz, lon, lat)
        Dim moonProv = CreateMoonLonProvider(tz, lon, lat)
        Return BuildLunarMonths(jdStart, jdEnd, sunProv, moonProv, amanta, useNorthIndianPurnimanta)
    End Function


    Public Function PrevNewMoon(ByVal jdStart As Double,
                            ByVal sunLon As LonProvider,
                            ByVal moonLon As LonProvider) As Double

        Dim t As Double = NextNewMoon(jdStart - 35.0, sunLon, moonLon)
        Dim pt As Double = t
        Do While t <= jdStart
            pt = t
            t = NextNewMoon(t + 0.1, sunLon, moonLon)
            'careful - infinite loop
            If t > jdStart Then
                Exit Do
            End If

        Loop
        Return pt
    End Function

    Public Function PrevFullMoon(ByVal jdStart As Double,
                         ByVal sunLon As LonProvider,
                         ByVal moonLon As LonProvider) As Double
        Dim t As Double = NextFullMoon(jdStart - 35.0, sunLon, moonLon)
        Do While t > jdStart
            t = NextFullMoon(t - 35.0, sunLon, moonLon)
        Loop
        ' move forward to the latest full moon not after jdStart
        Dim nextT As Double = NextFullMoon(t + 0.1, sunLon, moonLon)
        Do While nextT <= jdStart
            t = nextT
            nextT = NextFullMoon(t + 0.1, sunLon, moonLon)
        Loop
        Return t
    End Function

    Public Structure MonthNames
        Public Amanta As String
        Public Purnimanta As String

        Public Overrides Function ToString() As String
            Return String.Format("{0} Amanta; {1} Poornimanta", Amanta, Purnimanta)
        End Function
    End Structure

    Public Function MonthCalProvider(ByVal jd As Double,
                                 ByVal sunLon As LonProvider,
                                 ByVal moonLon As LonProvider,
                                 Optional ByVal useNorthIndianPurnimanta As Boolean = False) _
                                 As MonthNames

        ' 1) Boundaries of the current Amanta month:
        Dim prevBoundary = PrevNewMoon(jd, sunLon, moonLon)
        Dim nextBoundary = NextNewMoon(prevBoundary + 0.1, sunLon, moonLon)

        ' 2.5) Detect Adhika/Kshaya by comparing the name at two boundary types
        Dim SolarSignNumberStartOfMonth As Integer = SolarSign(sunLon(prevBoundary))
        Dim SolarSignNumberEndOfMonth As Integer = SolarSign(sunLon(nextBoundary))
        ' Calculate solar month change
        Dim month_jump As Integer = (SolarSignNumberEndOfMonth - SolarSignNumberStartOfMonth + 12) Mod 12

        ' Solar month not crossed: month jump is zero , Adhika month
        ' Two Solar month crossed: month jump is two, Kshaya month
        Dim Adhika As Boolean = False
        Dim kshaya As Boolean = False
        If month_jump = 0 Then
            Adhika = True
        End If
        If month_jump = 2 Then
            kshaya = True
        End If

        ' 2) Identify the Poornimanta name “borrowed” earlier: 
        ''middle_full_moon assigns amanta name to full moon. 
        Dim middle_full_moon = NextFullMoon(prevBoundary + EPS, sunLon, moonLon)
        If middle_full_moon >= nextBoundary Then
            ' possible in case polarity has shifted but actually not shifted . leads to wrong full moon
            ' in such cases give previous full moon instead ( the non real one , as two full moon have never occured so close)
            middle_full_moon = PrevFullMoon(nextBoundary - EPS, sunLon, moonLon)
        End If
        '' middle full moon signifies previous naming of month ( amanta and starting of new month by north india convention)
        Dim sidLonAtStart As Double = moonLon(middle_full_moon)
        Dim signAtStart As Integer = SolarSign(sidLonAtStart)

        Dim amavasyaName As String = LunarMonthName(signAtStart)
        If Adhika Then
            amavasyaName = "Adhika " + amavasyaName
        End If

        If kshaya Then
            amavasyaName = "Kshaya " + amavasyaName
        End If

        ' 3) Now find the “Poornimanta” name:
        '    It is “the month whose Purnima (full moon) occurs before the next new moon.”
        '    In practice, that full moon is right after prevBoundary, unless prevBoundary
        '    itself was un-named (if jd fell exactly at a new moon). So we take:
        Dim prevFullMoonJD = PrevFullMoon(jd, sunLon, moonLon)
        Dim nextFullMoonJD = NextFullMoon(prevFullMoonJD + 0.1, sunLon, moonLon)
        ' 2.5) Detect Adhika/Kshaya for NextPurnima
        Dim SolarSignNumberStartOfMonth_Purnimanta As Integer = SolarSign(sunLon(prevFullMoonJD))
        Dim SolarSignNumberEndOfMonth_Purnimanta As Integer = SolarSign(sunLon(nextFullMoonJD))
        ' Calculate solar month change
        Dim month_jump_Purnimanta As Integer = (SolarSignNumberEndOfMonth_Purnimanta - SolarSignNumberStartOfMonth_Purnimanta + 12) Mod 12

        ' Solar month not crossed: month jump is zero , Adhika month
        ' Two Solar month crossed: month jump is two, Kshaya month
        Dim Adhika_Purnimanta As Boolean = False
        Dim kshaya_Purnimanta As Boolean = False
        If month_jump_Purnimanta = 0 Then
            Adhika_Purnimanta = True
        End If
        If month_jump_Purnimanta = 2 Then
            kshaya_Purnimanta = True
        End If


        Dim signIndex As Integer
        If useNorthIndianPurnimanta Then
            Dim nextPurnima As Double = NextFullMoon(jd - EPS, sunLon, moonLon)
            If nextPurnima <= jd + EPS Then
                nextPurnima = NextFullMoon(jd + EPS, sunLon, moonLon)
            End If
            signIndex = SolarSign(moonLon(nextPurnima))
        Else
            signIndex = SolarSign(moonLon(prevFullMoonJD))
        End If
        Dim purnimantaName As String = LunarMonthName(signIndex)
        If Adhika_Purnimanta Then
            purnimantaName = "Adhika " + purnimantaName
        End If

        If kshaya_Purnimanta Then
            purnimantaName = "Kshaya " + purnimantaName
        End If


        Return New MonthNames With {.Amanta = amavasyaName,
                                  .Purnimanta = purnimantaName}
    End Function


    ''' <summary>
    ''' Returns both Amanta and Purnimanta names for the month containing Julian Date jd.
    ''' </summary>
    Public Function MonthNamesAt(ByVal jd As Double,
                                 ByVal tz As Double,
                                 ByVal lon As Double,
                                 ByVal lat As Double,
                                 Optional ByVal useNorthIndianPurnimanta As Boolean = False) _
                                 As MonthNames

        Dim sunLon = CreateSunLonProvider(tz, lon, lat)
        Dim moonLon = CreateMoonLonProvider(tz, lon, lat)
        Return MonthCalProvider(jd, sunLon, moonLon, useNorthIndianPurnimanta)
    End Function


    ''' <summary>
    ''' Returns the Indian lunar month containing the moment (chart_day, chart_mon, chart_year, lst) judging by tz lon and lat.
    ''' </summary>
    ''' <param name="chart_day">Day-of-month</param>
    ''' <param name="chart_mon">Month-of-year</param>
    ''' <param name="chart_year">Calendar year</param>
    ''' <param name="lst">Local Sidereal Time at (hr,min, sec) </param>
    ''' <param name="tz">Time Zone ( if hr min sec are UTC then it is 0 )</param>
    ''' <param name="lon">Longitude </param>
    ''' <param name="lat">Lattitude</param>
    ''' <param name="amanta">If True (default) Amanta (new‐moon‐ended month) else Purnimanta (full‐moon‐ended month) </param>
    ''' <returns></returns>
    Public Function GetIndianMonthName(ByVal chart_day As Integer,
                                   ByVal chart_mon As Integer,
                                   ByVal chart_year As Integer,
                                   ByVal lst As Double,
                                   ByVal tz As Double,
                                   ByVal lon As Double,
                                   ByVal lat As Double,
                                   Optional ByVal amanta As Boolean = True,
                                   Optional ByVal useNorthIndianPurnimanta As Boolean = False) _
                                   As String
        ' 1) Compute UTC time: local time minus tz
        Dim diffhr = lst - tz
        '' there are four types of time , local , standard time in ist = local + (5.5 for liy here) , utc/zulu time = ist - (5.5)
        ''  UTC: Day = chart_day, Month = chart_mon, Year = chart_year and diffhr   is number of hour into Jan 1. Fraction of day, if LST is 12:00,
        '' it's 0.5 because it's halfway through January 1 at noon , if lst is 18:00 , then PI = 0.75 (as use sign => 12 hr * 18/24 = 0.75, so this interpretation will
        '' work for any lst
        'where PI = 0.75 (as use sign => 12 hr * 18/24 = 0.75). In other words, if LST is 18:00,
        'it's three-quarters through January 1. With this formula, it will work for any LST.
        ' 2) Compute the corresponding Julian Date for that “local-noon‐UTC” moment
        Dim jd As Double = julian(chart_day, chart_mon, chart_year) - 0.5 + diffhr / 24.0

        ' 3) Get the Amanta & Purnimanta names from MonthCalProvider
        '    (which internally creates a sunLon provider and a moonLon provider, and does
        '     all the Tithi/new‐moon/full‐moon boundary logic in exact UTC).
        Dim names As MonthNames = MonthNamesAt(jd, tz, lon, lat, useNorthIndianPurnimanta)

        ' 4) Return the caller’s desired version:
        If amanta Then
            Return names.Amanta
        Else
            Return names.Purnimanta
        End If
    End Function

    Public Function GetBothIndianMonthNames(ByVal chart_day As Integer,
                                       ByVal chart_mon As Integer,
                                       ByVal chart_year As Integer,
                                       ByVal lst As Double,
                                       ByVal tz As Double,
                                       ByVal lon As Double,
                                       ByVal lat As Double,
                                       Optional ByVal useNorthIndianPurnimanta As Boolean = False) As MonthNames
        ' 1) Compute UTC time: local time minus tz
        Dim diffhr = lst - tz
        '' there are four types of time , local , standard time in ist = local + (5.5 for liy here) , utc/zulu time = ist - (5.5)
        ''  UTC: Day = chart_day, Month = chart_mon, Year = chart_year and diffhr   is number of hour into Jan 1. Fraction of day, if LST is 12:00,
        '' it's 0.5 because it's halfway through January 1 at noon , if lst is 18:00 , then PI = 0.75 (as use sign => 12 hr * 18/24 = 0.75, so this interpretation will
        '' work for any lst
        'where PI = 0.75 (as use sign => 12 hr * 18/24 = 0.75). In other words, if LST is 18:00,
        'it's three-quarters through January 1. With this formula, it will work for any LST.
        ' 2) Compute the corresponding Julian Date for that “local-noon‐UTC” moment
        Dim jd As Double = julian(chart_day, chart_mon, chart_year) - 0.5 + diffhr / 24.0

        ' 3) Return both Amanta & Purnimanta names from MonthCalProvider
        '    (which internally creates a sunLon provider and a moonLon provider, and does
        '     all the Tithi/new‐moon/full‐moon boundary logic in exact UTC).
        Dim names As MonthNames = MonthNamesAt(jd, tz, lon, lat, useNorthIndianPurnimanta)
        Return names

    End Function


    Public Function GetMonthBoundaryDiagnostics(ByVal chart_day As Integer,
                                            chart_mon As Integer,
                                            ByVal chart_year As Integer,
                                            ByVal lst As Double,
                                            ByVal tz As Double,
                                            lon As Double,
                                            lat As Double) As String

        ' --- Same as before to get “jd = UTC Julian Date” ---
        Dim diffhr = lst - tz
        Dim jd As Double = julian(chart_day, chart_mon, chart_year) - 0.5 + diffhr / 24.0

        ' --- Build fresh sun/moon providers ---
        Dim sunLon = CreateSunLonProvider(tz, lon, lat)
        Dim moonLon = CreateMoonLonProvider(tz, lon, lat)

        ' --- New moon boundaries ---
        Dim prevNewMoonJD = PrevNewMoon(jd, sunLon, moonLon)
        Dim nextNewMoonJD = NextNewMoon(prevNewMoonJD + 0.1, sunLon, moonLon)

        ' --- Find the full moon of the Amanta month the date belongs to ---
        Dim fullMoonInMonth = NextFullMoon(prevNewMoonJD + EPS, sunLon, moonLon)
        If fullMoonInMonth >= nextNewMoonJD Then
            fullMoonInMonth = PrevFullMoon(nextNewMoonJD - EPS, sunLon, moonLon)
        End If

        Dim diagnostics As String = String.Format("Testing Date: {0}/{1}/{2} at {3}:00 IST{4}", chart_day, chart_mon, chart_year, lst, vbCrLf)
        '' lst is actually in IST here

        diagnostics &= String.Format("Current JD: {0:F6}{1}", jd, vbCrLf)
        diagnostics &= vbCrLf

        ' 1) Previous New Moon
        diagnostics &= String.Format("Previous New Moon (Amavasa):{0}", vbCrLf)
        diagnostics &= String.Format("  JD: {0:F6}{1}", prevNewMoonJD, vbCrLf)

        Dim Year1, Mon1, Day1 As Integer
        Dim hr1 As Double
        JDToDate(prevNewMoonJD, Day1, Mon1, Year1, hr1)

        diagnostics &= String.Format("  Date/Time: {0}/{1}/{2} at {3:F2}h UTC{4}", Day1, Mon1, Year1, hr1, vbCrLf)
        diagnostics &= vbCrLf

        diagnostics &= String.Format("Full Moon in Amanta month:{0}", vbCrLf)
        diagnostics &= String.Format("  JD: {0:F6}{1}", fullMoonInMonth, vbCrLf)

        Dim Year2, Mon2, Day2 As Integer
        Dim hr2 As Double
        JDToDate(fullMoonInMonth, Day2, Mon2, Year2, hr2)

        diagnostics &= String.Format("  Date/Time: {0}/{1}/{2} at {3:F2}h UTC{4}", Day2, Mon2, Year2, hr2, vbCrLf)
        diagnostics &= vbCrLf

        ' 2) Next New Moon
        diagnostics &= String.Format("Next New Moon (Amavasa):{0}", vbCrLf)
        diagnostics &= String.Format("  JD: {0:F6}{1}", nextNewMoonJD, vbCrLf)
        Dim Year3, Mon3, Day3 As Integer
        Dim hr3 As Double
        JDToDate(nextNewMoonJD, Day3, Mon3, Year3, hr3)


        diagnostics &= String.Format("  Date/Time: {0}/{1}/{2} at {3:F2}h UTC{4}", Day3, Mon3, Year3, hr3, vbCrLf)
        diagnostics &= vbCrLf

        ' 3) Now print the day differences between jd and the surrounding new moons.

        diagnostics &= String.Format("Days from testing date to prev New Moon: {0:F2}{1}", (jd - prevNewMoonJD), vbCrLf)
        diagnostics &= String.Format("Days from testing date to next New Moon: {0:F2}", (nextNewMoonJD - jd))

        Return diagnostics
    End Function

    ''' <summary>
    ''' Finds the Chaitra month (Amanta) of a given Gregorian year (e.g. 2025),
    ''' returning a LunarMonth record with exact new‐moon JD boundaries.
    ''' requires:
    ''' 1. A Gregorian year (e.g. 2025).
    ''' 2. Tz+Lon+Lat As it uses the global “CreateSunLonProvider/CreateMoonLonProvider”-based logic to find exact new‐
    '''Moon JDs.  
    '''Returns:
    ''' A LunarMonth record whose Name = "Chaitra", and whose StartJD/EndJD are the precise
    ''' UTC JD boundaries of that Vikram/ Chaitra month.  
    ''' </summary>
    ''' <param name="gregorianYear">e.g. 2025.  We look for the Chaitra that starts in Gregorian 2025.</param>
    ''' <returns>A LunarMonth structure for Chaitra (with new‐moon JDs).</returns>
    Public Function FindAmantaChaitra(ByVal gregorianYear As Integer, tz As Double, lon As Double, lat As Double) As LunarMonth
        Dim startJD As Double = julian(1, 1, gregorianYear)            ' Jan 1 UTC of that year 
        Dim endJD As Double = julian(31, 5, gregorianYear)           ' May 31 UTC
        ' e.g. gregorianYear=2025 → startJD for Jan 1, 2025,
        '      endJD   for May 31, 2025.  Chaitra may begin around March but start search from jan 1 
        Dim listOfMonths As List(Of LunarMonth) = BuildLunarMonths(startJD, endJD, tz, lon, lat, True)
        Dim chaitraMonth As LunarMonth = listOfMonths.FirstOrDefault(Function(m) m.Name = "Chaitra")


        ' 5) Find the first month whose Name equals “Chaitra” (as printed by LunarMonthName).
        '    We pick the LunarMonth with .Name = "Chaitra"
        If chaitraMonth.Name Is Nothing Then
            Throw New Exception(String.Format("Chaitra not found in {0}. Check search range.", gregorianYear))
        End If

        Return chaitraMonth
    End Function

End Class
