' Computes the Moon's ecliptic longitude, latitude and distance from tables of periodic terms, and
' from them its topocentric altitude. It finds the molad by iterating toward conjunction, judges
' whether the new crescent can be seen, and turns the results into DataTables and Kiddush Levana
' messages. MoonLongitude, MoonLatitude and MoonDistance share the mean arguments from
' Moon_Lp_M_Mp_D_f_E, and each keeps a Static one-entry cache keyed on its ET. MoonData,
' MoonAndSunData and DataOneNewMoonData build on them and on sunrise and sunset from
' RisingTransitSetting. Event times are UT Julian days, and ET is UT plus DeltaT seconds divided
' by 86400; the code converts between the two scales before each call that needs the other one.
Imports CSS

Module modKiddush
#Region "definitions"

    ''' <summary>
    ''' P holds the ten Arabic-Indic digit characters in order from zero to nine, so each
    ''' character's index equals its digit value.
    ''' </summary>
    Private P As String = "٠١٢٣٤٥٦٧٨٩"
#End Region

#Region "New Moon Times"

#Region "MoonLongitude"

    'T = Julian centuries from 12PM Jan. 1, 2000.
    'Lp = Mean longitude of moon.
    'M = Mean anomaly of sun.
    'Mp = Mean anomaly of moon.
    'd = Moon's mean elongation.
    'f = Moon's argument of latitude (mean distance from ascending node).
    'E = Multiplication factor for terms in M.
    Public Sub Moon_Lp_M_Mp_D_f_E(ByVal ET As Double, ByRef T As Double, ByRef Lp As Double, ByRef M As Double, ByRef Mp As Double, ByRef d As Double, ByRef f As Double, ByRef E As Double)
        ' T counts Julian centuries of 36525 days from JDE 2451545.0; for example ET = 2469807.5
        ' gives T = 0.5. The angles below grow by up to hundreds of thousands of degrees per
        ' century, which is why they are passed through Fnw360 at the end.
        T = (ET - 2451545.0#) / 36525.0#
        ' At T = 1, E = 1 - 0.002516 - 0.0000074 = 0.9974766. The series loops multiply terms
        ' whose M multiplier is ±1 by E and terms whose multiplier is ±2 by E squared.
        E = 1.0# - 0.002516 * T - 0.0000074 * Math.Pow(T, 2)
        Lp = 218.3164591 + 481267.88134236 * T - 0.0013268 * Math.Pow(T, 2) + Math.Pow(T, 3) / 538841.0# - Math.Pow(T, 4) / 65194000.0#
        d = 297.8502042 + 445267.1115168 * T - 0.00163 * Math.Pow(T, 2) + Math.Pow(T, 3) / 545868.0# - Math.Pow(T, 4) / 113065000.0#
        M = 357.5291092 + 35999.05029 * T - 0.0001536 * Math.Pow(T, 2) + Math.Pow(T, 3) / 24490000.0#
        Mp = 134.9634114 + 477198.8676313 * T + 0.008997 * Math.Pow(T, 2) + Math.Pow(T, 3) / 69699.0# - Math.Pow(T, 4) / 14712000.0#
        f = 93.2720993 + 483202.0175273 * T - 0.0034029 * Math.Pow(T, 2) - Math.Pow(T, 3) / 3526000.0# + Math.Pow(T, 4) / 863310000.0#
        ' The reduction happens while the values are still in degrees; T and E are returned
        ' unreduced, and every caller converts the five angles to radians itself.
        Lp = Fnw360(Lp)
        M = Fnw360(M)
        Mp = Fnw360(Mp)
        d = Fnw360(d)
        f = Fnw360(f)
    End Sub

    'Longitude of moon.
    Public Function MoonLongitude(ByVal ET As Double) As Double
        ' SD keeps its rows between calls. Index 0 is never read, and the rows are assigned only
        ' on the first call.
        Static SD(60) As String '=> moon longitude s*sin+c*cos formula
        ' LastET and LastRes memoize one call: a repeated ET returns the stored longitude without
        ' evaluating the series. MoonData asks for the longitude at one ET several times, directly
        ' and through MoonRightAscension and MoonDeclination, so this cache saves repeated work.
        Static LastET As Double
        Static LastRes As Double
        Static Sum As Double
        Static T As Double
        Static Lp As Double
        Static M As Double
        Static Mp As Double
        Static d As Double
        Static f As Double
        Static E As Double
        Static I1 As Integer, I2 As Integer, I3 As Integer, I4 As Integer
        Static Ls As Long
        Dim Ek As Double
        Dim Argument As Double
        Dim L1 As Double, B1 As Double, B2 As Double
        Dim ii As Short
        Dim LL1 As Double
        Dim l2 As Double
        Dim Lc As Object

        If ET = LastET Then
            MoonLongitude = LastRes
            Exit Function
        End If

        ' The mean arguments come back in degrees and are converted to radians in place, so
        ' Math.Sin can take their integer combinations directly.
        Moon_Lp_M_Mp_D_f_E(ET, T, Lp, M, Mp, d, f, E)

        Lp = DegToRad(Lp)
        M = DegToRad(M)
        Mp = DegToRad(Mp)
        d = DegToRad(d)
        f = DegToRad(f)

        'Formula and data from Meuyanimathbet. Ch.47.p.337 and Appendix II.p.447
        If Left(SD(1), 1) = "1" Then GoTo 1
        ' Each row holds, in fixed columns, a row number, the integer multipliers of d, M, Mp and
        ' f, a sine coefficient in millionths of a degree, and a cosine coefficient. The Mid
        ' offsets in the loop must match this spacing exactly.
        SD(1) = "1   0    0    1     0    6288774       -20905355"
        SD(2) = "2   2    0   -1     0    1274027        -3699111"
        SD(3) = "3   2    0    0     0     658314        -2955968"
        SD(4) = "4   0    0    2     0     213618         -569925"
        SD(5) = "5   0    1    0     0    -185116           48888"
        SD(6) = "6   0    0    0     2    -114332           -3149"
        SD(7) = "7   2    0   -2     0      58793          246158"
        SD(8) = "8   2   -1   -1     0      57066         -152138"
        SD(9) = "9   2    0    1     0      53322         -170733"
        SD(10) = "10  2   -1    0     0      45758         -204586"

        SD(11) = "11  0    1   -1     0     -40923         -129620"
        SD(12) = "12  1    0    0     0     -34720          108743"
        SD(13) = "13  0    1    1     0     -30383          104755"
        SD(14) = "14  2    0    0    -2      15327           10321"
        SD(15) = "15  0    0    1     2     -12528               0"
        SD(16) = "16  0    0    1    -2      10980           79661"
        SD(17) = "17  4    0   -1     0      10675          -34782"
        SD(18) = "18  0    0    3     0      10034          -23210"
        SD(19) = "19  4    0   -2     0       8548          -21636"
        SD(20) = "20  2    1   -1     0      -7888           24208"

        SD(21) = "21  2    1    0     0      -6766           30824"
        SD(22) = "22  1    0   -1     0      -5163           -8379"
        SD(23) = "23  1    1    0     0       4987          -16675"
        SD(24) = "24  2   -1    1     0       4036          -12831"
        SD(25) = "25  2    0    2     0       3994          -10445"
        SD(26) = "26  4    0    0     0       3861          -11650"
        SD(27) = "27  2    0   -3     0       3665           14403"
        SD(28) = "28  0    1   -2     0      -2689           -7003"
        SD(29) = "29  2    0   -1     2      -2602               0"
        SD(30) = "30  2   -1   -2     0       2390           10056"

        SD(31) = "31  1    0    1     0      -2348            6322"
        SD(32) = "32  2   -2    0     0       2236           -9884"
        SD(33) = "33  0    1    2     0      -2120            5751"
        SD(34) = "34  0    2    0     0      -2069               0"
        SD(35) = "35  2   -2   -1     0       2048           -4950"
        SD(36) = "36  2    0    1    -2      -1773            4130"
        SD(37) = "37  2    0    0     2      -1595               0"
        SD(38) = "38  4   -1   -1     0       1215           -3958"
        SD(39) = "39  0    0    2     2      -1110               0"
        SD(40) = "40  3    0   -1     0       -892            3258"

        SD(41) = "41  2    1    1     0       -810            2616"
        SD(42) = "42  4   -1   -2     0        759           -1897"
        SD(43) = "43  0    2   -1     0       -713           -2117"
        SD(44) = "44  2    2   -1     0       -700            2354"
        SD(45) = "45  2    1   -2     0        691               0"
        SD(46) = "46  2   -1    0    -2        596               0"
        SD(47) = "47  4    0    1     0        549           -1423"
        SD(48) = "48  0    0    4     0        537           -1117"
        SD(49) = "49  4   -1    0     0        520           -1571"
        SD(50) = "50  1    0   -2     0       -487           -1739"

        SD(51) = "51  2    1    0    -2       -399               0"
        SD(52) = "52  0    0    2    -2       -381           -4421"
        SD(53) = "53  1    1    1     0        351               0"
        SD(54) = "54  3    0   -2     0       -340               0"
        SD(55) = "55  4    0   -3     0        330               0"
        SD(56) = "56  2   -1    2     0        327               0"
        SD(57) = "57  0    2    1     0       -323            1165"
        SD(58) = "58  1    1   -1     0        299               0"
        SD(59) = "59  2    0    3     0        294               0"
        SD(60) = "60  2    0   -1    -2          0            8752"
1:
        Ek = Math.Pow(E, 2)

        ' These extra arguments are in radians and feed only the additive term l2 after the loop.
        ' This L1 is unrelated to the Sun–Moon elongation L1 used elsewhere in the module.
        L1 = DegToRad(Fnw360(119.75 + 131.849 * T))
        B1 = DegToRad(Fnw360(53.09 + 479264.29 * T))
        B2 = DegToRad(Fnw360(313.45 + 481266.484 * T))

        Sum = 0
        For ii = 1 To 60
            ' Mid returns two-character fields such as " 2" or "-1", which are converted
            ' implicitly to Integer. A row whose columns are shifted would read the wrong digits
            ' or fail to convert.
            I1 = Mid(SD(ii), 4, 2)  'd
            I2 = Mid(SD(ii), 9, 2)  'm
            I3 = Mid(SD(ii), 14, 2) 'mp
            I4 = Mid(SD(ii), 20, 2) 'f
            ' The sine coefficient sits in columns 26 to 32; for example row 1 yields 6288774.
            Ls = Mid(SD(ii), 26, 7) 's
            Lc = Mid(SD(ii), 40, 9) 'c
            ' The factor depends on the M multiplier: 0 gives 1, ±1 gives E and ±2 gives E
            ' squared. The table contains no other M values, so LL1 is set on every pass.
            Select Case I2
                Case 0
                    LL1 = 1.0#
                Case -1, 1
                    LL1 = E
                Case -2, 2
                    LL1 = Math.Pow(E, 2)
            End Select
            ' The argument is an integer combination of the radian mean arguments; for example row
            ' 2, with multipliers (2, 0, -1, 0), gives 2d - Mp.
            Argument = I1 * d + I2 * M + I3 * Mp + I4 * f
            ' Sum is in millionths of a degree. Row 1 alone contributes up to ±6.288774° when
            ' sin(Mp) is ±1.
            Sum = Sum + Ls * Math.Sin(Argument) * LL1
        Next ii

        ' These are additive corrections in the same units, with amplitudes 3958, 1962 and 318.
        ' Together they reach at most 6238 millionths, about 0.0062°.
        l2 = 3958.0# * Math.Sin(L1) + 1962.0# * Math.Sin(Lp - f) + 318.0# * Math.Sin(B1)
        Sum = Sum + l2
        ' Lp goes back to degrees and the correction is scaled from millionths of a degree. For
        ' example Lp = 100° with Sum = 2,500,000 gives 102.5°, which is passed through Fnw360
        ' before it is cached.
        LastRes = Fnw360(RadToDeg(Lp) + Sum / 1000000.0#)
        MoonLongitude = LastRes
        LastET = ET
    End Function

    'Latitude of moon.
    Public Function MoonLatitude(ByVal ET As Double) As Double
        ' In these latitude rows the sine coefficient comes first (columns 1 to 9, in millionths
        ' of a degree), followed by the multipliers of d, M, Mp and f. The layout differs from the
        ' longitude table, so the loop uses its own offsets.
        Static SD(60) As String 'moon's latitude into a formula 
        Static LastET As Double
        Static LastRes As Double
        Static Sum As Double
        Static T As Double
        Static Lp As Double
        Static M As Double
        Static Mp As Double
        Static d As Double
        Static f As Double
        Static E As Double
        Static Ls As Long
        Static I1 As Integer, I2 As Integer, I3 As Integer, I4 As Integer
        Dim Ek As Double
        Dim LL1 As Double
        Dim Argument As Double
        Dim L1 As Double, B1 As Double, B2 As Double
        Dim ii As Short
        Dim La As Double, La2 As Double

        ' This one-entry memo works like MoonLongitude's but has its own Static state, so a
        ' longitude call at a different ET does not disturb it.
        If ET = LastET Then
            MoonLatitude = LastRes
            Exit Function
        End If

        Moon_Lp_M_Mp_D_f_E(ET, T, Lp, M, Mp, d, f, E)

        Lp = DegToRad(Lp)
        M = DegToRad(M)
        Mp = DegToRad(Mp)
        d = DegToRad(d)
        f = DegToRad(f)
        'Formula and data from Meuyanimathbet. Ch.47.p.337 and Appendix II.p.447
        If Trim(Left(SD(1), 10)) = "5128122" Then GoTo 1

        SD(1) = "  5128122   0   0   0   1"
        SD(2) = "   280602   0   0   1   1"
        SD(3) = "   277693   0   0   1  -1"
        SD(4) = "   173237   2   0   0  -1"
        SD(5) = "    55413   2   0  -1   1"
        SD(6) = "    46271   2   0  -1  -1"
        SD(7) = "    32573   2   0   0   1"
        SD(8) = "    17198   0   0   2   1"
        SD(9) = "     9266   2   0   1  -1"
        SD(10) = "     8822   0   0   2  -1"

        SD(11) = "     8216   2  -1   0  -1"
        SD(12) = "     4324   2   0  -2  -1"
        SD(13) = "     4200   2   0   1   1"
        SD(14) = "    -3359   2   1   0  -1"
        SD(15) = "     2463   2  -1  -1   1"
        SD(16) = "     2211   2  -1   0   1"
        SD(17) = "     2065   2  -1  -1  -1"
        SD(18) = "    -1870   0   1  -1  -1"
        SD(19) = "     1828   4   0  -1  -1"
        SD(20) = "    -1794   0   1   0   1"

        SD(21) = "    -1749   0   0   0   3"
        SD(22) = "    -1565   0   1  -1   1"
        SD(23) = "    -1491   1   0   0   1"
        SD(24) = "    -1475   0   1   1   1"
        SD(25) = "    -1410   0   1   1  -1"
        SD(26) = "    -1344   0   1   0  -1"
        SD(27) = "    -1335   1   0   0  -1"
        SD(28) = "     1107   0   0   3   1"
        SD(29) = "     1021   4   0   0  -1"
        SD(30) = "      833   4   0  -1   1"

        SD(31) = "      777   0   0   1  -3"
        SD(32) = "      671   4   0  -2   1"
        SD(33) = "      607   2   0   0  -3"
        SD(34) = "      596   2   0   2  -1"
        SD(35) = "      491   2  -1   1  -1"
        SD(36) = "     -451   2   0  -2   1"
        SD(37) = "      439   0   0   3  -1"
        SD(38) = "      422   2   0   2   1"
        SD(39) = "      421   2   0  -3  -1"
        SD(40) = "     -366   2   1  -1   1"

        SD(41) = "     -351   2   1   0   1"
        SD(42) = "      331   4   0   0   1"
        SD(43) = "      315   2  -1   1   1"
        SD(44) = "      302   2  -2   0  -1"
        SD(45) = "     -283   0   0   1   3"
        SD(46) = "     -229   2   1   1  -1"
        SD(47) = "      223   1   1   0  -1"
        SD(48) = "      223   1   1   0   1"
        SD(49) = "     -220   0   1  -2  -1"
        SD(50) = "     -220   2   1  -1  -1"

        SD(51) = "     -185   1   0   1   1"
        SD(52) = "      181   2  -1  -2  -1"
        SD(53) = "     -177   0   1   2   1"
        SD(54) = "      176   4   0  -2  -1"
        SD(55) = "      166   4  -1  -1  -1"
        SD(56) = "     -164   1   0   1  -1"
        SD(57) = "      132   4   0   1  -1"
        SD(58) = "     -119   1   0  -1  -1"
        SD(59) = "      115   4  -1   0  -1"
        SD(60) = "      107   2  -2   0   1"
1:
        Ek = Math.Pow(E, 2)
        L1 = DegToRad(Fnw360(119.75 + 131.849 * T))
        B1 = DegToRad(Fnw360(53.09 + 479264.29 * T))
        B2 = DegToRad(Fnw360(313.45 + 481266.484 * T))

        Sum = 0

        For ii = 1 To 60
            ' The columns are 1 to 9 for the coefficient, then 12–13 for d, 16–17 for M, 20–21 for
            ' Mp and 24–25 for f. For example row 4 reads 173237 with multipliers 2, 0, 0 and -1.
            Ls = Mid(SD(ii), 1, 9)  'La
            I1 = Mid(SD(ii), 12, 2) 'D
            I2 = Mid(SD(ii), 16, 2) 'M
            I3 = Mid(SD(ii), 20, 2) 'Mp
            I4 = Mid(SD(ii), 24, 2) 'F
            Select Case I2
                Case 0
                    LL1 = 1.0#
                Case -1, 1
                    LL1 = E
                Case -2, 2
                    LL1 = Math.Pow(E, 2)
            End Select
            Argument = I1 * d + I2 * M + I3 * Mp + I4 * f
            Sum = Sum + Ls * Math.Sin(Argument) * LL1
        Next ii

        ' These additive latitude terms, in millionths of a degree, combine Lp, Mp and f with the
        ' extra arguments L1 and B2. Their amplitudes add up to 3209, about 0.0032°.
        La2 = -2235.0# * Math.Sin(Lp) + 382.0# * Math.Sin(B2) + 175.0# * Math.Sin(L1 - f) + 175.0# * Math.Sin(L1 + f) + 127.0# * Math.Sin(Lp - Mp) - 115.0# * Math.Sin(Lp + Mp)

        Sum = Sum + La2
        ' Unlike the longitude, the latitude is not passed through Fnw360, so it stays a small
        ' signed angle in degrees; the largest term alone gives ±5.128122°.
        La = Sum / 1000000.0#
        MoonLatitude = La
        LastET = ET
        LastRes = La
    End Function
#End Region

#Region "Data of Moon"

    'Right ascension of moon.
    Public Function MoonRightAscension(ByVal ET As Double) As Double
        Dim Lm As Double
        Dim Bm As Double
        Dim ea As Double
        ' The geocentric ecliptic position is converted to equatorial coordinates using the
        ' obliquity of the same instant. All three inputs are in degrees.
        ea = Obliquity(ET)
        Lm = MoonLongitude(ET)
        Bm = MoonLatitude(ET)
        Return RightAscension(Lm, Bm, ea)
    End Function

    ''' <summary>
    ''' This is the same conversion as MoonRightAscension, on identical inputs, returning the
    ''' declination instead.
    ''' </summary>
    Public Function MoonDeclination(ByVal ET As Double) As Double
        Dim Lm As Double
        Dim Bm As Double
        Dim ea As Double
        ea = Obliquity(ET)
        Lm = MoonLongitude(ET)
        Bm = MoonLatitude(ET)
        Return Declination(Lm, Bm, ea)
    End Function

    'Distance of moon from earth.
    'Param: et = Terrestrial Time (in dynamical time).
    'Return: Distance, in units of kilometers.
    Public Function MoonDistance(ByVal ET As Double) As Double
        ' The table repeats the longitude rows, but this function reads only the four multipliers
        ' and the cosine column.
        Static SD(60) As String
        Static LastET As Double
        Static LastRes As Double
        Static Sum As Double
        Static T As Double
        Static Lp As Double
        Static M As Double
        Static Mp As Double
        Static d As Double
        Static f As Double
        Static E As Double
        Static I1 As Integer, I2 As Integer, I3 As Integer, I4 As Integer
        Static Ld As Long
        Dim Ek As Double
        Dim LL1 As Double
        Dim Argument As Double
        Dim ii As Short

        If ET = LastET Then
            MoonDistance = LastRes
            Exit Function
        End If

        Moon_Lp_M_Mp_D_f_E(ET, T, Lp, M, Mp, d, f, E)

        Lp = DegToRad(Lp)
        M = DegToRad(M)
        Mp = DegToRad(Mp)
        d = DegToRad(d)
        f = DegToRad(f)

        'Formula and data from Meuyanimathbet. Ch.47.p.337 and Appendix II.p.447
        If Left(SD(1), 1) = "1" Then GoTo 1

        SD(1) = "1   0    0    1     0    6288774       -20905355"
        SD(2) = "2   2    0   -1     0    1274027        -3699111"
        SD(3) = "3   2    0    0     0     658314        -2955968"
        SD(4) = "4   0    0    2     0     213618         -569925"
        SD(5) = "5   0    1    0     0    -185116           48888"
        SD(6) = "6   0    0    0     2    -114332           -3149"
        SD(7) = "7   2    0   -2     0      58793          246158"
        SD(8) = "8   2   -1   -1     0      57066         -152138"
        SD(9) = "9   2    0    1     0      53322         -170733"
        SD(10) = "10  2   -1    0     0      45758         -204586"

        SD(11) = "11  0    1   -1     0     -40923         -129620"
        SD(12) = "12  1    0    0     0     -34720          108743"
        SD(13) = "13  0    1    1     0     -30383          104755"
        SD(14) = "14  2    0    0    -2      15327           10321"
        SD(15) = "15  0    0    1     2     -12528               0"
        SD(16) = "16  0    0    1    -2      10980           79661"
        SD(17) = "17  4    0   -1     0      10675          -34782"
        SD(18) = "18  0    0    3     0      10034          -23210"
        SD(19) = "19  4    0   -2     0       8548          -21636"
        SD(20) = "20  2    1   -1     0      -7888           24208"

        SD(21) = "21  2    1    0     0      -6766           30824"
        SD(22) = "22  1    0   -1     0      -5163           -8379"
        SD(23) = "23  1    1    0     0       4987          -16675"
        SD(24) = "24  2   -1    1     0       4036          -12831"
        SD(25) = "25  2    0    2     0       3994          -10445"
        SD(26) = "26  4    0    0     0       3861          -11650"
        SD(27) = "27  2    0   -3     0       3665           14403"
        SD(28) = "28  0    1   -2     0      -2689           -7003"
        SD(29) = "29  2    0   -1     2      -2602               0"
        SD(30) = "30  2   -1   -2     0       2390           10056"

        SD(31) = "31  1    0    1     0      -2348            6322"
        SD(32) = "32  2   -2    0     0       2236           -9884"
        SD(33) = "33  0    1    2     0      -2120            5751"
        SD(34) = "34  0    2    0     0      -2069               0"
        SD(35) = "35  2   -2   -1     0       2048           -4950"
        SD(36) = "36  2    0    1    -2      -1773            4130"
        SD(37) = "37  2    0    0     2      -1595               0"
        SD(38) = "38  4   -1   -1     0       1215           -3958"
        SD(39) = "39  0    0    2     2      -1110               0"
        SD(40) = "40  3    0   -1     0       -892            3258"

        SD(41) = "41  2    1    1     0       -810            2616"
        SD(42) = "42  4   -1   -2     0        759           -1897"
        SD(43) = "43  0    2   -1     0       -713           -2117"
        SD(44) = "44  2    2   -1     0       -700            2354"
        SD(45) = "45  2    1   -2     0        691               0"
        SD(46) = "46  2   -1    0    -2        596               0"
        SD(47) = "47  4    0    1     0        549           -1423"
        SD(48) = "48  0    0    4     0        537           -1117"
        SD(49) = "49  4   -1    0     0        520           -1571"
        SD(50) = "50  1    0   -2     0       -487           -1739"

        SD(51) = "51  2    1    0    -2       -399               0"
        SD(52) = "52  0    0    2    -2       -381           -4421"
        SD(53) = "53  1    1    1     0        351               0"
        SD(54) = "54  3    0   -2     0       -340               0"
        SD(55) = "55  4    0   -3     0        330               0"
        SD(56) = "56  2   -1    2     0        327               0"
        SD(57) = "57  0    2    1     0       -323            1165"
        SD(58) = "58  1    1   -1     0        299               0"
        SD(59) = "59  2    0    3     0        294               0"
        SD(60) = "60  2    0   -1    -2          0            8752"
1:
        Ek = Math.Pow(E, 2)
        Sum = 0
        For ii = 1 To 60
            I1 = Mid(SD(ii), 4, 2)  'd
            I2 = Mid(SD(ii), 9, 2)  'm
            I3 = Mid(SD(ii), 14, 2) 'mp
            I4 = Mid(SD(ii), 20, 2) 'f
            ' Ld reads the cosine coefficient from columns 40 to 48; row 1 gives -20905355. It is
            ' in metres, as the division by 1000 before adding kilometres shows.
            Ld = Mid(SD(ii), 40, 9)
            Select Case I2
                Case 0
                    LL1 = 1.0#
                Case -1, 1
                    LL1 = E
                Case -2, 2
                    LL1 = Math.Pow(E, 2)
            End Select
            Argument = I1 * d + I2 * M + I3 * Mp + I4 * f
            ' Distance terms use the cosine of the same argument, weighted by the same
            ' eccentricity factor as the longitude terms.
            Sum = Sum + Ld * Math.Cos(Argument) * LL1
        Next ii

        LastET = ET
        ' This adds the mean distance in kilometres to Sum converted from metres. For example, Sum
        ' = -20,905,355 alone would give 385000.56 - 20905.355 = 364095.205 km.
        LastRes = 385000.56 + Sum / 1000.0#
        Return LastRes

    End Function

    'Parallax of moon, in degrees.
    'This is the angle between true and apparent moon positions.
    'Code will set this to 0 later on if moon is below horizon.
    Public Function Parallax(ByVal ET As Double,
                             ByVal TP As PlaceProperties) As Double
        ' The horizontal parallax is the arcsine of Earth radius over Moon distance, so
        ' EarthRadius must be in kilometres to match MoonDistance. For example 6378 / 385000 ≈
        ' 0.01657, which gives about 0.949°.
        Return ArcSine(EarthRadius(TP.nLatitude) / MoonDistance(ET))
    End Function

    ''' <summary>
    ''' Fills, for ET at place TP, the Moon's geocentric coordinates, its geometric altitude and
    ''' azimuth, and the parallax and refraction corrections that turn the geometric altitude into
    ''' the topocentric altitude.
    ''' </summary>
    Public Sub MoonData(ByVal ET As Double,
                        ByRef MoonLongitude0 As Double,
                        ByRef MoonLatitude0 As Double,
                        ByRef MoonRightAscension0 As Double,
                        ByRef MoonDeclination0 As Double,
                        ByRef GeoMoonAltitude As Double,
                        ByRef MoonParallax As Double,
                        ByRef MoonRefraction As Double,
                        ByRef MoonAltitude As Double,
                        ByRef MoonAzimuth As Double,
                        ByVal TP As PlaceProperties)
        Dim HourAngle As Double
        Dim ParallaxDeg As Double

        MoonLongitude0 = MoonLongitude(ET)
        MoonLatitude0 = MoonLatitude(ET)
        MoonRightAscension0 = MoonRightAscension(ET)
        MoonDeclination0 = MoonDeclination(ET)
        ' Sidereal time is taken at UT, which is ET less DeltaT seconds expressed as days.
        ' Subtracting TP.nLongitude in the hour angle treats the longitude as positive westward.
        HourAngle = Sidereal(ET - DeltaT(ET) / 86400.0F) -
                    MoonRightAscension0 -
                    TP.nLongitude

        GeoMoonAltitude = Altitude(HourAngle, MoonDeclination0, TP.nLatitude)
        MoonAzimuth = Azimuth(HourAngle,
                              MoonDeclination0,
                              TP.nLatitude)
        ' Parallax in altitude is the horizontal parallax scaled by the cosine of the altitude,
        ' and it is negative because it lowers the Moon. At 10° geometric altitude with 0.95°
        ' horizontal parallax it is about -0.936°.
        ParallaxDeg = Parallax(ET, TP)

        MoonParallax = -ArcSine(Sine(ParallaxDeg) *
                                Cosine(GeoMoonAltitude))
        MoonRefraction = AtmosphericRefraction(GeoMoonAltitude)

        ' When the geometric altitude is below -0.85°, both corrections are zeroed, and
        ' MoonAltitude then equals the geometric altitude.
        If (GeoMoonAltitude < -0.85#) Then
            MoonParallax = 0.0#
            MoonRefraction = 0.0#
        End If

        MoonAltitude = GeoMoonAltitude + MoonParallax + MoonRefraction
    End Sub

#Region "Molad"

    ''' <summary>
    ''' Finds, by Newton iteration on the Moon-minus-Sun longitude, the ET of the conjunction near
    ''' ET, or of the opposition when Mode is "Nigud". It searches mainly backward from ET.
    ''' </summary>
    Public Function Molad(ByVal ET As Double,
                          ByVal Mode As String) _
                          As Double
        Static LastETMolad As Double
        Static LastResMolad As Double
        Static LastTypeMolad As String
        Dim Ls As Double
        Dim L3 As Double
        Dim L2 As Double
        Dim D1 As Double
        Dim molad1 As Short
        Dim DM As Double
        Dim i As Short

        ' The cache is keyed on both ET and Mode, so asking for "Nigud" at the same ET does not
        ' return a stored conjunction.
        If LastETMolad =
           ET And LastTypeMolad =
           Mode Then
            Molad = LastResMolad
            Exit Function
        End If

        L2 = ET

        ' molad1 shifts the target difference: 0 seeks equal longitudes and 180 seeks the Moon
        ' opposite the Sun. Any Mode other than "Nigud" seeks conjunction.
        If Mode = "Nigud" Then molad1 = 180 Else molad1 = 0

        For i = 1 To 20
            Ls = SunLong(L2)
            L3 = MoonLongitude(L2)
            D1 = Fnw360(L3 - molad1 - Ls)
            ' From the second pass on, differences above 180° become negative. This lets the step
            ' move forward in time when the estimate has passed the target. On the first pass, D1
            ' is used as Fnw360 returns it.
            If (i >= 2) And (D1 > 180) Then D1 = D1 - 360.0#
            ' On the first pass, a difference above 300° (the Moon less than 60° short of the
            ' target) jumps back 28 days, so the search heads for the earlier event. For example
            ' D1 = 330 lands roughly 11° short of it; the next pass reads that as -11 and steps
            ' forward about 0.9 days.
            If D1 > 300.0# Then
                L2 = L2 - 28.0#
            Else
                ' The Sun's and then the Moon's change over 0.000001 day are each passed through
                ' Fnw360, so a step across 0° stays small. Their difference is the relative motion
                ' over that interval.
                DM = Fnw360(SunLong(L2 + 0.000001) -
                            Ls)
                DM = Fnw360(MoonLongitude(L2 + 0.000001) - L3) - DM
                ' This is the Newton step: L2 moves by D1 divided by the relative speed in degrees
                ' per day. For example, D1 = 30° at about 12.2°/day moves the estimate 2.46 days
                ' earlier.
                L2 = L2 - D1 / (DM / 0.000001)
                ' The loop stops when the difference behind the step just taken was under
                ' 0.00007°, about half a second of relative motion. Otherwise it stops after 20
                ' passes, keeping the last estimate.
                If Math.Abs(D1) < 0.00007 Then Exit For
            End If
        Next i
        Molad = L2
        LastResMolad = Molad
        LastETMolad = ET
        LastTypeMolad = Mode
    End Function
#End Region

#End Region

#End Region

#Region "Arcus visionis"

    ''' <summary>
    ''' For ET at TP, gathers the Moon's and Sun's positions, the day's rise and set times, a best
    ''' time for seeing the crescent, and the crescent-visibility quantities measured at geometric
    ''' sunset. Everything is returned through the ByRef parameters.
    ''' </summary>
    Public Sub MoonAndSunData(ByVal ET As Double,
                              ByRef MoonLongitude0 As Double,
                              ByRef MoonLatitude0 As Double,
                              ByRef MoonRightAscension0 As Double,
                              ByRef MoonDeclination0 As Double,
                              ByRef MoonAzimuth As Double,
                              ByRef UTsunsetGeo As Double,
                              ByRef UTsunriseGeo As Double,
                              ByRef ArcV As Double,
                              ByRef Daz As Double,
                              ByRef ArcL As Double,
                              ByRef LAGs As Double,
                              ByRef MoonKerenA As Double,
                              ByRef EclipHorizon As Double,
                              ByRef RealMolad As Double,
                              ByRef UTmoonset As Double,
                              ByRef UTsunset As Double,
                              ByRef UTsunrise As Double,
                              ByRef UTmoonrise As Double,
                              ByRef UTvision As Double,
                              ByRef KR As Double,
                              ByRef L1 As Double,
                              ByRef Light As Single,
                              ByRef IndianTest As String,
                              ByRef sSight As String,
                              ByRef GeoMoonAltitude As Double,
                              ByRef MoonParallax As Double,
                              ByRef MoonRefraction As Double,
                              ByRef MoonAltitude As Double,
                              ByRef SunProperties As StarData,
                              ByVal TP As PlaceProperties)
        Dim SinHornAngle As Double
        Dim dDaz As Double
        Dim h As Single
        Dim Ja As Double
        Dim dDe As Double
        Dim tBest As Double
        Dim nGeoMoonAltitude As Double
        Dim Zt As Double
        Dim h1 As Single
        Dim dRa As Double
        Dim nArcl As Double
        Dim nd As Short
        Dim mon As Short
        Dim Zm As Double
        Dim ny As Short

        ModCivilDate.NJDTLD(ET, TP.nTimeZone, CShort(TP.nSummer), ny, mon, nd, h1)

        Dim nAltitude As Double
        Dim nMAzimuth As Double
        Dim nMDecli As Double
        Dim nMLat As Double
        Dim nMLong As Double
        Dim nMParallax As Double
        Dim nMRefraction As Double
        Dim nMRight As Double
        Dim Angle As Double
        Dim nPLSunLong As Double
        Dim SunDataGeo As StarData
        Dim S As Single
        ' DeltaT is in seconds, so it is divided by 86400 to turn ET into UT. The rise, set and
        ' sidereal-time calls below receive UT.
        Dim UT As Double = ET - DeltaT(ET) / 86400.0F

        MoonData(ET,
                 MoonLongitude0,
                 MoonLatitude0,
                 MoonRightAscension0,
                 MoonDeclination0,
                 GeoMoonAltitude,
                 MoonParallax,
                 MoonRefraction,
                 MoonAltitude,
                 MoonAzimuth,
                 TP)

        SunData(ET,
                TP,
                SunProperties)

        nPLSunLong = SunLong(ET)

        ' L1 is Moon minus Sun longitude, folded into -180..180. For example Moon 10° and Sun 350°
        ' give Fnw360(-340) = 20. A positive L1 means the Moon is east of the Sun.
        L1 = Fnw360(MoonLongitude0 - nPLSunLong)
        If (L1 > 180.0#) Then L1 = L1 - 360.0#

        ' Molad returns ET; subtracting DeltaT turns RealMolad into UT, so it can be compared with
        ' the event times.
        RealMolad = Molad(ET,
                          "Molad") -
                          DeltaT(UT) / 86400.0F

        Dim UTtransit As Double

        ' Sunrise and sunset use an altitude of -0.8333°, the usual apparent-horizon value. The
        ' shared UTtransit output is overwritten by each call.
        RisingTransitSetting(UT,
                             TP,
                             UTsunset,
                             UTsunrise,
                             UTtransit,
                             "Sun",
                             -0.8333)

        RisingTransitSetting(UT,
                             TP,
                             UTmoonset,
                             UTmoonrise,
                             UTtransit,
                             "Moon",
                             999)

        ' h is how long, in minutes, the Moon sets after the Sun.
        h = CSng((UTmoonset - UTsunset) *
                 24 * 60)

        ' A best time exists only for a lag strictly between 0 and 120 minutes, and it falls at
        ' sunset plus 4/9 of the lag: sunset 18:00 and moonset 18:45 give 18:20. Otherwise
        ' UTvision holds 1.0E+89 as a no-time marker.
        If (h < 120) And (h > 0) Then
            UTvision = UTsunset +
                       (UTmoonset -
                        UTsunset) *
                        4 / 9
        Else
            UTvision = 1.0E+89
        End If

        ' A second sunset, at altitude 0, gives the geometric sunset, the instant at which ArcV,
        ' Daz, ArcL and the horn angle are measured.
        RisingTransitSetting(UT,
                             TP,
                             UTsunsetGeo,
                             UTsunriseGeo,
                             UTtransit,
                             "Sun",
                             0)

        ' UTsunsetGeo is in UT, so DeltaT(ET) is added to give the ET that MoonData and SunData
        ' expect.
        MoonData(UTsunsetGeo +
                 DeltaT(ET) /
                 86400.0F,
                 nMLong,
                 nMLat,
                 nMRight,
                 nMDecli,
                 nGeoMoonAltitude,
                 nMParallax,
                 nMRefraction,
                 nAltitude,
                 nMAzimuth,
                 TP)

        SunData(UTsunsetGeo +
                DeltaT(ET) /
                86400.0F,
                TP,
                SunDataGeo)

        ' Daz is Sun azimuth minus Moon azimuth and keeps its sign. The ArcV formula uses only its
        ' cosine.
        Daz = SunDataGeo.Azimuth - nMAzimuth
        ' nArcl is the longitude gap at geometric sunset, folded into -180..180. ArcL combines it
        ' with the Moon's latitude into the Sun–Moon arc; for example 10° and 3° give acos(cos 10°
        ' · cos 3°) ≈ 10.43°.
        nArcl = Fnw360(nMLong - SunLong(UTsunsetGeo +
                                        DeltaT(ET) /
                                        86400.0F))
        If (nArcl > 180.0#) Then nArcl = nArcl - 360
        ArcL = ArcCosine(Cosine(nArcl) * Cosine(nMLat))

        ' ArcV comes from the right spherical triangle with legs ArcV and Daz and hypotenuse ArcL,
        ' where cos ArcL = cos ArcV · cos Daz. With ArcL 10.43° and Daz 5° it gives about 9.2°.
        ArcV = ArcCosine(Cosine(ArcL) / Cosine(Daz))

        ' LAGs is the same moonset-after-sunset interval as h, kept as a Double for display.
        LAGs = (UTmoonset -
                UTsunset) *
                24 * 60

        ' Magnitudes over one million minutes are replaced by 999 before the value reaches the
        ' table.
        If Math.Abs(LAGs) > 1000000.0# Then LAGs = 999.0#

        ' Daz is capped at 20° either side before the polynomial, which takes only its size.
        If (Math.Abs(Daz) < 20.0#) Then
            dDaz = Daz
        Else
            dDaz = 20.0#
        End If

        ' The test is YES when ArcV exceeds a quadratic in |Daz| or the longitude gap exceeds 25°.
        ' The limit is 10.3743° at Daz 0 and 10.3743 - 0.97 - 0.137 = 9.2673° at Daz 10. At the
        ' cap of 20 it is 10.3743 - 3.88 - 0.274 = 6.2203°. "NO " is padded to three characters
        ' like "YES".
        If ((ArcV > ((-0.0097 * dDaz ^ 2) -
                     (0.0137 * Math.Abs(dDaz)) +
                     10.3743))) Or
                     (Math.Abs(nArcl) > 25) Then
            IndianTest = "YES"
        Else
            IndianTest = "NO "
        End If

        ' S is the colatitude. Ja is sidereal time less the longitude, in the same sense as
        ' MoonData, less 90°. For a morning case (L1 < 0) it is mirrored to 360 - Ja.
        S = 90 - TP.nLatitude
        Ja = Fnw360(Sidereal(UT) -
                    TP.nLongitude -
                    90)

        If L1 < 0 Then
            Ja = Fnw360(-Ja)
        End If

        ' Zt comes from the spherical cosine rule with a fixed obliquity of 23.44°, and
        ' EclipHorizon is its supplement. For example on the equator (S = 90) with Ja = 0, cos Zt
        ' = sin 23.44° = 0.3978, so Zt = 66.56° and EclipHorizon = 113.44°.
        Zt = ArcCosine(-Cosine(23.44) * Cosine(S) +
                        Sine(23.44) * Sine(S) *
                        Cosine(Ja))

        dRa = ArcSine(Sine(Ja) * Sine(23.44) /
                      Sine(Zt))

        dDe = ArcCosine(Cosine(dRa) * Cosine(Ja) +
                        Sine(dRa) * Sine(Ja) *
                        Cosine(S))

        If (Ja > 180.0#) Then dDe = 360.0# - dDe
        EclipHorizon = 180.0# - Zt

        ' Angle is the topocentric sun-moon separation, computed from the two altitudes and
        ' Daz, all at geometric sunset.
        Angle = ArcCosine(Sine(SunDataGeo.Altitude) *
                          Sine(nAltitude) +
                          Cosine(SunDataGeo.Altitude) *
                           Cosine(nAltitude) *
                           Cosine(Daz))

        ' The sine rule in the zenith–Sun–Moon triangle gives the angle at the Moon between the
        ' vertical and the Sun. Quotients outside the open range -1..1 store 999; so do the
        ' infinite or NaN results when Angle is 0, which fail both comparisons.
        SinHornAngle = Sine(-Daz) *
                       Cosine(SunDataGeo.Altitude) /
                       Sine(Angle)

        If (SinHornAngle > -1.0#) And
           (SinHornAngle < 1.0#) Then
            MoonKerenA = ArcSine(SinHornAngle)
        Else
            MoonKerenA = 999.0#
        End If

        ' The lag in days is passed through Fnw1 and scaled at 360° per day. For example a
        ' 48-minute lag (0.03333 day) gives 12°.
        KR = Fnw1(UTmoonset - UTsunset) * 360.0#
        tBest = UTvision +
                DeltaT(UT) / 86400.0F

        sSight = Sight(MoonLongitude0,
                       L1,
                       KR)

        ' Zm is the full Sun–Moon elongation, from the longitude gap and the Moon's latitude.
        ' Light is (1 - cos Zm) / 2 as a percentage: Zm = 10° gives 0.76% and Zm = 90° gives 50%.
        Zm = ArcCosine(Cosine(L1) *
                       Cosine(MoonLatitude0))

        Light = CSng((1.0# - Cosine(Zm)) / 2.0# * 100)
    End Sub
#End Region

#Region "Sight"

    ''' <summary>
    ''' Applies a visibility rule to the longitude gap L1 and the lag arc KR, with different gap
    ''' thresholds depending on whether the Moon's longitude Lm lies strictly between 90° and 270°.
    ''' It returns a Hebrew phrase: the Moon will be seen in the evening, will be seen in the
    ''' morning, or will not be seen.
    ''' </summary>
    Public Function Sight(ByVal Lm As Double,
                          ByVal L1 As Double,
                          ByVal KR As Double) As String
        Dim ALm1 As Single
        Sight = ""
        ALm1 = Math.Abs(L1)
        ' Inside that longitude range, |L1| up to 10 means not seen, and above 24 means seen
        ' without checking KR. Outside it, only |L1| below 9 is ruled out at this point.
        If (Lm < 270.0#) And (Lm > 90.0#) Then
            If (ALm1 <= 10) Then GoTo 3
            If Not (ALm1 <= 24) Then GoTo 2
        Else
            If (ALm1 < 9) Then GoTo 3
        End If

        ' KR of 9 or less rules out a sighting. With KR up to 14, the whole degrees of |L1| plus
        ' KR must exceed 22: KR 10 with |L1| 12.7 gives 12 + 10 = 22, not seen, while |L1| 13.0
        ' gives 23, seen.
        If KR <= 9.0# Then GoTo 3
        If KR <= 14.0# Then
            If (Int(ALm1) + KR <= 22.0#) Then GoTo 3
        End If
2:
        ' The sign of L1 picks evening (Moon east of Sun) or morning. DataOneNewMoonData compares
        ' the result with the evening text exactly, so the two strings must stay identical.
        If (L1 > 0) Then Sight = "הירח יראה בערב"
        If (L1 < 0) Then Sight = "הירח יראה בבוקר"
        GoTo 4
3:
        Sight = "הירח לא יראה"
4:
    End Function

#End Region

    ''' <summary>
    ''' Uses the bright-limb position-angle formula: U1 and U2 are the numerator and denominator
    ''' built from both equatorial positions, and their quotient goes to ArcTangent. All angles are
    ''' in degrees.
    ''' </summary>
    Public Function PostionAngle(ByVal RaMoon As Double,
                                 ByVal DeMoon As Double,
                                 ByVal RaSun As Double,
                                 ByVal DeSun As Double) _
                                 As Double
        Dim U2 As Single
        Dim U1 As Single
        U1 = Cosine(DeSun) * Sine(RaSun - RaMoon)
        U2 = Cosine(DeMoon) * Sine(DeSun) -
             Sine(DeMoon) * Cosine(DeSun) *
             Cosine(RaSun - RaMoon)
        Return ArcTangent(U1 / U2)

    End Function

#Region "Text for delta T ##.#"

    ''' <summary>
    ''' Builds the current-data table for the UT Julian day NJD. Rows are offered to
    ''' AddCheckedRow in a fixed order, and each position in CheckedList and ListStr belongs to
    ''' one call, so adding or moving a row shifts every later checkbox. Both arrays need one
    ''' entry per AddCheckedRow call.
    ''' </summary>
    Public Function DataCurrentMoonAndSunData(ByVal NJD As Double,
                                              ByVal TP As PlaceProperties,
                                              ByRef ListStr As String(),
                                              ByVal CheckedList As Boolean(),
                                              ByVal InterfaceLang As Byte) _
                                              As DataTable
        Dim ArcL, ArcV As Double
        Dim col1, col2, col3, col4 As String
        Dim dMoon, Daz As Double
        Dim StepT As Single
        Dim DT As New DataTable
        Dim E, EclipHorizon, ET, fMoon As Double
        Dim NumFormat As String
        Dim GeoMoonAltitude As Double
        Dim HebDate2 As Hebrew_Date
        Dim YearStr As String
        Dim Index As Integer = 0
        ' ET is the UT day NJD plus DeltaT converted to days. The series and MoonAndSunData take
        ' ET, while the date rows and RisingTransitSetting take NJD.
        ET = NJD + DeltaT(NJD) / 86400.0F
        Dim IndianTest As String
        Dim KR, L1, LAGs As Double
        Dim Light As Single
        Dim Lp, M, MoonAltitude, MoonAzimuth, MoonDe, MoonKerenA, MoonLatitude0, MoonLongitude0 As Double
        Dim MoonMeanLong, MoonParallax, MoonRefraction, MoonRA, MoonSpeed, Mp, RealMolad As Double
        Dim sSight As String
        Dim SunProperties As StarData
        Dim SunMeanLong, T As Double

        ' Only the mean values are kept from this call: Lp as the Moon's mean longitude, and T for
        ' the Sun's mean longitude on the next line.
        Moon_Lp_M_Mp_D_f_E(ET, T, Lp, M, Mp, dMoon, fMoon, E)
        MoonMeanLong = Lp
        ' The Sun's mean longitude is a quadratic in T; at T = 0 it is 280.46645°.
        SunMeanLong = Fnw360(280.46645 + 36000.76983 * T + 0.0003032 * T * T)
        HebDate2 = ModHebDate.JdToHebDate(NJD, TP.nTimeZone + TP.nSummer)

        Dim UTmoonrise, UTmoonset, SunriseNJD, SunsetNJD, UTsunrise, UTsunriseGeo, UTsunset, UTsunsetGeo, Transit, UTvision As Double

        ' InterfaceLang 1 gives a Hebrew title and 0 an English one; any other value leaves
        ' TableName at its default.
        Select Case InterfaceLang
            Case 1
                With DT
                    .TableName = "נתוני השמש  והירח ל" &
                                 TP.HebName &
                                 " " &
                                 StringsFunctions.Gim(HebDate2.Day) &
                                 " " &
                                 ModHebDate.HebMonthName(HebDate2.Year, HebDate2.Month) &
                                 " " &
                                 StringsFunctions.Gim(HebDate2.Year)
                End With
            Case 0
                With DT
                    .TableName = "Sun & Moon Data for " &
                                 TP.EngName &
                                 " " &
                                 HebDate2.Day.ToString() &
                                 "/" &
                                 ModHebDate.HebMonthNameEng(HebDate2.Year, HebDate2.Month) &
                                 "/" &
                                 HebDate2.Year.ToString()
                End With
        End Select

        IndianTest = ""
        sSight = ""
        MoonAndSunData(ET,
                       MoonLongitude0,
                       MoonLatitude0,
                       MoonRA,
                       MoonDe,
                       MoonAzimuth,
                       UTsunsetGeo,
                       UTsunriseGeo,
                       ArcV,
                       Daz,
                       ArcL,
                       LAGs,
                       MoonKerenA,
                       EclipHorizon,
                       RealMolad,
                       UTmoonset,
                       UTsunset,
                       UTsunrise,
                       UTmoonrise,
                       UTvision,
                       KR,
                       L1,
                       Light,
                       IndianTest,
                       sSight,
                       GeoMoonAltitude,
                       MoonParallax,
                       MoonRefraction,
                       MoonAltitude,
                       SunProperties,
                       TP)

        ' When the Moon's and Sun's geometric altitudes are within 1.5° of each other, the Moon's
        ' topocentric altitude is rebuilt using the Sun's refraction instead of its own.
        If Math.Abs(GeoMoonAltitude - SunProperties.GeoAltitude) < 1.5 Then
            MoonAltitude = GeoMoonAltitude + MoonParallax + SunProperties.Refraction
        End If

        StepT = 0.000001F
        ' Moon speed in degrees per day comes from a forward difference over about 0.000001 day.
        ' This call replaces MoonLongitude's cached ET, which does no harm because the cache is
        ' keyed on ET.
        MoonSpeed = (MoonLongitude(ET + StepT) - MoonLongitude0) / StepT

        ' Sunrise, sunset and transit are computed again from NJD; only Transit is used here, for
        ' the Midday row.
        RisingTransitSetting(NJD, TP, SunsetNJD, SunriseNJD, Transit, "Sun", -0.8333)

        ' Column order must match AddCheckedRow: 0 row number, 1 English label, 2 col2, 3 col3,
        ' 4 Hebrew label.
        DT.Columns.Add("N")
        DT.Columns.Add("Content")
        DT.Columns.Add("Num1")
        DT.Columns.Add("Num2")
        DT.Columns.Add("תוכן")

        col1 = "יום בשבוע"
        ' WeekdayName gives the full name for col2 and the abbreviated name for col3, from the
        ' same local weekday number.
        col2 = WeekdayName(ModCivilDate.JdToDay(NJD, TP.nTimeZone + TP.nSummer), False)
        col3 = WeekdayName(ModCivilDate.JdToDay(NJD, TP.nTimeZone + TP.nSummer), True)
        col4 = "Week Day"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "תאריך עברי"
        ' Two characters are dropped from the front of the year string before it joins day and
        ' month. A string shorter than two characters would make Substring throw.
        YearStr = StringsFunctions.Gim(HebDate2.Year)
        col2 = StringsFunctions.Gim(HebDate2.Day) &
               " " &
               ModHebDate.HebMonthName(HebDate2.Year, HebDate2.Month) &
               " " &
               YearStr.Substring(2, YearStr.Length - 2)
        col4 = "Hebrew Date"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "תאריך לועזי"
        col2 = ModCivilDate.Ldate(NJD, TP.nTimeZone, CShort(TP.nSummer), "dd/mmm/yyyy")
        col4 = "Civil Date"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "זמן אזורי"
        col3 = ModCivilDate.JdToZman(NJD, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Zone Time"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        ' Julian days are shown with five decimals; one unit in the last place is 0.864 seconds.
        NumFormat = "#########0.00000"
        col1 = "יום יוליאני"
        col3 = Format(NJD, NumFormat)
        col4 = "JD = Julian Day"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "דלתא T"
        ' DeltaT is shown both in seconds and as a fraction of a day, in the Julian-day format.
        col2 = Format(DeltaT(NJD), "###.0") & " Seconds"
        col3 = Format(DeltaT(NJD) / 86400.0F, NumFormat)
        col4 = "delta T"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "יום יוליאני אפימרי"
        col3 = Format(ET, NumFormat)
        col4 = "JDE = Julian Ephemeris Day"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אורך השמש -גאוצנטרי"
        col2 = DecimalToMinSec(SunLong(ET))
        col3 = Format(SunLong(ET), "###.0000")
        col4 = "Sun - geocentric longitude "
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אורך הירח -גאוצנטרי"
        col2 = DecimalToMinSec(MoonLongitude0)
        col3 = Format(MoonLongitude0, "###.0000")
        col4 = "Moon - geocentric longitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "מהירות הירח ביממה"
        col2 = ""
        col3 = Format(MoonSpeed, "###.00")
        col4 = "Moon speed (Deg. - day"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רוחב השמש -גאוצנטרי"
        ' The Sun's geocentric latitude is always shown as zero rather than computed.
        col2 = DecimalToMinSec(0)
        col3 = Format(0, "##.0000")
        col4 = "Sun - geocentric latitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רוחב הירח -גאוצנטרי"
        col2 = DecimalToMinSec(MoonLatitude0)
        col3 = Format(MoonLatitude0, "##.0000")
        col4 = "Moon - geocentric latitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "עלייה ישרה-שמש"
        col2 = DecimalToMinSec(SunProperties.RightAscension)
        col3 = Format(SunProperties.RightAscension, "###.000")
        col4 = "Sun - right ascension - RA"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "עלייה ישרה-ירח"
        col2 = DecimalToMinSec(MoonRA)
        col3 = Format(MoonRA, "###.000")
        col4 = "Moon - right ascension - RA"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "נטייה-שמש"
        col2 = DecimalToMinSec(SunProperties.Declination)
        col3 = Format(SunProperties.Declination, "###.000")
        col4 = "Sun - declination"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "נטייה-ירח"
        col2 = DecimalToMinSec(MoonDe)
        col3 = Format(MoonDe, "###.000")
        col4 = "Moon - declination"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רום גאוצנטרי-שמש"
        col2 = DecimalToMinSec(SunProperties.GeoAltitude)
        col3 = Format(SunProperties.GeoAltitude, "00.000")
        col4 = "Geo. Sun altitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "פרלקס-שמש"
        col2 = DecimalToMinSec(SunProperties.Parallax)
        col3 = Format(SunProperties.Parallax, "0.000")
        col4 = "Sun parallax"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רפרקציה-שמש"
        col2 = DecimalToMinSec(SunProperties.Refraction)
        col3 = Format(SunProperties.Refraction, "0.000")
        col4 = "Sun refraction"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רום טופוצנטרי-שמש"
        col2 = DecimalToMinSec(SunProperties.Altitude)
        col3 = Format(SunProperties.Altitude, "###.000")
        col4 = "Topocentric Sun altitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אזימוט השמש"
        col2 = DecimalToMinSec(SunProperties.Azimuth)
        col3 = Format(SunProperties.Azimuth, "###.000")
        col4 = "Sun azimuth"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "חצות היום"
        col3 = ModCivilDate.JdToZman(Transit, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Midday"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רום גאוצנטרי-ירח"
        col2 = DecimalToMinSec(GeoMoonAltitude)
        col3 = Format(GeoMoonAltitude, "##0.000")
        col4 = "Geo. Moon altitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "פרלקס-ירח"
        col2 = DecimalToMinSec(MoonParallax)
        col3 = Format(MoonParallax, "0.000")
        col4 = "Moon parallax"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רפרקציה-ירח"
        col2 = DecimalToMinSec(MoonRefraction)
        col3 = Format(MoonRefraction, "0.000")
        col4 = "Moon refraction"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "רום טופוצנטרי-ירח"
        col2 = DecimalToMinSec(MoonAltitude)
        col3 = Format(MoonAltitude, "##0.000")
        col4 = "Topocentric Moon altitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אזימוט הירח"
        col2 = DecimalToMinSec(MoonAzimuth)
        col3 = Format(MoonAzimuth, "###.000")
        col4 = "Moon azimuth"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        ' From here on, the visibility rows show values that MoonAndSunData measured at geometric
        ' sunset, not at NJD.
        col1 = "שקיעה גאומטרית של החמה"
        col3 = ModCivilDate.JdToZman(UTsunsetGeo, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Geometric Sunset"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "קשת הראייה האנכית הגאומטרית"
        col3 = Format(ArcV, "##0.0")
        col4 = "ArcV at Geo. Sunset"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "הפרש האזימוטים בשקיעה"
        col3 = Format(Daz, "##0.0")
        col4 = "Daz at Geo. Sunset"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "קשת האור בשקיעה הגאומטרית"
        col3 = Format(ArcL, "##0.0")
        col4 = "ArcL at Geo. Sunset"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "הקריטריון ההודי"
        ' The Indian test result is shown only when ArcL lies strictly between 0° and 50°;
        ' otherwise the row shows "---".
        If (ArcL > 0) And (ArcL < 50) Then
            col3 = IndianTest
        Else
            col3 = "---"
        End If
        col4 = "Indian Test"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "שם המקום"
        col3 = TP.HebName
        col4 = "Select Place Name"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "מעלת האורך"
        col3 = Format(TP.nLongitude, "####.000")
        col4 = "Geographic longitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "מעלת הרוחב"
        col3 = Format(TP.nLatitude, "####.000")
        col4 = "Geographic latitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "הפרש השעות מהזמן האוניברסלי"
        col3 = CStr(TP.nTimeZone + TP.nSummer) & " Hours "
        col4 = "Time difference to UT"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "גובה מעל האופק במטרים"
        col3 = CStr(TP.iHeight)
        col4 = "Geographic Height above horizon"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "גיל הירח בשעות"
        ' ET less DeltaT is the UT instant, and subtracting the UT molad gives the age in hours. A
        ' molad 1.5 days earlier shows 36.00.
        col3 = Format(24 * (ET - RealMolad - DeltaT(ET) / 86400.0F), "###.00")
        col4 = "Moon's age - hours"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אחוז תאורה"
        col3 = Format(Light, "###.00") & "%"
        col4 = "Moon - illuminated fraction of disk"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "זווית קרני הירח  מקו הרום "
        ' The horn angle is shown negated and rounded to whole degrees by "###", so the 999 marker
        ' appears as -999.
        col3 = Format(-MoonKerenA, "###")
        col4 = "Moon - Horn Angle"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "זווית אופק-מילקה"
        col3 = Format(EclipHorizon, "###.00")
        col4 = "Angle between ecliptic and horizon "
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אורך ראשון גאוצנטרי"
        col2 = DecimalToMinSec(L1)
        col3 = Format(L1, "###.0000")
        col4 = "Elongation on ecliptic"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "קשת הראיה"
        col2 = ""
        col3 = Format(KR, "###.0000")
        col4 = "KR"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "אורך ראשון + קשת הראיה"
        col2 = DecimalToMinSec(L1 + KR)
        col3 = Format(L1 + KR, "###.0000")
        col4 = "L1 + KR"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        ' col1 was cleared by the previous AddCheckedRow call, so this row has no Hebrew label.
        col3 = Format(LAGs, "##0.0 minutes")
        col4 = "LAG"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "מרחק ארץ-שמש"
        col3 = Format(SunEarthDistance(ET), "###,###,###.0 km")
        col4 = "Sun - distance from Earth"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "מרחק ארץ-ירח"
        col3 = Format(MoonDistance(ET), "###,###,###.0 km ")
        col4 = "Moon - distance from Earth"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "זריחת השמש"
        col3 = ModCivilDate.JdToZman(UTsunrise, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Sunrise"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "זריחת הירח"
        col2 = ""
        col3 = ModCivilDate.JdToZman(UTmoonrise, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Moon rise"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "שקיעת השמש"
        col3 = ModCivilDate.JdToZman(UTsunset, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Sunset"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "הזמן המיטבי"
        ' UTvision can be the 1.0E+89 marker when the lag was outside 0 to 120 minutes; it is
        ' passed to JdToZman unchanged.
        col3 = ModCivilDate.JdToZman(UTvision, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "best time (for first sighting of  the New Moon)"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col1 = "שקיעת הירח"
        col3 = ModCivilDate.JdToZman(UTmoonset, TP, "Time/24h with seconds", 0, "אשכנז", False)
        col4 = "Moonset"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col3 = Format(SunMeanLong, "###.0000")
        col4 = "Sun mean longitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        col3 = Format(MoonMeanLong, "###.0000")
        col4 = "Moon mean longitude"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        ' Each mean longitude was reduced separately, so this plain difference can fall anywhere
        ' between -360 and 360.
        col3 = Format(MoonMeanLong - SunMeanLong, "###.0000")
        col4 = "mean elongation on ecliptic"
        AddCheckedRow(Index, col1, col2, col3, col4, DT, CheckedList, ListStr)

        Return DT
    End Function

    ''' <summary>
    ''' Builds a first-sighting table for every month of Hebrew year Hyear at TP, one row per month,
    ''' with a Hebrew or English title according to InterfaceLang.
    ''' </summary>
    Public Function DataNewViews(ByVal Hyear As Short,
                                 ByVal TP As PlaceProperties,
                                 ByVal InterfaceLang As Byte) As DataTable
        Dim DT As New DataTable
        Dim Imonth As Short
        With DT
            Select Case InterfaceLang
                Case 1
                    DT.TableName = "הראיות הראשונות לשנת " &
                                   StringsFunctions.Gim(Hyear) &
                                   ". בזמן הזה ר''ח אינם נקבעים לפי הראייה, אלא לפי הלוח הקבוע!"
                Case 0
                    DT.TableName = "First Sightings at best time " &
                                   "acc to Rambam, in indicated " &
                                   "Hebrew year"
            End Select

            ' There are twenty-two columns in all, eighteen with Hebrew headers and four with
            ' English ones. DataOneNewMoon fills them by index 0 to 21, so the count and order
            ' must stay in step with it.
            .Columns.Add("חודש")
            .Columns.Add("תאריך" & vbCrLf &
                         "לועזי")
            .Columns.Add("שעה")
            .Columns.Add("תאריך" & vbCrLf & "עברי")
            .Columns.Add("יום" & vbCrLf & "בשבוע")
            .Columns.Add("האורך" & vbCrLf & "הראשון")
            .Columns.Add("קשת" & vbCrLf & "הראייה" & vbCrLf & "במעלות")
            .Columns.Add("סכום" & vbCrLf & "א״ר" & vbCrLf & "ק״ר")
            .Columns.Add("גיל" & vbCrLf & "הירח" & vbCrLf & "בשעות")
            .Columns.Add("זווית" & vbCrLf & "אופק" & vbCrLf & "מילקה")
            .Columns.Add("זווית" & vbCrLf & "קרני" & vbCrLf & "הירח")
            .Columns.Add("אחוז" & vbCrLf & "תאורה")
            .Columns.Add("אזימוט" & vbCrLf & "השמש" & vbCrLf & "מהצפון")
            .Columns.Add("אזימוט" & vbCrLf & "הירח" & vbCrLf & "מהצפון")
            .Columns.Add("רום" & vbCrLf & "השמש" & vbCrLf & "טופוצ'")
            .Columns.Add("רום" & vbCrLf & "הירח" & vbCrLf & "טופוצ'")
            .Columns.Add("אורך" & vbCrLf & "השמש")
            .Columns.Add("אורך" & vbCrLf & "הירח")

            .Columns.Add("Arc" & vbCrLf & "V")
            .Columns.Add("Daz")
            .Columns.Add("Arc" & vbCrLf & "L")
            .Columns.Add("Ind." & vbCrLf & "test")

            ' Each pass appends a blank row, and DataOneNewMoon then writes into row Imonth - 1.
            ' Months must therefore run in order from 1, and MonthsCount decides how many rows are
            ' made.
            For Imonth = 1 To ModHebDate.MonthsCount(Hyear)
                .Rows.Add()
                DataOneNewMoon(Hyear,
                               Imonth,
                               DT,
                               TP)
            Next
        End With
        Return DT
    End Function

    ''' <summary>
    ''' For one Hebrew month, steps day by day from the molad's local date to an evening when the
    ''' Moon sets after the Sun and Sight allows an evening sighting. It returns the visibility
    ''' quantities at the best time through ByRef parameters, which keep earlier values if the
    ''' search ends first.
    ''' </summary>
    Public Sub DataOneNewMoonData(ByVal IMonth As Integer,
                                  ByVal Hy As Integer,
                                  ByRef UTvision As Double,
                                  ByRef L1 As Double,
                                  ByRef KR As Double,
                                  ByRef RealMolad As Double,
                                  ByRef EclipHorizon As Single,
                                  ByRef MoonKerenA As Single,
                                  ByRef Light As Single,
                                  ByRef SunAzimuth As Double,
                                  ByRef MoonAzimuth As Double,
                                  ByRef SunAltitude As Double,
                                  ByRef MoonAltitude As Double,
                                  ByRef Lsun As Double,
                                  ByRef Lmoon As Double,
                                  ByRef MoonLatitude0 As Double,
                                  ByRef ArcV As Double,
                                  ByRef Daz As Double,
                                  ByRef ArcL As Double,
                                  ByRef IndTest As String,
                                  ByVal TP As PlaceProperties)

        Dim ET1, H1 As Double
        Dim Hdat As Hebrew_Date
        Dim Day3JD As Double
        Dim ND1, Mon1, NY1 As Integer

        ' The molad search starts from noon on day 3 of the month, so the mostly backward
        ' iteration normally reaches this month's conjunction.
        Dim DayOfMonth As Integer = 3
        Hdat = ModHebDate.HebrewDate(Hy,
                                     IMonth,
                                     DayOfMonth,
                                     12)
        Day3JD = ModHebDate.HebDateToJd(Hdat,
                                        TP.nTimeZone)

        RealMolad = Molad(Day3JD,
                          "Molad") -
                    DeltaT(Day3JD) /
                    86400.0F

        Dim NJD, tset3, trise, tset1, transit As Double
        Dim DayNum As Short
        Dim MoonGeoAlt As Double
        Dim ii As Short
        Dim MoonLat As Double
        Dim T1 As Double
        Dim MoonDe, MoonLong0, MoonParallax, MoonRefraction, MoonRA As Double
        Dim sSight As String
        Dim Aza, Dtemp, HNek, Ames, dRa As Double
        Dim LagT As Single
        Dim dDDe, VSunDeclination, VSunHourAngle, VSunRightAscension As Double
        Dim Zvy As Single
        Dim Zgeo As Double

        ' The molad's local civil date is found first, then NJD is set to local noon on that date,
        ' the first day tried for sunset and moonset.
        ModCivilDate.NJDTLD(RealMolad,
                            TP.nTimeZone,
                            CShort(TP.nSummer),
                            NY1,
                            Mon1,
                            ND1,
                            H1)

        ModCivilDate.LDTNJD(NJD,
                            TP.nTimeZone,
                            CShort(TP.nSummer),
                            NY1,
                            Mon1,
                            ND1,
                            12)

        ii = 0
        Do
            RisingTransitSetting(NJD +
                                 ii,
                                 TP,
                                 tset1,
                                 trise,
                                 transit,
                                 "Sun",
                                 -0.833)

            RisingTransitSetting(NJD +
                                 ii,
                                 TP,
                                 tset3,
                                 trise,
                                 transit,
                                 "Moon",
                                 999)

            ' A time above 1.0E+50 marks a missing sunset or moonset. The Sub then returns at once
            ' with whatever outputs have been set so far.
            If (tset3 > 1.0E+50) Or
               (tset1 > 1.0E+50) Then Exit Sub
            ' When the Moon sets before the Sun there is no evening crescent that day, so the next
            ' day is tried.
            If (tset3 < tset1) Then
                ii = ii + 1
            Else
                ' The best time and KR use the same 4/9 rule and 360°-per-day scale as
                ' MoonAndSunData, without its 0 to 120 minute limit.
                UTvision = tset1 +
                           (tset3 -
                            tset1) * 4.0# / 9.0#
                KR = Fnw1(tset3 -
                          tset1) * 360.0#
                ET1 = UTvision +
                      DeltaT(UTvision) /
                      86400.0F

                DayNum = ModCivilDate.JdToDay(UTvision, TP.nTimeZone + TP.nSummer)

                Lsun = SunLong(ET1)
                Lmoon = MoonLongitude(ET1)
                MoonLat = MoonLatitude(ET1)

                ' The longitude gap at the best time is folded into -180..180 as in
                ' MoonAndSunData, and drives Sight, the illumination and the ecliptic-angle
                ' mirroring.
                L1 = Fnw360(Lmoon -
                            Lsun)

                If L1 > 180.0# Then
                    L1 = L1 - 360.0#
                End If

                sSight = Sight(Lmoon, L1, KR)

                T1 = ArcCosine(Cosine(L1) *
                               Cosine(MoonLat))

                Light = CSng((1.0# -
                              Cosine(T1)) /
                              2.0# * 100.0#)

                ' Full details are computed only for an evening sighting. Otherwise ii grows and
                ' the loop ends once ii passes 3 along this path.
                If sSight = "הירח יראה בערב" Then
                    MoonData(ET1,
                             MoonLong0,
                             MoonLatitude0,
                             MoonRA,
                             MoonDe,
                             MoonGeoAlt,
                             MoonParallax,
                             MoonRefraction,
                             MoonAltitude,
                             MoonAzimuth,
                             TP)

                    ' The Sun is treated geometrically here, with no parallax or refraction added
                    ' to SunAltitude, while MoonAltitude from MoonData is topocentric.
                    VSunRightAscension = SunRightAscension(ET1)
                    VSunDeclination = SunDeclination(ET1)

                    VSunHourAngle = Sidereal(ET1 -
                                             DeltaT(ET1) /
                                             86400.0F) -
                                    VSunRightAscension -
                                    TP.nLongitude

                    SunAltitude = Altitude(VSunHourAngle,
                                           VSunDeclination,
                                           TP.nLatitude)

                    SunAzimuth = Azimuth(VSunHourAngle,
                                         VSunDeclination,
                                         TP.nLatitude)
                    ' ArcV here is the plain altitude difference, and ArcL follows from the same
                    ' right-triangle relation MoonAndSunData uses in the other direction. ArcV 9°
                    ' with Daz 5° gives acos(cos 5° · cos 9°) ≈ 10.3°.
                    ArcV = MoonAltitude -
                           SunAltitude
                    Daz = SunAzimuth -
                          MoonAzimuth

                    ArcL = ArcCosine(Cosine(Daz) *
                                     Cosine(ArcV))

                    LagT = CSng((tset3 -
                                 tset1) *
                                 24 *
                                 60)

                    If Math.Abs(LagT) > 1000000.0# Then LagT = 999.0F
                    If Math.Abs(Daz) < 20.0# Then
                        Dtemp = Daz
                    Else
                        Dtemp = 20.0#
                    End If

                    ' The thresholds match MoonAndSunData's test, but the 25° check uses L1 at the
                    ' best time rather than the longitude gap at geometric sunset.
                    If (ArcV >
                                 ((-0.0097 * Dtemp ^ 2) -
                                 (0.0137 * Math.Abs(Dtemp)) +
                                 10.3743)) Or
                                 (Math.Abs(L1) > 25) Then
                        IndTest = "YES"
                    Else
                        IndTest = "NO "
                    End If

                    ' The ecliptic-horizon angle is found as in MoonAndSunData, here from sidereal
                    ' time at UTvision.
                    Zvy = 90 -
                          TP.nLatitude
                    HNek = Fnw360(Sidereal(UTvision) -
                                  TP.nLongitude - 90)

                    If (L1 < 0.0#) Then
                        HNek = Fnw360(-HNek)
                    End If

                    Zgeo = ArcCosine(-Cosine(23.44) *
                                      Cosine(Zvy) +
                                      Sine(23.44) *
                                      Sine(Zvy) *
                                      Cosine(HNek))

                    dRa = ArcSine(Sine(HNek) *
                                  Sine(23.44) /
                                  Sine(Zgeo))

                    Ames = ArcCosine(Cosine(dRa) *
                                     Cosine(HNek) +
                                     Sine(dRa) *
                                     Sine(HNek) *
                                     Cosine(Zvy))

                    If (HNek > 180.0#) Then Ames = 360.0# -
                                                   Ames
                    EclipHorizon = CSng(180.0# -
                                        Zgeo)

                    ' dDDe is the Sun–Moon separation from the two altitudes and Daz. It is the
                    ' divisor of the sine-rule quotient for the horn angle.
                    dDDe = ArcCosine(Sine(SunAltitude) *
                                     Sine(MoonAltitude) +
                                     Cosine(SunAltitude) *
                                     Cosine(MoonAltitude) *
                                     Cosine(Daz))

                    Aza = Sine(-Daz) *
                          Cosine(SunAltitude) /
                          Sine(dDDe)

                    If (Aza > -1.0#) And
                       (Aza < 1.0#) Then
                        ' The horn angle is stored negated here; the current-data table applies
                        ' the same negation only when it displays its own value. As before, 999
                        ' marks a quotient outside -1..1.
                        MoonKerenA = CSng(-ArcSine(Aza))
                    Else
                        MoonKerenA = 999.0F
                    End If
                    Exit Do
                End If

                ii = ii + 1
                If ii > 3 Then Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Fills row IMonth - 1 of DT, which DataNewViews must already have added, with the formatted
    ''' results of DataOneNewMoonData for that month.
    ''' </summary>
    Public Sub DataOneNewMoon(ByVal Hyear As Integer,
                              ByVal IMonth As Integer,
                              ByRef DT As DataTable,
                              ByVal TP As PlaceProperties)

        Dim ArcL, ArcV, Daz As Double
        Dim EclipHorizon As Object = 0
        Dim IndTest As String
        Dim KR, L1 As Double
        Dim Light As Single
        Dim Lmoon, Lsun, MoonAltitude, MoonAzimuth As Double
        Dim MoonKerenA As Object = 0
        IndTest = ""
        Dim MoonLatitude0, RealMolad, SunAltitude, SunAzimuth, UTvision As Double
        Dim i As Short

        ' If DataOneNewMoonData returns early, the numeric outputs keep their initial zero values
        ' and IndTest stays empty, so the row shows zeros.
        DataOneNewMoonData(IMonth,
                           Hyear,
                           UTvision,
                           L1,
                           KR,
                           RealMolad,
                           EclipHorizon,
                           MoonKerenA,
                           Light,
                           SunAzimuth,
                           MoonAzimuth,
                           SunAltitude,
                           MoonAltitude,
                           Lsun,
                           Lmoon,
                           MoonLatitude0,
                           ArcV,
                           Daz,
                           ArcL,
                           IndTest,
                           TP)

        With DT.Rows(IMonth - 1)
            ' All 22 cells are cleared first, matching the 22 columns DataNewViews creates.
            For i = 0 To 21
                .Item(i) = ""
            Next

            .Item(0) = " " & ModHebDate.HebMonthName(Hyear,
                                                     IMonth)

            .Item(1) = ModCivilDate.Ldate(UTvision,
                                          TP.nTimeZone,
                                          CShort(TP.nSummer),
                                          "xxx")

            .Item(2) = ModCivilDate.JdToLongTime(UTvision,
                                                 TP.nTimeZone +
                                                 TP.nSummer)

            .Item(3) = ModCivilDate.JdToZman(UTvision,
                                             TP,
                                             "Hebrew/Day && Month",
                                             0, "אשכנז",
                                             False)

            .Item(4) = ModCivilDate.WeekDayNameLang(ModCivilDate.JdToDay(UTvision,
                                                                         TP.nTimeZone +
                                                                         TP.nSummer), 1)

            .Item(5) = Format(L1, "####.00")
            .Item(6) = Format(KR, "####.00")
            .Item(7) = Format(KR +
                              L1, "####.00")
            ' The Moon's age at the best time is in hours; a best time 1.25 days after RealMolad
            ' shows 30.00.
            .Item(8) = Format(24 *
                              (UTvision -
                              RealMolad), "###.00")
            .Item(9) = Format(EclipHorizon, "###.00")
            .Item(10) = Format(MoonKerenA, "###.00")
            .Item(11) = Format(Light, "###.00")
            .Item(12) = Format(SunAzimuth, "###.00")
            .Item(13) = Format(MoonAzimuth, "###.00")
            .Item(14) = Format(SunAltitude, "###.00")
            .Item(15) = Format(MoonAltitude, "###.00")
            .Item(16) = Format(Lsun, "###.00")
            .Item(17) = Format(Lmoon, "###.00")
            .Item(18) = Format(ArcV, "###.00")
            .Item(19) = Format(Daz, "###.00")
            .Item(20) = Format(ArcL, "###.00")
            .Item(21) = IndTest
        End With
    End Sub

    ''' <summary>
    ''' Stores col4 in ListStr at position Index on every call. It appends a numbered row to DT only
    ''' when CheckedList(Index) is True, then advances Index and empties all four strings in the
    ''' caller.
    ''' </summary>
    Public Sub AddCheckedRow(ByRef Index As Short,
                             ByRef col1 As String,
                             ByRef col2 As String,
                             ByRef col3 As String,
                             ByRef col4 As String,
                             ByRef DT As DataTable,
                             ByVal CheckedList As Boolean(),
                             ByRef ListStr As String())
        ' iCount numbers the rows actually written and persists between calls. An Index of 0
        ' resets it, so each table must start at Index 0 and be finished before another one
        ' starts.
        Static iCount As Integer

        If Index = 0 Then iCount = 0
        ListStr(Index) = col4

        ' Rows(iCount) addresses the row just added only if DT had no rows when Index was 0. An
        ' unchecked entry still uses up an Index but no row.
        If CheckedList(Index) Then ' Output row to DataTable
            With DT
                .Rows.Add()
                .Rows(iCount).Item(0) =
                                     iCount
                .Rows(iCount).Item(1) = col4
                .Rows(iCount).Item(2) = col2
                .Rows(iCount).Item(3) = col3
                .Rows(iCount).Item(4) = col1
                iCount = iCount + 1
            End With
        End If

        Index = Index + 1
        ' Because the strings are cleared ByRef, a following row that sets only some columns shows
        ' the others empty rather than carrying old text.
        col1 = "" : col2 = ""
        col3 = "" : col4 = ""
    End Sub

    ''' <summary>
    ''' Formats a signed decimal value as degrees, minutes and seconds with a degree sign,
    ''' apostrophe and double quote. For example -12.5 gives a minus sign, two padding spaces,
    ''' 12°30'00".
    ''' </summary>
    Public Function DecimalToMinSec(ByVal d As Object) _
           As String
        Dim Asign As String
        Asign = " "
        ' The sign is kept apart and d made non-negative, so Int gives the whole degrees and the
        ' fraction gives minutes.
        If d < 0 Then
            d = -d
            Asign = "-"
        End If
        Dim HMinSec As String
        Dim deg As Short = Int(d)
        Dim min As Single = 60.0# * (d - Int(d))
        Dim iMin As Short = Int(min)
        Dim HMS As String
        ' Seconds are rounded with CInt and carried upward when they reach 60. For example 12.9999
        ' gives 59.994 minutes, rounds to 60 seconds, carries to 60 minutes and ends as 13°00'00".
        Dim sec As Short = CInt(60.0# * (min - iMin))
        If sec = 60 Then
            sec = 0
            iMin = iMin + 1
        End If
        If iMin = 60 Then
            deg = deg + 1
            iMin = 0
        End If
        ' Two-digit degrees get two leading spaces and three-digit degrees one, so both take four
        ' characters; a one-digit value gets no padding.
        HMinSec = Trim(Str(deg))
        If Len(HMinSec) = 2 Then
            HMinSec = " " +
                      HMinSec
        End If

        If Len(HMinSec) = 3 Then
            HMinSec = " " +
                      HMinSec
        End If
        ' Minutes and seconds are zero-padded to two digits.
        HMS = Trim(Str(iMin))
        If Len(HMS) = 1 Then
            HMS = "0" +
                  HMS
        End If
        Dim hs As String = ""
        If hs = " 00'" Then
            hs = "    "
        End If
        hs = Trim(Str(sec))
        If Len(hs) = 1 Then
            hs = "0" +
                 hs
        End If
        If Asign = "-" Then
            d = -d
        End If
        Return Asign &
               "" &
               HMinSec &
               Chr(176) &
               "" &
               HMS &
               "'" & hs &
               """"
    End Function

    ''' <summary>
    ''' Kiddush Levana may begin three days after the molad of the month.
    ''' </summary>
    Public Function Begin_Kiddush_3(ByVal Hyear As Short, ByVal Hmonth As Short, ByVal TP As CSS.PlaceProperties, ByVal TextLanguage As Byte) As CSS.Date_And_Message
        ' MoladCivilTime's value is used as a Julian day, so adding 3 moves exactly 72 hours
        ' before Kiddush_Message splits it into a local date and time.
        Return Kiddush_Message(MoladCivilTime(Hyear, Hmonth) + 3, TP, TextLanguage, "תחילת קידוש לבנה (3 ימים)", "Kiddush Levana begins (3 days)")
    End Function

    ''' <summary>
    ''' Kiddush Levana may begin seven days after the molad of the month.
    ''' </summary>
    Public Function Begin_Kiddush_7(ByVal Hyear As Short, ByVal Hmonth As Short, ByVal TP As CSS.PlaceProperties, ByVal TextLanguage As Byte) As CSS.Date_And_Message
        ' Adding 7 days moves the instant by 168 hours from the molad.
        Return Kiddush_Message(MoladCivilTime(Hyear, Hmonth) + 7, TP, TextLanguage, "תחילת קידוש לבנה (7 ימים)", "Kiddush Levana begins (7 days)")
    End Function

    ''' <summary>
    ''' Kiddush Levana ends half a synodic month (14 days, 18 hours and 22 minutes) after the molad.
    ''' </summary>
    Public Function End_Kiddush(ByVal Hyear As Short, ByVal Hmonth As Short, ByVal TP As CSS.PlaceProperties, ByVal TextLanguage As Byte) As CSS.Date_And_Message
        ' "/" is floating division, so 18/24 + 22/1440 = 0.75 + 0.0152778 and the whole offset is
        ' 14.7652778 days.
        Return Kiddush_Message(MoladCivilTime(Hyear, Hmonth) + 14 + 18 / 24 + 22 / 1440, TP, TextLanguage, "סוף זמן קידוש לבנה", "End of Kiddush Levana")
    End Function

    ''' <summary>
    ''' The civil date of JD in TP's zone and summer time, and the message with that local time.
    ''' </summary>
    Private Function Kiddush_Message(ByVal JD As Double, ByVal TP As CSS.PlaceProperties, ByVal TextLanguage As Byte, ByVal HebText As String, ByVal EngText As String) As CSS.Date_And_Message
        Dim r As CSS.Date_And_Message
        ' The date and the time both use TP's zone plus summer offset, so they describe the same
        ' local instant.
        r.dDate = JdToDate(JD, TP.nTimeZone + TP.nSummer)
        ' TextLanguage 1 selects the Hebrew text and any other value the English; the local time
        ' follows after one space.
        r.tText = If(TextLanguage = 1, HebText, EngText) & " " & JdToTime(JD, TP.nTimeZone + TP.nSummer)
        Return r
    End Function

#End Region

End Module
