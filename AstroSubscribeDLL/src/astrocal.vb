' Computes chart data for astrological work: house cusps, planetary longitudes with retrograde
' flags, ayanamsa values, sunrise and sunset times, and conversions between dates, Julian day
' numbers and decimal years. A caller first fixes the method, ayanamsa, chart type and node
' choice, either through the four-argument constructor or through initcalc, and then runs
' housecal, kphousecal or planetcal. Each of those starts with Calc_GMT_B6_AYAN_OBLIQ_ST, which
' fills the shared fields m_GMT, m_b6, m_ayan, m_obliq and m_ST that every later step reads.
' Results stay in the hsvalues and plntlongitude arrays and are read back through housevalue,
' planetvalue and planetretro. Intermediate state is also passed through fields: placidus leaves
' its answer in HouseCusp, and the sun's orbit call leaves a vector in m_ps and m_pt for the other
' planets.
Option Explicit On

Public Class astrocal
    ''' <summary>
    ''' Only initcalc sets this flag. EnsureInitialized checks it at the start of housecal,
    ''' kphousecal and planetcal.
    ''' </summary>
    Private isInitialized As Boolean = False
    ''' <summary>
    ''' House n's cusp longitude in degrees is kept at index n, for n from 1 to 12. housecal or
    ''' kphousecal write these values and housevalue reads them.
    ''' </summary>
    Private hsvalues(13) As Double
    ''' <summary>
    ''' Indices 1–12 hold the bodies at chart time and indices 14–25 hold the same bodies one hour
    ''' later (index + 13). planetcal needs both sets to decide retrograde motion.
    ''' </summary>
    Private plntlongitude(29) As Double
    ''' <summary>
    ''' Retrograde flags, indexed the same way as plntlongitude. planetcal sets them.
    ''' </summary>
    Private m_planret(13) As Boolean
    ''' <summary>
    ''' The ayanamsa in degrees for the configured ayanamsa type. It is overwritten on every
    ''' Calc_GMT_B6_AYAN_OBLIQ_ST run.
    ''' </summary>
    Private m_ayan As Double
    ''' <summary>
    ''' Time in Julian centuries from the 1900 epoch, which every ephemeris routine reads. planetcal
    ''' moves it forward one hour and then back, so its value at any moment depends on where that
    ''' method has got to.
    ''' </summary>
    Private m_b6 As Double
    ''' <summary>
    ''' Local sidereal time in hours at the chart moment, set by Calc_GMT_B6_AYAN_OBLIQ_ST.
    ''' </summary>
    Private m_ST As Double
    ''' <summary>
    ''' Greenwich time in hours, kept in [0, 24) after the date rollover.
    ''' </summary>
    Private m_GMT As Double
    ''' <summary>
    ''' Holds the ascendant. It is in radians straight after the atan2 step in housecal and in
    ''' degrees once the method branch has converted it.
    ''' </summary>
    Private m_lagna As Double
    ''' <summary>
    ''' Obliquity of the ecliptic in degrees for the chart's b6.
    ''' </summary>
    Private m_obliq As Double
    Private m_julian As Double
    ''' <summary>
    ''' These hold the x and y components that calcplanet stores when it is called for the sun (pno
    ''' 1). Every other planet adds them to its own vector, so sun must run before the others in
    ''' each pass.
    ''' </summary>
    Private m_ps As Double
    Private m_pt As Double

    ''' <summary>
    ''' placidus writes its answer here, the longitude in degrees of the last cusp it solved.
    ''' housecal and kphousecal read it straight after each call, before the next call overwrites
    ''' it.
    ''' </summary>
    Public HouseCusp As Double
    Public day As Integer
    Public Month As Integer
    Public year As Long
    Public LocalSiderealTime As Double
    ''' <summary>
    ''' An offset in hours. Calc_GMT_B6_AYAN_OBLIQ_ST subtracts it from the given time to get GMT,
    ''' and the sunrise and sunset methods add it to UT.
    ''' </summary>
    Public TimeZoneOffset As Single
    Public lon As Double
    Public lat As Double
    Public SunriseTime As Double
    Public SunsetTime As Double
    Public KpNumber As Integer
    Public increment As Double
    Public ComputeMode As Integer

    ''' <summary>
    ''' Every degree–radian conversion in the class uses this constant.
    ''' </summary>
    Private Const pi As Double = 3.1415926535898

    Public Enum TypeofChart
        birth = 0
        horary = 1

        Kp249 = 2
        Kp2193 = 3

    End Enum
    Public Enum TypeOfMethod
        Kp = 0
        vedic = 1
        western = 2
    End Enum
    Public Enum TypeOfAyan

        Kpold = 0
        KpNew = 1
        kpstline = 2
        Lahiri = 3
        Raman = 4
        sayan = 5

    End Enum
    Public Enum TypeOfDisplay
        South = 0
        North = 1
        Western = 2
        Eastern = 3
    End Enum
    ''' <summary>
    ''' mymethod picks the house system in housecal, myayan picks the ayanamsa formula, mychart
    ''' picks the KP cusp table in kphousecal, and mynodetype decides whether planetcal replaces the
    ''' mean node with trueRahu.
    ''' </summary>
    Public mychart As TypeofChart
    Public mymethod As TypeOfMethod
    Public myayan As TypeOfAyan
    Public mynodetype As Boolean
    Public BhavaMadhya As Boolean
    Public mydisplaytype As TypeOfDisplay
    ''' <summary>
    ''' init fills elements 0–3 with Jupiter and Saturn perturbation terms before Jup and sat read
    ''' them.
    ''' </summary>
    Private jupc(4) As Double
    Private satc(4) As Double

    ''' <summary>
    ''' A value set through this property lasts only until the next housecal, kphousecal or
    ''' planetcal, because Calc_GMT_B6_AYAN_OBLIQ_ST recomputes m_ayan.
    ''' </summary>
    Public Property chart_ayan As Double
        Get
            Return m_ayan
        End Get
        Set(value As Double)
            m_ayan = value
        End Set
    End Property

    Public Property chart_GMT As Double
        Get
            Return m_GMT
        End Get
        Set(value As Double)
            m_GMT = value
        End Set
    End Property

    Public Property chart_ST As Double
        Get
            Return m_ST
        End Get
        Set(value As Double)
            m_ST = value
        End Set
    End Property

    Public Property chart_lagna As Double
        Get
            Return m_lagna
        End Get
        Set(value As Double)
            m_lagna = value
        End Set
    End Property

    ''' <summary>
    ''' These flags are shared by all instances. The checked flag is set only after a successful
    ''' validation, so a failed check is tried again by the next constructor call.
    ''' </summary>
    Private Shared islicenseChecked As Boolean = False
    Private Shared isLicenseValid As Boolean = False

    Public Shared ReadOnly Property LicenseValidity As Boolean
        Get
            Return isLicenseValid
        End Get
    End Property

    ''' <summary>
    ''' AstroUI.ValidateLicense is called at most once per process while it keeps returning True,
    ''' and on every construction while it returns False. The result is exposed through
    ''' LicenseValidity.
    ''' </summary>
    Private Shared Sub ValidateLicenseOnce()
        If Not islicenseChecked Then
            isLicenseValid = AstroUI.ValidateLicense()
            If isLicenseValid = True Then
                islicenseChecked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' This constructor leaves isInitialized False. initcalc must run before housecal, kphousecal
    ''' or planetcal, or those throw InvalidOperationException.
    ''' </summary>
    Public Sub New()
        ValidateLicenseOnce()
    End Sub
    Public Sub New(ByVal method As TypeOfMethod, ByVal ayan As TypeOfAyan, ByVal chart As TypeofChart, ByVal nodetype As Boolean)
        ValidateLicenseOnce()
        ' Initialize the calculation settings
        initcalc(method, ayan, chart, nodetype)
    End Sub

    ''' <summary>
    ''' The parameter m_ayan hides the field of the same name, so only myayan changes here. The
    ''' numeric field keeps its value until the next Calc_GMT_B6_AYAN_OBLIQ_ST run.
    ''' </summary>
    Public Sub initcalc(ByVal m_method As TypeOfMethod, ByVal m_ayan As TypeOfAyan, ByVal m_chart As TypeofChart, ByVal m_nodetype As Boolean)
        mymethod = m_method
        myayan = m_ayan
        mychart = m_chart
        mynodetype = m_nodetype
        isInitialized = True
    End Sub

    ''' <summary>
    ''' Guards the three public calculation entry points. The message tells the caller both ways to
    ''' configure the object.
    ''' </summary>
    Private Sub EnsureInitialized()
        If Not isInitialized Then
            Throw New InvalidOperationException("Calculation methods require initialization. Either use: New astrocal(method As astrocal.TypeOfMethod, ayan As astrocal.TypeOfAyan, chart As astrocal.TypeofChart, nodetype As Boolean) OR call initcalc(m_method As astrocal.TypeOfMethod, m_ayan As astrocal.TypeOfAyan, m_chart As astrocal.TypeofChart, m_nodetype As Boolean) before calculations.")
        End If
    End Sub
    ''' <summary>
    ''' The time arguments are ByVal, so the rolled date stays local to this method, while the
    ''' public day, Month and year fields keep the caller's date. The _lst argument is treated as a
    ''' clock time in hours: subtracting the zone offset gives GMT.
    ''' </summary>
    Private Sub Calc_GMT_B6_AYAN_OBLIQ_ST(ByVal _day As Integer, ByVal _mon As Integer, ByVal _year As Long, ByVal _lst As Double, ByVal _tz As Single, ByVal _lon As Double)
        '''''' Find Greenwich Mean Time
        ''''''''''''''''''''''''''''''''
        m_GMT = _lst - _tz
        ' Example: a time of 3.5 with offset 5.5 gives GMT −2. That becomes 22 on the previous
        ' day, and on 1 January it also steps back to 31 December of the previous year.
        If m_GMT < 0 Then
            m_GMT = m_GMT + 24
            _day = _day - 1
            If _day < 1 Then
                _mon = _mon - 1
                If _mon < 1 Then
                    _mon = 12 : _year = _year - 1
                End If
                ' DateTime.DaysInMonth finds the last day of the previous month, so leap years
                ' give 29 February.
                _day = DateTime.DaysInMonth(_year, _mon)
            End If
        ElseIf m_GMT >= 24 Then
            m_GMT = m_GMT - 24
            _day = _day + 1
            If _day > DateTime.DaysInMonth(_year, _mon) Then
                _day = 1
                _mon = _mon + 1
                If _mon > 12 Then
                    _mon = 1 : _year = _year + 1
                End If
            End If
        End If
        ''''''''''''''''''''
        'Find time in terms of b6 (Julian centuries from 1900)
        'Which relates to sidereal time & ayanamsa
        m_b6 = (julian(_day, _mon, _year) - 2415020 + m_GMT / 24 - 0.5) / 36525
        ' julian returns the day number at noon, so 0.5 is taken off to reach midnight before
        ' GMT/24 is added. For example, 1 January 2000 at 12:00 GMT gives (2451545 - 2415020 + 0.5
        ' - 0.5) / 36525 = 1.0.
        '''''''''''''''''''''''''
        'Find ayanamsa for this date/time
        ' The ayanamsa uses the date after the GMT rollover, not the local date.
        m_ayan = ayanamsha(myayan, m_b6, DecimalYear(_year, _mon, _day))
        '''''''''''''''''''''''''''''''''
        'Find obliquity of the ecliptic
        m_obliq = 23.452294 - 0.0130125 * m_b6
        ' At b6 = 1 this gives about 23.4393 degrees.
        '''''''''''''''''''''''''''''
        'Calculate sidereal time for this chart
        m_ST = sideraltime(m_b6, _lon, m_GMT, 0)
    End Sub

    ''' <summary>
    ''' Computes twelve cusps for the configured method. Placidus is used for KP and Western, equal
    ''' division of each quadrant is used for Vedic, and for every method cusps 7–12 lie opposite
    ''' cusps 1–6. The values land in hsvalues for housevalue to read.
    ''' </summary>
    Public Sub housecal(ByVal _day As Integer, ByVal _mon As Integer, ByVal _year As Long, ByVal _lst As Double, ByVal _tz As Single, ByVal _lon As Double, ByVal _lat As Double, Optional ByVal _BhavaMadhya As Boolean = True)
        ' Require initialization
        EnsureInitialized()

        ' These public fields are also the fallback inputs for the kpstline case of ayanamsha when
        ' no decimal year is passed.
        day = _day
        Month = _mon
        year = _year
        LocalSiderealTime = _lst
        TimeZoneOffset = _tz
        lon = _lon : lat = _lat

        Calc_GMT_B6_AYAN_OBLIQ_ST(_day, _mon, _year, _lst, _tz, _lon)
        '''''''''''''''''''''
        'Start finding the cusps

        'First find longitude of east intersection of ascendant
        Dim ascen As Double = fntni(-Math.Sin(fnrad(fnhtod(m_ST))) * Math.Cos(fnrad(m_obliq)) _
                                    - Math.Tan(fnrad(_lat)) * Math.Sin(fnrad(m_obliq)), _
                                    Math.Cos(fnrad(fnhtod(m_ST))))

        ' The atan2 above gives the ecliptic longitude rising in the east. Its arguments are
        ' cos(RAMC) and −sin(RAMC)·cos(ε) − tan(lat)·sin(ε), where RAMC is the sidereal time in
        ' degrees and ε the obliquity. fntni keeps the result in [0, 2π) radians.
        m_lagna = ascen

        'Next find longitude of intersection of MC with ecliptic
        Dim mc As Double = Math.Atan(Math.Tan(fnrad(fnhtod(m_ST))) / Math.Cos(fnrad(m_obliq)))
        ' Math.Atan only covers half a turn, so these two steps restore the quadrant from RAMC.
        ' Example: with a sidereal time of 3h, RAMC is 45° and tan is 1. Dividing by cos(23.44°) =
        ' 0.9175 gives 1.0899, and atan of that is 47.46°, which is positive, with RAMC below π,
        ' so MC = 47.46°.
        If mc < 0 Then mc = mc + pi
        If fnrad(fnhtod(m_ST)) > pi Then mc = mc + pi

        ' Western keeps tropical degrees, while KP and Vedic subtract the ayanamsa. In both
        ' branches fndeg turns the radian values into degrees first.
        If mymethod = TypeOfMethod.western Then
            m_lagna = moddeg(fndeg(m_lagna))
            mc = moddeg(fndeg(mc))
        End If
        If mymethod = TypeOfMethod.Kp Or mymethod = TypeOfMethod.vedic Then
            m_lagna = fnston(fndeg(m_lagna), m_ayan)
            mc = fnston(fndeg(mc), m_ayan)
        End If
        Dim i As Integer
        ' Assigning Nothing to these value types gives 0. Every loop pass sets all three values in
        ' the Select Case before using them.
        Dim dist As Single = Nothing
        Dim ff As Single = Nothing
        Dim Sign As Integer = Nothing

        ' Only the ascendant and the 4th cusp come straight from the angles here. Cusps 2, 3, 5
        ' and 6 are each solved by placidus from the tropical sidereal time.
        If mymethod = TypeOfMethod.Kp Or mymethod = TypeOfMethod.western Then
            ' Checking whether method is KP or Western,
            hsvalues(1) = m_lagna   'We put ascendant and mc where we can.
            hsvalues(4) = moddeg(mc + 180)
            'The rest of the cusps are drawn from Placidus, and put where they belong.

            For i = 2 To 6
                ' Skips 4, so the loop visits 2, 3, 5 and 6. The 4th cusp is already set from MC.
                If i = 4 Then i = 5
                ' dist sets the start of the search as an offset in hours from the sidereal time.
                ' ff divides the semi-arc, where 1.5 takes two thirds and 3 takes one third. Sign
                ' chooses which side of the meridian the cusp is solved on.
                Select Case i
                    Case 2
                        dist = 8 : ff = 1.5 : Sign = 1
                    Case 3
                        dist = 10 : ff = 3 : Sign = 1
                    Case 5
                        dist = 2 : ff = 3 : Sign = -1
                    Case 6
                        dist = 4 : ff = 1.5 : Sign = -1
                End Select
                Call placidus(m_ST, m_obliq, _lat, dist, ff, Sign)
                ' With Sign −1, placidus returns a cusp on the opposite side of the chart, so half
                ' a turn is added to place it as house 5 or 6.
                If i = 5 Then HouseCusp = HouseCusp + 180
                If i = 6 Then HouseCusp = HouseCusp + 180
                ' placidus works in tropical degrees, so KP cusps are reduced by the ayanamsa
                ' here, the same way the ascendant and MC were.
                If mymethod = TypeOfMethod.Kp Then hsvalues(i) = moddeg(HouseCusp - m_ayan)
                If mymethod = TypeOfMethod.western Then hsvalues(i) = moddeg(HouseCusp)

            Next
        End If

        ' Each quadrant is split into three equal houses. The first quadrant runs from the
        ' ascendant to the 4th cusp, and the second from the 4th cusp to the point opposite the
        ' ascendant.
        If mymethod = TypeOfMethod.vedic Then
            '''''''''
            'Equal division of the quadrants.

            hsvalues(1) = m_lagna   'We put ascendant and mc where we can.
            hsvalues(4) = moddeg(mc + 180)
            ' moddeg handles arcs that cross 0°. Example: with an ascendant of 0° and a 4th cusp
            ' of 90°, h2m is 30, giving cusps 1–3 at 0, 30 and 60. hm2h is (180 − 90)/3 = 30,
            ' giving cusps 4–6 at 90, 120 and 150.
            Dim h2m As Double = moddeg(moddeg(mc + 180) - m_lagna) / 3  '3 houses from ascendant to the 4th cusp
            Dim hm2h As Double = moddeg(moddeg(m_lagna + 180) - moddeg(mc + 180)) / 3 '3 houses from the 4th cusp to the 7th
            hsvalues(2) = moddeg(hsvalues(1) + h2m)
            hsvalues(3) = moddeg(hsvalues(2) + h2m)
            hsvalues(5) = moddeg(hsvalues(4) + hm2h)
            hsvalues(6) = moddeg(hsvalues(5) + hm2h)
            ' When False, each cusp moves to the midpoint of the house before it. With the numbers
            ' above, cusps 2–7 become 15, 45, 75, 105, 135 and 165, and cusp 1 becomes 165 + 180 =
            ' 345.
            If _BhavaMadhya = False Then
                Dim hsvaluesb4(12) As Double
                hsvaluesb4(2) = moddeg(hsvalues(1) + h2m / 2)
                hsvaluesb4(3) = moddeg(hsvalues(2) + h2m / 2)
                hsvaluesb4(4) = moddeg(hsvalues(3) + h2m / 2)
                hsvaluesb4(5) = moddeg(hsvalues(4) + hm2h / 2)
                hsvaluesb4(6) = moddeg(hsvalues(5) + hm2h / 2)
                hsvaluesb4(7) = moddeg(hsvalues(6) + hm2h / 2)
                ' There is no 0th entry to build cusp 1 from, so it is taken as the point opposite
                ' the 7th midpoint.
                hsvaluesb4(1) = moddeg(hsvaluesb4(7) + 180)

                For i = 1 To 6
                    hsvalues(i) = hsvaluesb4(i)
                Next

            End If
        End If
        ' This runs for every method: each cusp from 7 to 12 is the point opposite cusp i − 6.
        For i = 1 To 6
            hsvalues(i + 6) = moddeg(hsvalues(i) + 180)
        Next
    End Sub
    ''' <summary>
    ''' Casts a KP horary chart from a KP number instead of an ascendant computed from time and
    ''' place. The number's cusp gives the ascendant, SAYATOST turns that into the sidereal time
    ''' that would raise it, and that sidereal time then drives the MC and Placidus steps.
    ''' </summary>
    Public Sub kphousecal(ByVal _day As Integer, ByVal _mon As Integer, ByVal _year As Long, ByVal _lst As Double, ByVal _tz As Single, ByVal _lon As Double, ByVal _lat As Double, ByVal _kpnumber As Integer)
        ' Require initialization
        EnsureInitialized()

        ' Update public fields
        day = _day
        Month = _mon
        year = _year
        LocalSiderealTime = _lst
        TimeZoneOffset = _tz
        lon = _lon
        lat = _lat
        KpNumber = _kpnumber

        ' This still runs first, because m_ayan and m_obliq are needed for the number's cusp and
        ' for the house math.
        Calc_GMT_B6_AYAN_OBLIQ_ST(_day, _mon, _year, _lst, _tz, _lon)
        Dim TASC As Double
        ' Only the Kp249 and Kp2193 chart types set TASC and the first cusp. With any other chart
        ' type, TASC keeps its default of 0 and hsvalues(1) keeps whatever an earlier call left
        ' there.
        If mychart = TypeofChart.Kp249 Then
            TASC = SAYATOST(_lat, sayanlagna249(_kpnumber, m_ayan))
            ' The table lookup adds the ayanamsa to give a tropical value for SAYATOST.
            ' Subtracting it again here gives the sidereal first cusp, nudged forward by 0.0001°.
            hsvalues(1) = moddeg(sayanlagna249(_kpnumber, m_ayan) - m_ayan + 0.0001) 'first house
        End If
        If mychart = TypeofChart.Kp2193 Then
            TASC = SAYATOST(_lat, sayanlagna2193(_kpnumber, m_ayan))
            hsvalues(1) = moddeg(sayanlagna2193(_kpnumber, m_ayan) - m_ayan + 0.0001) 'first house
        End If
        'Next find longitude of intersection of MC with ecliptic
        Dim mc As Double = Math.Atan(Math.Tan(fnrad(fnhtod(TASC))) / Math.Cos(fnrad(m_obliq)))
        ' Same quadrant restoration as in housecal, but starting from TASC, so the MC matches the
        ' KP number's ascendant and not the birth time.
        If mc < 0 Then mc = mc + pi
        If fnrad(fnhtod(TASC)) > pi Then mc = mc + pi
        ' The KP cusps are sidereal, so the MC is reduced by the ayanamsa. The 10th and 4th cusps
        ' are set directly from it.
        mc = fnston(fndeg(mc), m_ayan)
        hsvalues(10) = mc   'mc, 10th house
        hsvalues(4) = moddeg(hsvalues(10) + 180)
        Dim i As Integer
        Dim dist As Single = Nothing
        Dim ff As Single = Nothing
        Dim Sign As Integer = Nothing
        ' Same pass structure as in housecal (2, 3, 5 and 6). Each cusp is reduced by the
        ' ayanamsa, because KP is the only method on this path.
        For i = 2 To 6 'For KP, Placidus cusps are calculated one at a time.
            If i = 4 Then i = 5
            Select Case i
                Case 2
                    dist = 8 : ff = 1.5 : Sign = 1
                Case 3
                    dist = 10 : ff = 3 : Sign = 1
                Case 5
                    dist = 2 : ff = 3 : Sign = -1
                Case 6
                    dist = 4 : ff = 1.5 : Sign = -1
                Case Else

            End Select
            Call placidus(TASC, m_obliq, _lat, dist, ff, Sign)

            ' Only one field is set by "placidus". This is:-
            ' HouseCusp containing the longitude of the cusp which is being evaluated in this iteration.

            If i = 5 Then HouseCusp = HouseCusp + 180
            If i = 6 Then HouseCusp = HouseCusp + 180
            hsvalues(i) = moddeg(HouseCusp - m_ayan)
        Next
        For i = 1 To 6
            hsvalues(i + 6) = moddeg(hsvalues(i) + 180)
        Next
        ' Recomputes the sidereal time from the chart's own time, so m_ST afterwards describes the
        ' clock moment and not TASC.
        m_ST = sideraltime(m_b6, _lon, m_GMT, 0)
    End Sub

    ''' <summary>
    ''' mod12 wraps the index into 1–12, so relation counts houses from i. Example: i = 11 with
    ''' relation 3 gives mod12(13) = 1, which is the first cusp. The value comes back boxed as
    ''' Object.
    ''' </summary>
    Public Function housevalue(ByVal i As Integer, Optional ByVal relation As Integer = 1) As Object
        Return hsvalues(mod12(i + relation - 1))
    End Function
    ''' <summary>
    ''' Computes longitudes twice, first at the chart moment and then one hour later, to judge
    ''' retrograde motion. It then adds the moon and the nodes, and finally shifts indices 1–12 from
    ''' the Lahiri frame used in the code below to the configured ayanamsa.
    ''' </summary>
    Public Sub planetcal(ByVal _day As Integer, ByVal _mon As Integer, ByVal _year As Long, ByVal _lst As Double, ByVal _tz As Single, ByVal _lon As Double, ByVal _lat As Double)
        EnsureInitialized()
        '''''''''''''''
        'Find 'b6' (used for ephemeris formulae) & ayanamsa
        Calc_GMT_B6_AYAN_OBLIQ_ST(_day, _mon, _year, _lst, _tz, _lon)
        ''''''''''''''''''
        '' Set longitude array to zero and retrograde array to false
        Dim i As Integer
        ' Clears both time slices and the flags, so no values from a previous chart survive.
        For i = 1 To 25
            plntlongitude(i) = 0
        Next
        For i = 1 To 12
            m_planret(i) = False
        Next
        ' Mode 0 makes each planet routine write to its own index (1–12). Mode 1 writes to index +
        ' 13.
        ComputeMode = 0
        ' sun must come first, because its calcplanet call stores m_ps and m_pt, which every later
        ' planet adds.
        Call sun(ComputeMode)
        Call mer(ComputeMode)
        Call ven(ComputeMode)
        Call mars(ComputeMode)
        ' init reads m_b6, so it runs in each pass before Jup and sat to give perturbations for
        ' that pass's time.
        Call init()
        Call Jup(ComputeMode)
        Call sat(ComputeMode)
        Call ura(ComputeMode)
        Call nep(ComputeMode)
        Call plu(ComputeMode)
        ''''''''''''''''''
        '' Now for one hour later
        ComputeMode = 1
        'Advance b6 by one hour
        m_b6 = m_b6 + 0.0000011407711613050422
        Call sun(ComputeMode)
        Call mer(ComputeMode)
        Call ven(ComputeMode)
        Call mars(ComputeMode)
        Call init()
        Call Jup(ComputeMode)
        Call sat(ComputeMode)
        Call ura(ComputeMode)
        Call nep(ComputeMode)
        Call plu(ComputeMode)
        ' Restoring m_b6 here means moon, trueRahu and the ayanamsa calls below all use the chart
        ' moment.
        m_b6 = m_b6 - 0.0000011407711613050422
        ''''''''''''''''''''''''''''''''''''''''''''
        'Calculate moon longitude.
        Call moon()
        ''''''''''''''''''''''''''''''''
        'Positions 8 and 9 hold Rahu/Ketu. When mynodetype is True the node
        'from trueRahu replaces the one set by moon.
        ''
        If mynodetype = True Then   'Calculate node plus ketu
            ' trueRahu reads m_b6 and m_GMT, so it relies on the Calc call above. Its tropical
            ' result is reduced by the Lahiri ayanamsa.
            plntlongitude(8) = moddeg(trueRahu() - ayanamsha(TypeOfAyan.Lahiri, m_b6))
            ' Ketu is always the point opposite Rahu.
            plntlongitude(9) = moddeg(plntlongitude(8) + 180)
        End If
        'Sun, moon and nodes get the same later values, so they are never retrograde.
        plntlongitude(14) = plntlongitude(1)
        plntlongitude(15) = plntlongitude(2)
        plntlongitude(21) = plntlongitude(8)
        plntlongitude(22) = plntlongitude(9)
        'A planet is retrograde when its longitude decreases, allowing for a crossing through zero.
        For i = 3 To 12
            ' Both slices are still in the same frame here, because the ayanamsa shift below
            ' touches only indices 1–12. Example: 100.20° now and 100.15° an hour later is a drop
            ' of 0.05, under 359, so the body is flagged retrograde.
            If plntlongitude(i) > plntlongitude(i + 13) And plntlongitude(i) - plntlongitude(i + 13) < 359 Then
                m_planret(i) = True
            ElseIf (plntlongitude(i) < plntlongitude(i + 13) And Math.Abs(plntlongitude(i) - plntlongitude(i + 13))) > 359 Then
                m_planret(i) = True
            Else
                m_planret(i) = False
            End If
        Next
        ' The Lahiri case only wraps the values, which shows the code treats the values computed
        ' above as Lahiri positions. Every other case adds Lahiri back and subtracts the chosen
        ' ayanamsa. An unmatched value leaves them untouched.
        Select Case myayan
            Case TypeOfAyan.sayan
                For i = 1 To 12
                    ' Sayan has an ayanamsa of 0, so adding Lahiri back gives tropical longitudes.
                    plntlongitude(i) = moddeg(plntlongitude(i) + ayanamsha(TypeOfAyan.Lahiri, m_b6))
                Next
            Case TypeOfAyan.Lahiri
                For i = 1 To 12
                    plntlongitude(i) = moddeg(plntlongitude(i))
                Next
            Case TypeOfAyan.Raman
                For i = 1 To 12
                    ' Example: if Lahiri were 23.86 and Raman 22.41, every longitude would move
                    ' forward by 1.45°.
                    plntlongitude(i) = moddeg(plntlongitude(i) + ayanamsha(TypeOfAyan.Lahiri, m_b6) - ayanamsha(TypeOfAyan.Raman, m_b6))
                Next
            Case TypeOfAyan.Kpold
                For i = 1 To 12
                    plntlongitude(i) = moddeg(plntlongitude(i) + ayanamsha(TypeOfAyan.Lahiri, m_b6) - ayanamsha(TypeOfAyan.Kpold, m_b6))
                Next
            Case TypeOfAyan.KpNew
                For i = 1 To 12
                    plntlongitude(i) = moddeg(plntlongitude(i) + ayanamsha(TypeOfAyan.Lahiri, m_b6) - ayanamsha(TypeOfAyan.KpNew, m_b6))
                Next
            Case TypeOfAyan.kpstline
                ' m_ayan is the kpstline value for the chart's own GMT date, set by the Calc call.
                For i = 1 To 12
                    ' Uses m_ayan instead of calling ayanamsha again, because the kpstline formula
                    ' needs a decimal year, which Calc_GMT_B6_AYAN_OBLIQ_ST already supplied.
                    plntlongitude(i) = moddeg(plntlongitude(i) + ayanamsha(TypeOfAyan.Lahiri, m_b6) - m_ayan)
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Index 1–12 gives the shifted chart-time value, and 14–25 gives the raw value one hour later.
    ''' </summary>
    Public Function planetvalue(ByVal i As Integer) As Object
        planetvalue = plntlongitude(i)
    End Function
    ''' <summary>
    ''' Uses ascendant + moon − sun when the time lies from sunrise up to sunset, otherwise
    ''' ascendant + sun − moon. Example: with ascendant 10, moon 200 and sun 100, the first gives
    ''' 110 and the second gives −90, which wraps to 270. When sunset is not after sunrise, the
    ''' first formula is used.
    ''' </summary>
    Public Function FortunaValue(ByVal m_ist As Double, ByVal srt As Double, ByVal sst As Double, ByVal m_sun As Double, ByVal m_moon As Double, ByVal m_lagna As Double) As Double
        If sst <= srt Then  'Which has to be wrong, coz sst>srt
            FortunaValue = moddeg(m_lagna + m_moon - m_sun)
        Else
            If m_ist >= srt AndAlso m_ist < sst Then
                FortunaValue = moddeg(m_lagna + m_moon - m_sun)
            Else
                FortunaValue = moddeg(m_lagna + m_sun - m_moon)
            End If
        End If
    End Function
    ''' <summary>
    ''' The sun and moon always report False. Any other index reads m_planret, so an index outside
    ''' 0–13 throws IndexOutOfRangeException.
    ''' </summary>
    Public Function planetretro(ByVal planetID As Integer) As Boolean

        If planetID = 1 Or planetID = 2 Then
            planetretro = False
        Else
            planetretro = m_planret(planetID)
        End If
    End Function

    ''' <summary>
    ''' Day number within the year, found by integer arithmetic. Example: 1 March in a non-leap year
    ''' gives Int(91.67 + 1 − 30) = 62. K is 1 for March onward, and subtracting 2·K gives 60. In a
    ''' leap year only K is subtracted, giving 61.
    ''' </summary>
    Private Function DayOfTheYear(ByVal d As Integer, ByVal M As Integer, ByVal y As Long) As Integer
        Dim dd As Integer
        dd = Int((275 * M) / 9 + d - 30)
        Dim K As Integer = Int((M + 9) / 12)
        If blnLeapYear(y) Then
            dd = dd - K
        Else
            dd = dd - 2 * K
        End If
        DayOfTheYear = dd
    End Function
    ''' <summary>
    ''' Estimates local sunrise from day of year, longitude and latitude. It uses the sun's
    ''' approximate longitude, right ascension and declination at about 06:00 local time, then the
    ''' hour angle at which the sun reaches the fixed zenith angle of 90.833°. It throws above 66.5°
    ''' latitude, or when no rising occurs that day.
    ''' </summary>
    Public Function FindSunRiseTime(ByVal lon As Double, ByVal lat As Double, ByVal day As Integer, ByVal mon As Integer, ByVal year As Long, ByVal tz As Single) As Double
        If Math.Abs(lat) > 66.5 Then
            Throw New ArgumentException($"Latitude {lat}° too extreme for this algorithm (use ±66° max)")
        End If
        Dim n As Integer = DayOfTheYear(day, mon, year)
        ' Longitude in hours, east positive, used both to shift the approximate time and to turn
        ' local mean time into UT.
        Dim t As Double = lon / 15
        ' The day of year plus the fraction for roughly 06:00 local time, used as the time of the
        ' sun's position.
        Dim approxTime As Double = n + (6 - t) / 24
        Dim M As Double = (0.9856 * approxTime - 3.289)
        Dim sunLong As Double = M + (1.916 * Math.Sin(M * pi / 180) + 0.02 * Math.Sin(2 * M * pi / 180)) + 282.634
        sunLong = moddeg(sunLong)
        Dim RA As Double = Math.Atan(0.91764 * Math.Tan(sunLong * pi / 180)) * (180 / pi)
        RA = moddeg(RA)
        ' Math.Atan returns the right ascension in the wrong quadrant half the time. Adding the
        ' difference between the 90° quadrants of the longitude and of RA puts RA in the same
        ' quadrant as the sun's longitude.
        Dim Lquad As Double = Int(sunLong / 90) * 90
        Dim RAquad As Double = Int(RA / 90) * 90
        RA = RA + (Lquad - RAquad)
        RA = RA / 15
        Dim sinDec As Double = 0.39782 * Math.Sin(sunLong * pi / 180)
        Dim cosDec As Double = Math.Cos(Math.Asin(sinDec))
        ' When this falls outside [-1, 1], the sun stays above or below the horizon for the whole
        ' day, and Acos would have no answer, so the method throws.
        Dim cosH As Double = (Math.Cos(90.833 * pi / 180) - (sinDec * Math.Sin(lat * pi / 180))) / (cosDec * Math.Cos(lat * pi / 180))
        If cosH < -1 Or cosH > 1 Then
            Throw New InvalidOperationException($"Sun never rises/sets at {lat}° on {day}/{mon}/{year}")
        End If
        ' For a rising, the hour angle is 360° minus Acos, in hours. The rest converts right
        ' ascension and local mean time to UT.
        Dim ut As Double = ((360 - (Math.Acos(cosH) * 180 / pi)) / 15) + RA - (0.06571 * approxTime) - 6.622 - t
        ' The local time is wrapped once into [0, 24). Example: 25.3 becomes 1.3 and −0.5 becomes
        ' 23.5. The result is also stored in the public SunriseTime field.
        SunriseTime = ut + tz
        If SunriseTime < 0 Then SunriseTime += 24
        If SunriseTime >= 24 Then
            SunriseTime -= 24
        End If
        Return SunriseTime
    End Function
    ''' <summary>
    ''' Same method as FindSunRiseTime, except that the sun is sampled near 18:00 and the hour angle
    ''' is taken directly from Acos, not from 360° minus it. The result is also stored in
    ''' SunsetTime.
    ''' </summary>
    Public Function FindSunSetTime(ByVal lon As Double, ByVal lat As Double, ByVal day As Integer, ByVal mon As Integer, ByVal year As Long, ByVal tz As Single) As Double
        If Math.Abs(lat) > 66.5 Then
            Throw New ArgumentException($"Latitude {lat}° too extreme for this algorithm (use ±66° max)")
        End If
        Dim n As Integer = DayOfTheYear(day, mon, year)
        Dim t As Double = lon / 15
        ' The sun's position is taken at about 18:00 local time, the approximate time of setting.
        Dim approxTime As Double = n + (18 - t) / 24
        Dim M As Double = (0.9856 * approxTime - 3.289)

        Dim sunLong As Double = M + (1.916 * Math.Sin(M * pi / 180) + 0.02 * Math.Sin(2 * M * pi / 180)) + 282.634
        sunLong = moddeg(sunLong)
        Dim RA As Double = Math.Atan(0.91764 * Math.Tan(sunLong * pi / 180)) * (180 / pi)
        RA = moddeg(RA)
        Dim Lquad As Double = Int(sunLong / 90) * 90
        Dim RAquad As Double = Int(RA / 90) * 90
        RA = RA + (Lquad - RAquad)
        RA = RA / 15
        Dim sinDec As Double = 0.39782 * Math.Sin(sunLong * pi / 180)
        Dim cosDec As Double = Math.Cos(Math.Asin(sinDec))
        Dim cosH As Double = (Math.Cos(90.833 * pi / 180) - (sinDec * Math.Sin(lat * pi / 180))) / (cosDec * Math.Cos(lat * pi / 180))
        'Calculation only valid if cosH lies in [-1, 1].
        If cosH < -1 Or cosH > 1 Then
            Throw New InvalidOperationException($"Sun never rises/sets at {lat}° on {day}/{mon}/{year}")
        End If
        ' For a setting, the hour angle is Acos itself, in hours.
        Dim ut As Double = (Math.Acos(cosH) * (180 / pi) / 15) + RA - (0.06571 * approxTime) - 6.622 - t
        SunsetTime = ut + tz
        If SunsetTime < 0 Then SunsetTime += 24
        If SunsetTime >= 24 Then
            SunsetTime -= 24
        End If
        Return SunsetTime
    End Function
    ''' <summary>
    ''' Gregorian rule. Example: 1900 divides by 100 but not by 400, so it is not a leap year, while
    ''' 2000 is.
    ''' </summary>
    Public Function blnLeapYear(ByVal intYear As Long) As Boolean
        Dim blnyear As Boolean = False
        If intYear Mod 4 = 0 Then
            blnyear = True
            If intYear Mod 100 = 0 AndAlso intYear Mod 400 <> 0 Then
                blnyear = False
            End If
        End If
        Return blnyear
    End Function
    ''' <summary>
    ''' Whole Julian day number, counted from noon, with the Gregorian correction applied after the
    ''' calendar switch. Example: 1 January 2000 gives c = 81598 and 2451558 before correction.
    ''' Adding 16, subtracting 67 and adding 38 gives 2451545. The day d enters only as an added
    ''' term, so a day of 0 gives the number of the previous month's last day.
    ''' </summary>
    Public Function julian(ByVal d As Integer, ByVal M As Integer, ByVal y As Long) As Double

        Dim b As Double
        Dim c As Double
        c = 12 * (y + 4800) + M - 3
        b = (2 * (c - Int(c / 12) * 12) + 7 + 365 * c) / 12
        b = Int(b) + d + Int(c / 48) - 32083
        ' Numbers up to this value are left on the Julian calendar.
        If b > 2299171 Then
            b = b + Int(c / 4800) - Int(c / 1200) + 38
        End If
        julian = b

    End Function

    ''' <summary>
    ''' Inverse of julian. A day number ending in .0 means noon. Example: jd 2451545.0 gives z =
    ''' 2451558 after the Gregorian step, then c = 6715 and e = 14. That yields day 1, month 1 and
    ''' year 2000, with hourDecimal 12.
    ''' </summary>
    Public Sub julianToDate(ByVal jd As Double, ByRef day As Integer, ByRef month As Integer,
                        ByRef year As Integer, ByRef hourDecimal As Double)

        ' Algorithm from Meeus, Astronomical Algorithms, Chapter 7
        Dim z As Long = CLng(Math.Floor(jd + 0.5))
        Dim f As Double = jd + 0.5 - z
        Dim a As Long = 0

        ' Only dates from the Gregorian switch onward get the century correction.
        If z >= 2299161 Then
            a = CLng(Math.Floor((z - 1867216.25) / 36524.25))
            z = z + 1 + a - CLng(Math.Floor(a / 4))
        End If

        Dim b As Long = z + 1524
        Dim c As Long = CLng(Math.Floor((b - 122.1) / 365.25))
        Dim d As Long = CLng(Math.Floor(365.25 * c))
        Dim e As Long = CLng(Math.Floor((b - d) / 30.6001))

        day = CInt(b - d - CLng(Math.Floor(30.6001 * e)))

        ' e counts months starting from March, so values above 13 wrap back into January and
        ' February, which also belong to the next year number.
        If e <= 13 Then
            month = CInt(e - 1)
        Else
            month = CInt(e - 13)
        End If

        If month > 2 Then
            year = CInt(c - 4716)
        Else
            year = CInt(c - 4715)
        End If

        ' Get hour decimal from the fractional part
        hourDecimal = f * 24
    End Sub

    ''' <summary>
    ''' Finds the sidereal time, in hours, at which a given tropical ascendant rises at a latitude.
    ''' It takes the ascendant's right ascension minus its semi-arc. Obliquity is a fixed 23.44°
    ''' here, not m_obliq. It throws for latitudes beyond 66.5°, for ascendants outside [0, 360),
    ''' and when the point never rises.
    ''' </summary>
    Private Function SAYATOST(ByVal _lat As Double, ByVal num_Sayan_lagna As Double) As Double
        '--- Input validation ---
        If _lat < -66.5 Or _lat > 66.5 Then
            Throw New ArgumentException($"Latitude {_lat}° too extreme for this algorithm (use ±66° max)")
        End If

        ' Ascendant must be in standard [0, 360) range.
        If num_Sayan_lagna < 0 Or num_Sayan_lagna >= 360 Then
            Throw New ArgumentException($"Ascendant {num_Sayan_lagna}° out of range [0, 360)")
        End If
        ' Move the ascendant slightly off exact multiples of 90 degrees
        If num_Sayan_lagna Mod 90 = 0 Then
            num_Sayan_lagna = num_Sayan_lagna + 0.0001
        End If

        ' 1.  Convert ascendant to radians.
        Dim rad_num_asc As Double = fnrad(num_Sayan_lagna)

        ' 2.  Convert obliquity to radians
        Dim rad_num_obliquity As Double = fnrad(23.44)

        ' 3.  Precompute trig values:
        Dim rad_cosepsilon As Double = Math.Cos(rad_num_obliquity)   ' cos(ε)
        Dim rad_sinasc As Double = Math.Sin(rad_num_asc)           ' sin(Asc)
        Dim rad_cosasc As Double = Math.Cos(rad_num_asc)       ' cos(Asc)

        ' 4.  Right ascension α = atan2( sin(Asc)·cos(ε), cos(Asc) ), brought into [0, 2π)
        Dim rad_num_alpha As Double = Math.Atan2(rad_sinasc * rad_cosepsilon, rad_cosasc)
        If rad_num_alpha < 0 Then rad_num_alpha += 2.0 * pi

        ' 5.  Declination δ of ascendant: δ = asin( sin(Asc)·sin(ε) )
        Dim rad_sinepsilon As Double = Math.Sin(rad_num_obliquity)        ' sin(ε)
        Dim rad_num_delta As Double = Math.Asin(rad_sinasc * rad_sinepsilon)

        ' 6. Semi-arc: cos(ω) = -tan(lat)·tan(δ)
        Dim rad_num_tanphi As Double = -Math.Tan(fnrad(_lat))
        Dim rad_num_tandelta As Double = Math.Tan(rad_num_delta)
        Dim rad_num_cosomega As Double = rad_num_tanphi * rad_num_tandelta
        ' Outside [-1, 1] the point is circumpolar
        If rad_num_cosomega < -1 Or rad_num_cosomega > 1 Then
            Throw New InvalidOperationException($"Circumpolar condition at latitude {_lat}° for Asc={num_Sayan_lagna}°")
        End If
        ' ω is the hour-angle semi-arc of the ascendant's declination at this latitude.
        Dim rad_num_omega As Double = Math.Acos(rad_num_cosomega)

        ' The point is rising when its right ascension is ω after the meridian, so RAMC = α − ω.
        ' modrad then wraps this into one turn.
        Dim rad_num_sidereal As Double = (rad_num_alpha - rad_num_omega)
        ' Bring into [0, 2π)
        rad_num_sidereal = modrad(rad_num_sidereal)
        ' 7.  Convert sidereal angle to degrees, then to time (hours)
        Dim deg_sidereal As Double = fndeg(rad_num_sidereal)
        ' Converts degrees to hours by dividing by 15. Example: 90° becomes 6h.
        Dim ret_STinHours As Double = fndtoh(deg_sidereal)
        Return ret_STinHours
    End Function

    '=============================================================================
    ' calcplanet(pg, ph, pp, pe, pq, pa, pno)
    '
    ' Computes the longitude of a planet given:
    '   pg = mean longitude
    '   ph = longitude of perihelion
    '   pp = longitude of the node
    '   pe = eccentricity of the orbit
    '   pq = inclination of the orbit to the ecliptic
    '   pa = semi-major axis of the orbit (in AU)
    '   pno = planet index; pno = 1 (sun) stores the heliocentric coordinates
    '         in m_ps and m_pt for use with the other planets
    '
    ' Returns the longitude in degrees [0..360)
    '=============================================================================
    Private Function calcplanet(ByVal pg As Double,
                            ByVal ph As Double,
                            ByVal pp As Double,
                            ByVal pe As Double,
                            ByVal pq As Double,
                            ByVal pa As Double,
                            ByVal pno As Integer) As Double

        Dim meanAnomaly As Double       ' mean anomaly = (pg – ph) modulo 360°
        Dim meanAnomalyRad As Double     ' in radians
        Dim eccAnom1 As Double           ' eccentric anomaly (radians)
        Dim eccAnom2 As Double           ' working value
        Dim trueAnom As Double           ' true anomaly (radians)
        Dim r As Double                  ' radial distance from Sun (AU)

        ' 1) Compute mean anomaly = pg – ph, bring into [0..360)
        meanAnomaly = pg - ph
        meanAnomaly = moddeg(meanAnomaly)

        ' 2) Convert mean anomaly to radians for the Newton–Raphson iteration
        meanAnomalyRad = fnrad(meanAnomaly)

        ' 3) Newton-Raphson iteration to solve for eccentric anomaly E:
        '   Kepler's Eq: E − e·sin(E) = meanAnomalyRad
        eccAnom1 = meanAnomalyRad + pe * Math.Sin(meanAnomalyRad)
        ' Newton steps on Kepler's equation. r here is the derivative 1 − e·cos(E), not a
        ' distance. The loop stops once a step falls under 0.01 radian, so the accuracy of E is
        ' only to that tolerance.
        Do
            eccAnom2 = eccAnom1 - pe * Math.Sin(eccAnom1) - meanAnomalyRad
            r = 1 - pe * Math.Cos(eccAnom1)
            eccAnom1 = eccAnom1 - eccAnom2 / r
        Loop While (Math.Abs(eccAnom2 / r) > 0.01)

        ' 4) Compute heliocentric distance r
        r = pa * (1 - pe * Math.Cos(eccAnom1))

        ' 5) Compute half the true anomaly (radians)
        trueAnom = Math.Atan(pe / Math.Sqrt(1 - pe * pe))
        ' atan(e/√(1−e²)) is an angle θ whose sine is e, and tan(π/4 − θ/2) equals √((1−e)/(1+e)).
        ' The next line therefore computes half the true anomaly as atan(√((1+e)/(1−e))·tan(E/2)).
        eccAnom2 = Math.Tan((pi / 4) - (trueAnom / 2))
        trueAnom = Math.Atan(Math.Tan(eccAnom1 / 2) / eccAnom2)
        ' Brings half the true anomaly into [0, π), so the full anomaly covers [0, 2π).
        If trueAnom < 0 Then trueAnom = trueAnom + pi

        ' 6) Heliocentric ecliptic coordinates
        Dim argLongitude As Double = 2 * trueAnom + fnrad(ph)
        ' argLongitude is the orbital longitude: the true anomaly plus the longitude of
        ' perihelion.
        Dim nodeRad As Double = fnrad(pp)
        Dim inclRad As Double = fnrad(pq)
        Dim fromNode As Double = argLongitude - nodeRad
        Dim inclFactor As Double = 1 - Math.Cos(inclRad)
        ' These project the orbit point onto the ecliptic plane. When the inclination is 0,
        ' inclFactor is 0 and the terms reduce to r·cos and r·sin of the orbital longitude.
        Dim xHelio As Double = (Math.Cos(argLongitude) + Math.Sin(fromNode) * Math.Sin(nodeRad) * inclFactor) * r
        Dim yHelio As Double = (Math.Sin(argLongitude) - Math.Sin(fromNode) * Math.Cos(nodeRad) * inclFactor) * r

        ' 7) The sun (pno=1) stores its coordinates
        If pno = 1 Then
            ' Stored only on the sun's call. For the sun itself, the sum below doubles the vector,
            ' which leaves the angle unchanged.
            m_ps = xHelio
            m_pt = yHelio
        End If

        ' 8) Add the stored coordinates and compute the longitude
        Dim xGeo As Double = m_ps + xHelio
        ' Every other planet adds the sun's stored vector to its own, giving the direction seen
        ' from Earth.
        Dim yGeo As Double = m_pt + yHelio

        ' Restores the quadrant that Math.Atan loses. Example: x = −1, y = 1 gives atan −45°, plus
        ' 180 = 135°. If both components are exactly 0, the angle is NaN and moddeg throws.
        Dim ang As Double = fndeg(Math.Atan(yGeo / xGeo))
        If xGeo < 0 Then
            ang = ang + 180
        Else
            If yGeo < 0 Then ang = ang + 360
        End If

        ' 9) Bring final longitude into [0..360)
        calcplanet = moddeg(ang)
    End Function

    ''' <summary>
    ''' Mean longitude, perihelion and eccentricity are linear in m_b6. Inclination and node are 0.
    ''' Writes index 1, or 14 in mode 1.
    ''' </summary>
    Private Sub sun(ByVal ret As Object)
        ' Longitude of the sun
        Dim pg As Double = 360 * fnfrac(0.71455 + 99.99826 * m_b6)
        Dim ph As Double = 258.76 + 0.323 * m_b6
        Dim pp As Double = 0
        Dim pe As Double = 0.016751 - 0.000042 * m_b6
        Dim pq As Double = 0
        Dim pa As Double = 1
        Dim pno As Integer = 1
        ' ret is compared with 0 and 1 only, so any other value writes nothing.
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub

    ''' <summary>
    ''' Writes index 4 in mode 0 and index 17 in mode 1.
    ''' </summary>
    Private Sub mer(ByVal ret As Object)
        ' Longitude of mercury
        Dim pg As Double = 360 * fnfrac(0.43255 + 415.20187 * m_b6)
        Dim ph As Double = 53.44 + 0.159 * m_b6
        Dim pp As Double = 24.69 - 0.211 * m_b6
        Dim pe As Double = 0.205614 + 0.00002 * m_b6
        Dim pq As Double = 7.00288 + 0.001861 * m_b6
        Dim pa As Double = 0.3871
        Dim pno As Integer = 4
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub

    ''' <summary>
    ''' Writes index 6 in mode 0 and index 19 in mode 1.
    ''' </summary>
    Private Sub ven(ByVal ret As Object)
        ' Longitude of venus
        Dim pg As Double = 360 * fnfrac(0.88974 + 162.54949 * m_b6)
        Dim ph As Double = 107.7 + 0.012 * m_b6
        Dim pp As Double = 53.22 - 0.496 * m_b6
        Dim pe As Double = 0.00682 - 0.000048 * m_b6
        Dim pq As Double = 3.39363 + 0.001 * m_b6
        Dim pa As Double = 0.72333
        Dim pno As Integer = 6
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub

    ''' <summary>
    ''' Writes index 3 in mode 0 and index 16 in mode 1.
    ''' </summary>
    Private Sub mars(ByVal ret As Object)
        ' Longitude of mars
        Dim pg As Double = 360 * fnfrac(0.75358 + 53.16751 * m_b6)
        Dim ph As Double = 311.76 + 0.445 * m_b6
        Dim pp As Double = 26.33 - 0.625 * m_b6
        Dim pe As Double = 0.093313 - 0.000092 * m_b6
        Dim pq As Double = 1.850333 - 0.000675 * m_b6
        Dim pa As Double = 1.5237
        Dim pno As Integer = 3
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub
    ''' <summary>
    ''' Computes periodic corrections for Jupiter and Saturn from the current m_b6, using arguments
    ''' built from their mean motions and a third slower one. The corrections are stored in jupc and
    ''' satc. Mean longitude and perihelion terms are in degrees, and eccentricity and semi-major
    ''' axis terms are scaled by 1e-7 and 1e-6.
    ''' </summary>
    Private Sub init()
        '
        ' Perturbation corrections for Jupiter (jupc) and Saturn (satc):
        ' index 0 = mean longitude, 1 = perihelion (divided by eccentricity later),
        ' 2 = eccentricity, 3 = semi-major axis.
        '
        Dim tFactor As Double = m_b6 / 5 + 0.1
        Dim jupArg As Double = 2 * pi * fnfrac(0.65965 + 8.43029 * m_b6)
        Dim satArg As Double = 2 * pi * fnfrac(0.73866 + 3.39476 * m_b6)
        Dim uraArg As Double = 2 * pi * fnfrac(0.67644 + 1.19019 * m_b6)
        ' greatIneq combines five times the Saturn argument minus twice the Jupiter argument.
        ' satJup and uraSat are the differences between the slower and faster arguments.
        Dim greatIneq As Double = 5 * satArg - 2 * jupArg
        Dim uraSat As Double = uraArg - satArg
        Dim satJup As Double = satArg - jupArg
        Dim sinV As Double = Math.Sin(greatIneq)
        Dim sin2V As Double = Math.Sin(2 * greatIneq)
        Dim cosV As Double = Math.Cos(greatIneq)
        Dim cos2V As Double = Math.Cos(2 * greatIneq)
        Dim sinQ As Double = Math.Sin(satJup)
        Dim sin2Q As Double = Math.Sin(2 * satJup)
        Dim sin3Q As Double = Math.Sin(3 * satJup)
        Dim cosQ As Double = Math.Cos(satJup)
        Dim cos2Q As Double = Math.Cos(2 * satJup)
        Dim cos3Q As Double = Math.Cos(3 * satJup)
        Dim sinZ As Double = Math.Sin(satArg)
        Dim sin2Z As Double = Math.Sin(2 * satArg)
        Dim sin3Z As Double = Math.Sin(3 * satArg)
        Dim cosZ As Double = Math.Cos(satArg)
        Dim cos2Z As Double = Math.Cos(2 * satArg)
        Dim cos3Z As Double = Math.Cos(3 * satArg)
        Dim jupLong As Double
        Dim jupPeri As Double
        Dim jupEcc As Double
        Dim jupAxis As Double
        Dim satLong As Double
        Dim satPeri As Double
        Dim satEcc As Double
        Dim satAxis As Double
        Dim sin3UraSat As Double = Math.Sin(3 * uraSat)

        ' Jupiter
        jupLong = (0.331 - 0.01 * tFactor) * sinV - 0.064 * tFactor * cosV + 0.014 * sinQ
        jupLong = jupLong + 0.018 * sin2Q - 0.034 * cosQ * sinZ - 0.036 * sinQ * cosZ
        jupPeri = 0.007 * sinV - 0.02 * cosV + sinZ * (0.007 * sinQ + 0.034 * cosQ + 0.006 * cos2Q)
        jupPeri = jupPeri + cosZ * (0.038 * sinQ + 0.006 * sin2Q - 0.007 * cosQ)
        jupPeri = jupPeri + sin2Z * (-0.005 * sinQ + 0.004 * cosQ) + cos2Z * (0.004 * sinQ + 0.006 * cosQ)
        jupEcc = 3606 * sinV + (1289 - 580 * tFactor) * cosV + sinZ * (-6764 * sinQ - 1110 * sin2Q - 204 + 1284 * cosQ)
        jupEcc = jupEcc + cosZ * (1460 * sinQ - 817 + 6074 * cosQ + 992 * cos2Q + 508 * cos3Q)
        jupEcc = jupEcc + sin2Z * (-956 * sinQ - 997 * cosQ + 480 * cos2Q)
        jupEcc = jupEcc + cos2Z * (-956 * sinQ + 490 * sin2Q + 179 + 1024 * cosQ - 437 * cos2Q)
        jupEcc = jupEcc * 0.0000001
        jupAxis = -263 * cosV + 205 * cosQ + 693 * cos2Q + 312 * cos3Q
        jupAxis = jupAxis + sinZ * (299 * sinQ + 181 * cos2Q) + cosZ * (204 * sin2Q + 111 * sin3Q - 337 * cosQ - 111 * cos2Q)
        jupAxis = jupAxis * 0.000001

        ' Saturn
        satLong = (-0.814 + 0.018 * tFactor - 0.17 * tFactor * tFactor) * sinV
        satLong = satLong + (-0.01 + 0.161 * tFactor) * cosV - 0.149 * sinQ - 0.041 * sin2Q - 0.015 * sin3Q
        satLong = satLong + sinZ * (-0.006 - 0.017 * sin2Q + 0.081 * cosQ + 0.015 * cos2Q)
        satLong = satLong + cosZ * (0.086 * sinQ + 0.025 * cosQ + 0.014 * cos2Q + 0.006 * cos3Q)
        satPeri = (0.077 + 0.007 * tFactor) * sinV + (0.046 - 0.015 * tFactor) * cosV - 0.007 * sinQ
        satPeri = satPeri - sinZ * (0.076 * sinQ + 0.025 * sin2Q + 0.009 * sin3Q)
        satPeri = satPeri + cosZ * (-0.073 - 0.15 * cosQ + 0.027 * cos2Q + 0.01 * cos3Q)
        satPeri = satPeri + cos3Z * (-0.014 * sinQ - 0.008 * cosQ + 0.014 * cos2Q)
        satPeri = satPeri + cos2Z * (-0.014 * sinQ + 0.012 * sin2Q + 0.015 * cosQ - 0.013 * cos2Q)
        satEcc = (-7927 + 2548 * tFactor) * sinV + (13381 + 1226 * tFactor) * cosV
        satEcc = satEcc + 248 * sin2V - 305 * cos2V + 412 * sin2Q
        satEcc = satEcc + sinZ * (12415 + (390 - 617 * tFactor) * sinQ + 26599 * cosQ - 4687 * cos2Q - 1870 * cos3Q - 821 * Math.Cos(4 * satJup))
        satEcc = satEcc + cosZ * (163 - 611 * tFactor - 12696 * sinQ - 4200 * sin2Q - 1503 * sin3Q - 619 * Math.Sin(4 * satJup) - (282 + 1306 * tFactor) * cosQ)
        satEcc = satEcc + sin2Z * (-350 + 2211 * sinQ - 2208 * sin2Q - 568 * sin3Q - 2780 * cosQ + 2022 * cos2Q)
        satEcc = satEcc + cos2Z * (-490 - 2842 * sinQ - 1594 * cosQ + 2162 * cos2Q + 561 * cos3Q + 469 * sin3UraSat)
        satEcc = satEcc * 0.0000001
        satAxis = 572 * sinV + 2933 * cosV + 33629 * cosQ - 3081 * cos2Q - 1423 * cos3Q - 671 * Math.Cos(4 * satJup)
        satAxis = satAxis + sinZ * (1098 - 2812 * sinQ + 688 * sin2Q - 393 * sin3Q + 2138 * cosQ - 999 * cos2Q - 642 * cos3Q)
        satAxis = satAxis + cosZ * (-890 + 2206 * sinQ - 1590 * sin2Q - 647 * sin3Q + 2285 * cosQ + 2172 * cos2Q + 296 * cos3Q)
        satAxis = satAxis + sin2Z * (-267 * sin2Q - 778 * cosQ + 495 * cos2Q + 250 * cos3Q)
        satAxis = satAxis + cos2Z * (-856 * sinQ + 441 * sin2Q + 296 * cos2Q + 211 * cos3Q)
        satAxis = satAxis + sin3Z * (-427 * sinQ + 398 * sin3Q) + cos3Z * (344 * cosQ - 427 * cos3Q)
        satAxis = satAxis * 0.000001

        ' Element 1 of each array is divided by the corrected eccentricity in Jup and sat, not
        ' here.
        jupc(0) = jupLong
        jupc(1) = jupPeri
        jupc(2) = jupEcc
        jupc(3) = jupAxis
        satc(0) = satLong
        satc(1) = satPeri
        satc(2) = satEcc
        satc(3) = satAxis
    End Sub
    ''' <summary>
    ''' Mean longitude, eccentricity and semi-major axis include the init corrections. Writes index
    ''' 5 in mode 0 and index 18 in mode 1.
    ''' </summary>
    Private Sub Jup(ByVal ret As Object)
        ' Longitude of Jupiter
        Dim pg As Double = 360 * fnfrac(0.59886 + 8.43029 * m_b6) + jupc(0)
        ' The eccentricity must be computed before the perihelion, because the perihelion
        ' correction is divided by it.
        Dim pe As Double = 0.048335 - 0.000164 * m_b6 + jupc(2)
        Dim ph As Double = 350.26 + 0.214 * m_b6 + jupc(1) / pe
        Dim pp As Double = 76.98 - 0.386 * m_b6
        Dim pq As Double = 1.308376 - 0.005696 * m_b6
        Dim pa As Double = 5.2026 + jupc(3)
        Dim pno As Integer = 5
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub
    ''' <summary>
    ''' Same order as Jup, with Saturn's terms. Writes index 7 in mode 0 and index 20 in mode 1.
    ''' </summary>
    Private Sub sat(ByVal ret As Object)
        ' Longitude of saturn
        Dim pg As Double = 360 * fnfrac(0.67807 + 3.39476 * m_b6) + satc(0)
        Dim pe As Double = 0.055892 - 0.000346 * m_b6 + satc(2)
        Dim ph As Double = 68.64 + 0.562 * m_b6 + satc(1) / pe
        Dim pp As Double = 90.33 - 0.523 * m_b6
        Dim pq As Double = 2.49252 - 0.00392 * m_b6
        Dim pa As Double = 9.5547 + satc(3)
        Dim pno As Integer = 7
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub
    ''' <summary>
    ''' Writes index 10 in mode 0 and index 23 in mode 1.
    ''' </summary>
    Private Sub ura(ByVal ret As Object)
        ' Longitude of uranus
        Dim pg As Double = 360 * fnfrac(0.61372 + 1.19019 * m_b6)
        ' A small sine correction is applied to the mean longitude before the orbit is solved.
        pg = pg - 0.166 * Math.Sin(fnrad(pg + 50 + plntlongitude(0)))
        Dim ph As Double = 149.09 + 0.088 * m_b6
        Dim pp As Double = 51.02 - 0.897 * m_b6
        Dim pe As Double = 0.046344 - 0.000027 * m_b6
        Dim pq As Double = 0.772464 + 0.000625 * m_b6
        Dim pa As Double = 19.218
        Dim pno As Integer = 10
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub
    ''' <summary>
    ''' Writes index 11 in mode 0 and index 24 in mode 1.
    ''' </summary>
    Private Sub nep(ByVal ret As Object)
        ' Longitude of neptune
        Dim pg As Double = 360 * fnfrac(0.17361 + 0.60692 * m_b6)
        pg = pg + 0.1 - 0.1 * Math.Sin(fnrad((pg / 2) - 90 + plntlongitude(0))) + 0.166 * Math.Sin(m_b6 - 1)
        Dim ph As Double = 24.27 + 0.028 * m_b6
        Dim pp As Double = 108.22 - 0.297 * m_b6
        Dim pe As Double = 0.009 + 0.000006 * m_b6
        Dim pq As Double = 1.779242 - 0.009544 * m_b6
        Dim pa As Double = 30.11
        Dim pno As Integer = 11
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub
    ''' <summary>
    ''' Pluto's eccentricity is held fixed here. Writes index 12 in mode 0 and index 25 in mode 1.
    ''' </summary>
    Private Sub plu(ByVal ret As Object)
        ' Longitude of pluto
        Dim pg As Double = 360 * fnfrac(0.19434 + 0.40254 * m_b6)
        pg = pg - 0.1 * Math.Sin(fnrad(pg + plntlongitude(0)))
        Dim ph As Double = 200.02 + 0.002 * m_b6
        Dim pp As Double = 86.49 - 0.038 * m_b6
        Dim pe As Double = 0.248644
        Dim pq As Double = 17.146778 - 0.005531 * m_b6
        Dim pa As Double = 39.52
        Dim pno As Integer = 12
        If ret = 0 Then
            plntlongitude(pno) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
        If ret = 1 Then
            plntlongitude(pno + 13) = calcplanet(pg, ph, pp, pe, pq, pa, pno)
        End If
    End Sub

    ''' <summary>
    ''' Computes the moon's longitude from a series of sine terms in its mean elongation, anomalies
    ''' and node, then reduces it to the ecliptic. It also writes the mean ascending node and its
    ''' opposite. Both slices (2/15, 8/21, 9/22) get the same values, so the retrograde test never
    ''' sees movement for them.
    ''' </summary>
    Private Sub moon()
        ''
        '' Longitude of the moon and its node
        '' pg     Mean sun longitude (as in procedure sun)
        '' ph     Longitude of sun's perigee (as in procedure sun)
        '' pp     Mean lunar longitude
        '' pe     Longitude of lunar perigee
        '' pf     Longitude of lunar node
        ''
        Dim pg As Double
        Dim ph As Double
        Dim pp As Double
        Dim pe As Double
        Dim pd As Double
        Dim pm As Double
        Dim ps As Double
        Dim pf As Double
        Dim ang1 As Double
        Dim ang2 As Double

        ' These are the same mean longitude and perihelion of the sun as in sun, so the solar
        ' anomaly ang2 matches that routine.
        pg = 360 * fnfrac(0.71455 + 99.99826 * m_b6)
        ph = 258.76 + 0.323 * m_b6
        pp = 360 * fnfrac(0.68882 + 1336.851353 * m_b6)
        pe = 360 * fnfrac(0.8663 + 11.298994 * m_b6 - 0.00003 * m_b6 * m_b6)
        ' The node's coefficient is negative, so its longitude decreases with time. moddeg keeps
        ' it in [0, 360).
        pf = 360 * fnfrac(0.65756 - 5.376495 * m_b6)
        pf = moddeg(pf)
        ang1 = fnrad(pp - pe)
        ang2 = fnrad(pg - ph)
        pd = fnrad(pp - pg)
        pm = fnrad(pp - pf)
        ' ang1 is the moon's mean anomaly, ang2 the sun's, pd the mean elongation and pm the
        ' distance from the node. Each term adds a periodic correction in degrees to the mean
        ' longitude.
        ps = pp + 6.2888 * Math.Sin(ang1) + 0.2136 * Math.Sin(2 * ang1) + 0.01 * Math.Sin(3 * ang1) + 1.274 * Math.Sin((2 * pd) - ang1) + 0.0085 * Math.Sin((4 * pd) - (2 * ang1))
        ps = ps - 0.0347 * Math.Sin(pd) + 0.6583 * Math.Sin(2 * pd) + 0.0039 * Math.Sin(4 * pd) - 0.1856 * Math.Sin(ang2) - 0.0021 * Math.Sin(2 * ang2) + 0.0052 * Math.Sin(ang1 - pd)
        ps = ps - 0.0588 * Math.Sin((2 * ang1) - (2 * pd)) + 0.0572 * Math.Sin(2 * pd - ang1 - ang2) + 0.0533 * Math.Sin(ang1 + (2 * pd)) + 0.0458 * Math.Sin(2 * pd - ang2) + 0.041 * Math.Sin(ang1 - ang2) - 0.0305 * Math.Sin(ang1 + ang2)
        ps = ps - 0.0237 * Math.Sin((2 * pm) - ang1) - 0.0153 * Math.Sin((2 * pm) - (2 * pd)) + 0.0107 * Math.Sin((4 * pd) - ang1) - 0.0079 * Math.Sin(-ang1 + ang2 + 2 * pd) - 0.0068 * Math.Sin(ang2 + 2 * pd) + 0.005 * Math.Sin(ang2 + pd)
        ps = ps - 0.0023 * Math.Sin(ang1 + pd) + 0.004 * Math.Sin((2 * ang1) + (2 * pd)) + 0.004 * Math.Sin(ang1 - ang2 + (2 * pd)) - 0.0037 * Math.Sin((3 * ang1) - (2 * pd)) - 0.0026 * Math.Sin(ang1 - (2 * pd) + (2 * pm)) + 0.0027 * Math.Sin(2 * ang1 - ang2)
        ps = ps - 0.0024 * Math.Sin((2 * ang1) + ang2 - (2 * pd)) + 0.0022 * Math.Sin((2 * pd) - (2 * ang2)) - 0.0021 * Math.Sin((2 * ang1) + ang2) + 0.0021 * Math.Sin(fnrad(pf)) + 0.0021 * Math.Sin((2 * pd) - ang1 - (2 * ang2))

        ps = ps - 0.0018 * Math.Sin(ang1 + (2 * pd) - (2 * pm)) + 0.0012 * Math.Sin((4 * pd) - ang1 - ang2) - 0.0008 * Math.Sin((3 * pd) - ang1)
        'Reduction to the ecliptic
        Dim pr As Double
        ' The reduction term depends on twice the distance of the moon from the node and shifts
        ' the longitude by at most 0.1143° plus a constant 0.004°.
        pr = fnrad(2 * (ps - pf))
        Dim pt As Double
        pt = ps - 0.1143 * Math.Sin(pr) + 0.004
        pt = moddeg(pt)
        plntlongitude(2) = pt
        plntlongitude(15) = pt
        ''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' The ascending node is the point where the moon crosses the ecliptic
        '' from south to north; the descending node is opposite to it.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim pu As Double
        pu = pf
        ' The node here is the mean node. planetcal overwrites indices 8 and 9 with trueRahu when
        ' mynodetype is True.
        plntlongitude(8) = pu
        plntlongitude(21) = pu
        Dim pv As Double
        pv = pu + 180
        pv = moddeg(pv)
        plntlongitude(9) = pv
        plntlongitude(22) = pv
    End Sub

    ''' <summary>
    ''' Computes the tropical longitude of the moon's node. It uses a polynomial for the mean node
    ''' plus five periodic terms, in centuries from the 2000 epoch, built from the m_b6 and m_GMT of
    ''' the last Calc_GMT_B6_AYAN_OBLIQ_ST run.
    ''' </summary>
    Private Function trueRahu() As Double
        Dim rahu As Double, b As Double, d As Double, e As Double, f As Double, g As Double, h As Double, i As Double, j As Double
        ' 2451545 is the julian date of noon 1 Jan 2000. 36525 is number of days in a julian century
        ' The day number of the GMT date (not the local one), taken back from m_b6 of the last Calc
        ' run.
        m_julian = m_b6 * 36525 + 2415020 - m_GMT / 24 + 0.5
        Const m_julian2000 As Single = 2451545
        Const m_julianCentury As Single = 36525
        ' The GMT and half-day terms cancel, so b reduces to m_b6 − 1, which is 0 at the 2000 noon
        ' epoch.
        b = (m_julian - m_julian2000 + m_GMT / 24 - 0.5) / m_julianCentury
        d = b * b
        e = d * b
        f = e * b
        '' Mean longitude of the ascending node, then the mean elongation D, the sun's mean anomaly M,
        '' the moon's mean anomaly M' and the moon's argument of latitude F.
        rahu = moddeg(125.0445479 - (1934.1362891 * b) + (0.0020754 * d) + (e / 467441) - (f / 60616000))
        ' g, h, i and j are the angles D, M, M' and F in radians. Each one is wrapped into one
        ' turn before conversion.
        g = fnrad(moddeg(297.8501921 + 445267.1114034 * b - 0.0018819 * d + e / 545868 - f / 113065000)) 'D
        h = fnrad(moddeg(357.5291092 + 35999.0502909 * b - 0.0001536 * d + e / 24490000)) 'M
        i = fnrad(moddeg(134.9633964 + 477198.8675055 * b + 0.0087414 * d + e / 69699 - f / 14712000)) 'M'
        j = fnrad(moddeg(93.272095 + 483202.0175233 * b - 0.0036539 * d - e / 3526000 + f / 863310000)) 'F
        '' Periodic terms for the true node.
        rahu = rahu - (1.4979 * Math.Sin(2 * (g - j)))
        rahu = rahu - (0.15 * Math.Sin(h))
        rahu = rahu - (0.1226 * Math.Sin(2 * g))
        rahu = rahu + (0.1176 * Math.Sin(2 * j))
        rahu = rahu - (0.0801 * Math.Sin(2 * (i - j)))
        rahu = moddeg(rahu)
        Return rahu
    End Function

    ''' <summary>
    ''' Returns the ayanamsa in degrees for a time given in b6 centuries. The parameter m_b6 hides
    ''' the field, so callers can ask for any time. An enum value outside these cases leaves the
    ''' result at 0.
    ''' </summary>
    Public Function ayanamsha(ByVal inputayan As TypeOfAyan, ByVal m_b6 As Double, Optional ByVal m_DecimalYear As Double = 0) As Double
        Select Case inputayan
            Case TypeOfAyan.Kpold
                ' Kpold is Lahiri minus 0.0891667°. Example: at b6 = 1, Lahiri is 23.856498 and
                ' Kpold is 23.767331.
                ayanamsha = 22.460148 + 1.396042 * m_b6 + 0.000308 * m_b6 * m_b6 - 0.1 + 0.0108333
            Case TypeOfAyan.Lahiri
                ayanamsha = 22.460148 + 1.396042 * m_b6 + 0.000308 * m_b6 * m_b6
            Case TypeOfAyan.Raman
                ayanamsha = 21.013972 + 1.398191 * m_b6
            Case TypeOfAyan.sayan
                ayanamsha = 0
            Case TypeOfAyan.kpstline
                ' Without a decimal year, the date comes from the public day, Month and year
                ' fields, which only housecal and kphousecal set. Example: a decimal year of 2000
                ' gives 1709 × 0.0139552 = 23.85°.
                If m_DecimalYear > 0 Then
                    ayanamsha = (50.2388475 / 3600) * (m_DecimalYear - 291)
                Else
                    ayanamsha = (50.2388475 / 3600) * (DecimalYear(year, Month, day) - 291)
                End If
            Case TypeOfAyan.KpNew
                Dim jd_base As Double = 2415125 ' Base epoch (Julian day)
                ' Turns b6 back into a Julian day. Example: b6 = 1 gives 2451545, which is 99.7146
                ' years after jd_base. That gives 85560.65 arcseconds, or 23.7668°.
                Dim m_julian As Double = m_b6 * 36525 + 2415020
                If m_julian - jd_base >= 0 Then
                    Dim fractionalNumberofYears As Double = (m_julian - jd_base) / 365.242199
                    'E = A + B*Y + C*Y^2 in arcseconds
                    ayanamsha = (80550 + 50.2388475 * fractionalNumberofYears + 0.00011125 * fractionalNumberofYears * fractionalNumberofYears) / 3600
                Else

                    ' Before jd_base, KpNew falls back to the Kpold formula.
                    ayanamsha = 22.460148 + 1.396042 * m_b6 + 0.000308 * m_b6 * m_b6 - 0.1 + 0.0108333
                End If

        End Select
        ayanamsha = ayanamsha
    End Function
    ''' <summary>
    ''' Same formulas as the other overload, but it derives its own b6 from a date, time and zone,
    ''' and leaves every field untouched.
    ''' </summary>
    Public Function ayanamsha(ByVal inputayan As TypeOfAyan, ByVal inputday As Integer, ByVal inputmonth As Integer, ByVal inputyear As Long, ByVal inputLST As Double, ByVal inputTZ As Single) As Double
        Dim GMT As Double = inputLST - inputTZ
        ' Only the day is stepped. julian adds the day linearly, so day 0 or one past the month's
        ' end still gives the neighbouring day number. DecimalYear in the kpstline case clamps
        ' such a day into the month.
        If GMT < 0 Then
            GMT = GMT + 24
            inputday = inputday - 1
        ElseIf GMT >= 24 Then
            GMT = GMT - 24
            inputday = inputday + 1
        End If

        ' (GMT − 12)/24 equals GMT/24 − 0.5, the same midnight adjustment as in
        ' Calc_GMT_B6_AYAN_OBLIQ_ST.
        Dim m_b6 As Double = (julian(inputday, inputmonth, inputyear) - 2415020 + (GMT - 12) / 24) / 36525
        Select Case inputayan
            Case TypeOfAyan.Kpold
                ayanamsha = 22.460148 + 1.396042 * m_b6 + 0.000308 * m_b6 * m_b6 - 0.1 + 0.0108333
            Case TypeOfAyan.Lahiri
                ayanamsha = 22.460148 + 1.396042 * m_b6 + 0.000308 * m_b6 * m_b6
            Case TypeOfAyan.Raman
                ayanamsha = 21.013972 + 1.398191 * m_b6
            Case TypeOfAyan.sayan
                ayanamsha = 0
            Case TypeOfAyan.kpstline

                ayanamsha = (50.2388475 / 3600) * (DecimalYear(inputyear, inputmonth, inputday) - 291)

            Case TypeOfAyan.KpNew
                Dim jd_base As Double = 2415125 ' Base epoch (Julian day)
                ' Built directly from the date, which gives the same value as b6·36525 + 2415020
                ' in the first overload.
                Dim m_julian As Double = julian(inputday, inputmonth, inputyear) + (GMT - 12) / 24
                If m_julian - jd_base >= 0 Then
                    Dim fractionalNumberofYears As Double = (m_julian - jd_base) / 365.242199
                    'E = A + B*Y + C*Y^2 in arcseconds
                    ayanamsha = (80550 + 50.2388475 * fractionalNumberofYears + 0.00011125 * fractionalNumberofYears * fractionalNumberofYears) / 3600  '3600 to convert arcseconds to degrees
                Else
                    ayanamsha = 22.460148 + 1.396042 * m_b6 + 0.000308 * m_b6 * m_b6 - 0.1 + 0.0108333
                End If
        End Select
        ayanamsha = ayanamsha
    End Function
    ''' <summary>
    ''' Local sidereal time in hours: Greenwich sidereal time at 0h, plus the GMT hours, plus east
    ''' longitude in hours, wrapped into [0, 24). Example: at b6 = 1 the 0h value is 24 × 0.2790553
    ''' = 6.697h, so at GMT 0 and longitude 0 the result is 6.697h.
    ''' </summary>
    Private Function sideraltime(ByVal m_b6 As Double, ByVal m_lon As Double, ByVal m_GMT As Double, Optional ByVal m_lst As Double = 0) As Double
        Dim m_localsidereal As Double
        Dim m_gmst As Double
        'ratio of sidereal to solar time applied to GMT
        Dim ratio As Double = 1
        '''''''''''''''''''''''''''''''''''''''''''''
        ' Sidereal time at Greenwich at 0h
        m_gmst = 24 * fnfrac(0.276919398 + 100.0021359 * m_b6)
        ' To calculate local sidereal time, need longitude, east positive, in hours
        Dim m_lonh As Double = fndtoh(m_lon)
        ' Local sidereal time in hours
        m_localsidereal = 24 * fnfrac(((m_gmst + m_GMT * ratio + m_lonh) / 24))
        ' fnfrac has already wrapped the value. modtime guards the [0, 24) range once more.
        sideraltime = modtime(m_localsidereal)
    End Function

    ''''''''''''''''''
    Private Function fnfrac(ByVal X As Double) As Double

        'pre-condition: none
        'post-condition: return X - floor(X), a number
        '   in the interval [0,1).

        fnfrac = X - Math.Floor(X)
        ' These guards catch rounding at the edges. Example: −0.25 gives −0.25 − (−1) = 0.75.
        If (fnfrac < 0) Then fnfrac = 0
        If (fnfrac >= 1) Then fnfrac = fnfrac - 1
    End Function

    ''' <summary>
    ''' Every angle stored in the class passes through here. Example: −30 becomes 330 and 725
    ''' becomes 5. NaN or infinity throws, so a failed trig step surfaces as an ArgumentException.
    ''' </summary>
    Private Function moddeg(ByVal X As Double) As Double
        'pre-condition: X is not NaN or Infinity
        'post-condition: return X shifted by multiples of +/- 360
        '   to fall in the interval [0, 360).

        If (Double.IsNaN(X) OrElse Double.IsInfinity(X)) Then
            Throw New ArgumentException("Invalid angle (NaN or Infinity)")
        End If
        X = X - 360 * Math.Floor(X / 360)

        If (X < 0) Then X = X + 360
        If (X >= 360) Then X = X - 360
        moddeg = X
    End Function

    ''' <summary>
    ''' Radian counterpart of moddeg, used by SAYATOST. Example: −π/2 becomes 3π/2.
    ''' </summary>
    Private Function modrad(ByVal X As Double) As Double
        ' Ensure x is in [0,2π). Throws if NaN/Infinity
        If Double.IsNaN(X) OrElse Double.IsInfinity(X) Then
            Throw New ArgumentException("Invalid angle (NaN or Infinity)")
        End If
        Dim twoPi As Double = 2.0 * pi
        X = X - twoPi * Math.Floor(X / twoPi)
        If (X < 0) Then X = X + twoPi
        If (X >= twoPi) Then X = X - twoPi
        modrad = X
    End Function

    ''' <summary>
    ''' Example: 25 hours becomes 1 and −1 becomes 23.
    ''' </summary>
    Private Function modtime(ByVal X As Double) As Double

        'pre-condition: none
        'post-condition: return X shifted by multiples of +/- 24
        '   to fall in the interval [0, 24).

        X = X - 24 * Math.Floor(X / 24)

        If (X < 0) Then X = X + 24
        If (X >= 24) Then X = X - 24
        modtime = X
    End Function

    ''' <summary>
    ''' Throws ArgumentOutOfRangeException outside [-1, 1] instead of letting Math.Asin return NaN.
    ''' </summary>
    Private Function fnsni(ByVal X As Double) As Double

        'pre-condition: -1 <= X <= 1
        'post-condition: return sin^-1(X) in radians
        If (X < -1 Or X > 1) Then Throw New System.ArgumentOutOfRangeException("X", X, "asin() domain error: X must be in [-1, 1]")
        fnsni = Math.Asin(X)
    End Function

    ''' <summary>
    ''' placidus clamps its value into [-1, 1] before calling this, so it does not throw on that
    ''' path.
    ''' </summary>
    Private Function fncsi(ByVal X As Double) As Double

        'pre-condition: -1 <= X <= 1
        'post-condition: return cos^-1(X) in radians
        If (X < -1 Or X > 1) Then Throw New System.ArgumentOutOfRangeException("X", X, "acos() domain error: X must be in [-1, 1]")
        fncsi = Math.Acos(X)
    End Function

    ''' <summary>
    ''' Takes x first and y second, the reverse of Math.Atan2, and lifts negative results into [0,
    ''' 2π).
    ''' </summary>
    Private Function fntni(ByVal X As Double, ByVal y As Double) As Double
        Dim result As Double = Math.Atan2(y, X)
        If (result < 0) Then result = result + 2 * pi
        fntni = result
    End Function

    Private Function fnrad(ByVal X As Double) As Double
        fnrad = X * (pi / 180)
    End Function

    Private Function fndeg(ByVal X As Double) As Double
        fndeg = X * (180 / pi)
    End Function
    Private Function fnhtod(ByVal X As Double) As Double
        fnhtod = X * 15
    End Function

    Private Function fndtoh(ByVal X As Double) As Double
        fndtoh = X * (1 / 15)
    End Function
    ''' <summary>
    ''' Sidereal to tropical: adds the ayanamsa and wraps.
    ''' </summary>
    Private Function fnntos(ByVal X As Double, ByVal ayan As Double) As Double
        fnntos = moddeg(X + ayan)
    End Function
    ''' <summary>
    ''' Tropical to sidereal: subtracts the ayanamsa and wraps. Example: 10° with an ayanamsa of
    ''' 23.85 gives 346.15°.
    ''' </summary>
    Private Function fnston(ByVal X As Double, ByVal ayan As Double) As Double
        fnston = moddeg(X - ayan)
    End Function
    ''' <summary>
    ''' VB Mod keeps the sign of X, so negative inputs give results in −29 to 0.
    ''' </summary>
    Private Function Mod30(ByVal X As Integer) As Integer
        Mod30 = X Mod 30
    End Function

    ''' <summary>
    ''' Example: −1 gives −1 Mod 9 = −1, then +9 gives 8.
    ''' </summary>
    Private Function mod9(ByVal X As Integer) As Integer
        'post-condition: return X mod 9 in the interval [0, 8]
        mod9 = X Mod 9
        If mod9 < 0 Then mod9 = mod9 + 9
    End Function
    ''' <summary>
    ''' Example: 13 gives 1, 0 gives 12 and −1 gives 11, so house numbers never become 0.
    ''' </summary>
    Private Function mod12(ByVal X As Integer) As Integer

        'postcondition: return X adjusted by multiples of 12
        'to fall in the interval [1, 12].

        mod12 = X Mod 12
        If mod12 < 0 Then mod12 = mod12 + 12
        If mod12 = 0 Then mod12 = 12
    End Function

    '''''''''''''''''''''''''''''''
    Public Function degOfLong(ByVal fullLongitude As Double) As Integer
        '25.5--> 25
        degOfLong = CInt(Math.Truncate(fullLongitude))
    End Function
    ''' <summary>
    ''' fnfrac gives the part above the floor. Example: 25.5 gives 30 minutes, and −25.5 also gives
    ''' 30, because its floor is −26.
    ''' </summary>
    Public Function minOfLong(ByVal fullLongitude As Double) As Integer
        'Take the fractional part of the degrees, extract whole minutes from it
        minOfLong = CInt(Math.Truncate(fnfrac(fullLongitude) * 60))
    End Function
    ''' <summary>
    ''' Takes the fraction left after whole minutes and turns it into seconds. Example: 25.5083
    ''' gives 30.498 minutes, and 0.498 × 60 rounds to 30.
    ''' </summary>
    Public Function secOfLong(ByVal fullLongitude As Double) As Integer
        'To avoid edge cases like 59.999997 which should round to 60 -> clamp to 59.
        Dim t As Double = fnfrac(fullLongitude) * 60
        ' Math.Round with 0 digits rounds halves to the even neighbour, so 30.5 gives 30.
        Dim sec As Integer = Math.Round(fnfrac(t) * 60, 0)
        If sec >= 60 Then sec = 59
        secOfLong = sec
    End Function
    ''' <summary>
    ''' Builds the table of KP-number starting longitudes for one 120° block. Each 13°20' star is
    ''' divided in proportion to the nine bal values. Boundary entries at 30°, 60° and 90° are
    ''' added, and the table is copied to the other two blocks. It returns the chosen entry plus the
    ''' ayanamsa, wrapped. Numbers outside 1–249 throw.
    ''' </summary>
    Private Function sayanlagna249(ByVal inputkpnumber As Integer, ByVal ayanval As Double) As Double

        ' Validate KP number
        If inputkpnumber < 1 Or inputkpnumber > 249 Then
            Throw New ArgumentOutOfRangeException(NameOf(inputkpnumber), inputkpnumber, "KP number must be between 1 and 249")
        End If
        ' Arrays are rebuilt on every call. Index 0 is never used, so KP number k reads entry k.
        Dim starcnt(250), bal(10), sayanlagna(250) As Double
        Dim i, j, k As Integer
        Dim result As Double

        ' Each value is a share of 120 divided by 9, so the nine sum to 120/9 = 13.333°, one
        ' star's span.
        bal(1) = 7 / 9
        bal(2) = 20 / 9
        bal(3) = 2 / 3
        bal(4) = 10 / 9
        bal(5) = 7 / 9
        bal(6) = 2
        bal(7) = 16 / 9
        bal(8) = 19 / 9
        bal(9) = 17 / 9
        starcnt(1) = 0
        i = 1
        j = 1
        sayanlagna(1) = 0

        ' Running sum of divisions. Example: entry 2 is 0.7778 and entry 3 is 0.7778 + 2.2222 =
        ' 3.0. After nine steps the sum reaches 13.333 and passes the first threshold.
        For k = 2 To 83
            Do While i > 9
                i = i - 9
            Loop
            starcnt(k) = starcnt(k - 1) + bal(i)

            i += 1

            ' When the sum passes the next multiple of 13.333, the next star starts its sequence
            ' at the j-th value, so each star begins one value later than the one before.
            If starcnt(k) > 13.3333333333 * j Then j += 1 : i = j

            sayanlagna(k) = starcnt(k)
        Next k

        ' Entries after each inserted sign boundary take the value one slot earlier, or two slots
        ' earlier after the second and third, to make room for the boundaries set below.
        For k = 1 To 83
            If k > 23 And k <= 41 Then sayanlagna(k) = starcnt(k - 1)

            If k > 42 And k <= 62 Then sayanlagna(k) = starcnt(k - 1)
            If k > 63 Then sayanlagna(k) = starcnt(k - 2)
        Next k

        ' Exact sign and boundary values overwrite the slots freed above.
        sayanlagna(23) = 30
        sayanlagna(42) = 60
        sayanlagna(63) = 90
        sayanlagna(64) = 90.555555555

        ' Blocks 84–166 and 167–249 repeat entries 1–83 shifted by 120° and 240°.
        For k = 84 To 249
            If k >= 84 And k <= 166 Then sayanlagna(k) = sayanlagna(k - 83) + 120
            If k >= 167 And k <= 249 Then sayanlagna(k) = sayanlagna(k - 166) + 240
        Next k
        ' Move values off sign boundaries.
        For k = 1 To 249
            ' Any value within 0.01° of a multiple of 30° is moved forward by 0.001°, so it falls
            ' inside a sign. Example: 30 becomes 30.001.
            Dim modlong As Double = (sayanlagna(k) Mod 30)
            If modlong < 0.01 Or modlong > 29.99 Then
                sayanlagna(k) = sayanlagna(k) + 0.001
            End If
        Next
        ' The value is sidereal. Adding the ayanamsa and wrapping gives the tropical longitude
        ' that SAYATOST expects.
        result = sayanlagna(inputkpnumber)
        ' Return the longitude coerced to [0, 360)
        Return moddeg(result + ayanval)
    End Function

    ''' <summary>
    ''' Builds 2193 starting longitudes at a finer division than sayanlagna249. Each star is split
    ''' by pairs of lords, adding st(jz)·st(jy)/1080 degrees per entry. Sign boundaries are
    ''' inserted, the 120° block is repeated twice, and entry number − 1 plus the ayanamsa is
    ''' returned. Numbers outside 1–2193 throw.
    ''' </summary>
    Private Function sayanlagna2193(ByVal inputkpnumber As Integer, ByVal ayanval As Double) As Double
        ' Validate KP number
        If inputkpnumber < 1 Or inputkpnumber > 2193 Then
            Throw New ArgumentOutOfRangeException(NameOf(inputkpnumber), inputkpnumber, "KP number must be between 1 and 2193")
        End If

        Dim jy, jz, jx, js, jn, jn2, jn1 As Integer
        Dim recdiff As Double
        Dim st(9) As Double
        Dim result As Double
        ' Dasa years of the nine lords
        st(0) = 7
        st(1) = 20
        st(2) = 6
        st(3) = 10
        st(4) = 7
        st(5) = 18
        st(6) = 16
        st(7) = 19
        st(8) = 17

        ' 1/1080. Over one jz group the st(jy) values sum to 120, so the group spans st(jz)/9
        ' degrees, the same division as bal in sayanlagna249.
        recdiff = 1 / 9 / 120
        Dim sayan(2193) As Double
        sayan(0) = 0
        jn = 1
        js = 8
        ' Nine passes of 81 entries each, 729 in all. Each pass covers 13.333°, and the starting
        ' lord rotates by jn2.
        For jn2 = 0 To js
            For jx = 0 To js
                jz = jx + jn2
                If jz > js Then
                    jz = jz - (js + 1)
                End If

                For jn1 = 0 To js
                    jy = jz + jn1
                    If jy > js Then
                        jy = jy - (js + 1)
                    End If
                    ' Example: the first entry adds 7 × 7/1080 = 0.04537°.
                    Dim tem As Double = st(jz) * st(jy)
                    sayan(jn) = sayan(jn - 1) + tem * recdiff
                    jn = jn + 1
                    ' Insert the sign boundaries at 30 and 60 degrees
                    If (jn = 193 Or jn = 194 Or jn = 547 Or jn = 548) Then
                        Dim signBoundary As Double
                        If (jn = 193 Or jn = 194) Then
                            signBoundary = 30
                        Else
                            signBoundary = 60
                        End If
                        sayan(jn) = sayan(jn - 1)
                        sayan(jn - 1) = signBoundary
                        jn += 1
                    End If

                Next
            Next
        Next
        ' Generate the other two 120 degree segments
        For jz = 0 To 730
            ' The 729 entries plus 2 boundaries make 731 per 120° block, so the copies start at
            ' 731 and 1462.
            sayan(jz + 731) = sayan(jz) + 120
            sayan(jz + 1462) = sayan(jz) + 240
        Next

        ' Move values off sign boundaries.
        For jz = 0 To 2192
            ' Same nudge as in sayanlagna249: values within 0.01° of a sign boundary move forward
            ' by 0.001°.
            Dim modlong As Double = (sayan(jz) Mod 30)
            If modlong < 0.01 OrElse modlong > 29.99 Then
                sayan(jz) = sayan(jz) + 0.001
            End If
        Next
        'Return the cusp longitude.
        result = sayan(inputkpnumber - 1)
        ' The table is zero-based, so KP number 1 reads entry 0. After the nudge that is 0.001°,
        ' returned as 0.001 plus the ayanamsa.
        Return moddeg(result + ayanval)
    End Function

    ''' <summary>
    ''' Solves one Placidus cusp by fixed-point iteration on right ascension. It then converts the
    ''' result to ecliptic longitude in degrees, which it leaves in HouseCusp instead of returning
    ''' it. The m_ST and m_obliq parameters hide the fields, so kphousecal can pass TASC.
    ''' </summary>
    Private Sub placidus(ByVal m_ST As Double, ByVal m_obliq As Double, ByVal m_lat As Double, ByVal dist As Single, ByVal ff As Single, ByVal Sign As Integer)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Avoid a latitude of exactly zero
        Dim m_latused As Double = m_lat
        ' Any latitude within 0.01° of the equator is replaced by ±0.01, keeping the sign, with 0
        ' going to +0.01.
        If Math.Abs(m_lat) < 0.01 Then
            ' Nudge latitude by epsilon 
            m_latused = (If(m_lat >= 0.0, 0.01, -0.01))
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim m_epsilon As Double = 0.0000001
        ' At most 50 passes. If the change never drops below m_epsilon, the last estimate is used.
        Dim max As Integer = 50
        Dim i As Integer
        Dim m_semiarc As Double 'Semi-arc angle in radians
        ' Initial guess for the right ascension of the cusp, offset from the sidereal time by dist hours
        Dim raCusp As Double = fnrad(fnhtod(m_ST + dist))
        ' Iterate until the right ascension converges
        For i = 1 To max

            ' Kept so the change between passes can be measured.
            Dim raLast As Double = raCusp
            ' sin(ra)·tan(ε) is the tangent of the declination of the ecliptic point at that right
            ' ascension. Multiplied by tan(lat), it is the cosine of the nocturnal semi-arc when
            ' Sign is 1 and of the diurnal semi-arc when Sign is −1.
            m_semiarc = Sign * Math.Sin(raCusp) * Math.Tan(fnrad(m_obliq)) * Math.Tan(fnrad(m_latused))

            ' Clamping keeps fncsi from throwing at high latitudes, where the product can exceed
            ' 1.
            If (m_semiarc > 1) Then m_semiarc = 1
            If (m_semiarc < -1) Then m_semiarc = -1
            m_semiarc = fncsi(m_semiarc)
            If (m_semiarc < 0) Then m_semiarc = m_semiarc + pi
            Dim m_ramc As Double = fnrad(fnhtod(m_ST))
            ' Sign 1 places the cusp a fraction 1/ff of the semi-arc before RAMC + π. Sign −1
            ' places it a fraction 1/ff of the semi-arc after RAMC.
            If Sign = 1 Then
                raCusp = m_ramc + pi - m_semiarc / ff
            Else
                raCusp = m_ramc + m_semiarc / ff
            End If
            ''''''''''''''''''''''''''
            If (Math.Abs(raCusp - raLast) < m_epsilon) Then
                Exit For ' The change was less than epsilon, so leave.
            End If
        Next
        ' Convert the right ascension to ecliptic longitude
        Dim cosObliq As Double = Math.Cos(fnrad(m_obliq))

        ' Same right-ascension-to-longitude step as for MC. Atan's half-turn result is corrected
        ' to the full circle by the sign of sin(ra).
        HouseCusp = Math.Atan(Math.Tan(raCusp) / cosObliq)
        If (HouseCusp < 0) Then HouseCusp = HouseCusp + pi
        If (Math.Sin(raCusp) < 0) Then HouseCusp = HouseCusp + pi
        HouseCusp = moddeg(fndeg((HouseCusp)))
    End Sub

    ''' <summary>
    ''' Returns the year plus the day count (1 on 1 January) divided by 365.25. Example: 1 January
    ''' 2000 gives 2000.00274, and 2 July 2001 (day 183) gives 2001.501. A day outside the month is
    ''' clamped to its first or last day.
    ''' </summary>
    Public Function DecimalYear(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer) As Double
        ' Ensure valid inputs
        If day < 1 Then day = 1
        If day > DateTime.DaysInMonth(year, month) Then day = DateTime.DaysInMonth(year, month)
        If month < 1 Then month = 1
        If month > 12 Then month = 12
        ' Create date for first day of year
        Dim currentDate As New DateTime(year, month, day)
        ' DateTime subtraction counts the days between the two dates, so leap days are included.
        Dim firstDay As New DateTime(year, 1, 1)

        ' Calculate days since start of year, counting the first day as 1
        Dim daysSinceStartOfYear As Double = (currentDate - firstDay).TotalDays + 1

        ' Calculate decimal year
        Return year + (daysSinceStartOfYear / 365.25)
    End Function

End Class
