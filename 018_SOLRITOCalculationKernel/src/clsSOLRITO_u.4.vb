' Computes how much of the edge line around a column (Randlinie) lies inside the cut-angle range
' of an opening, and stores that length on the opening object. The public subs Get_delta_ui,
' Get_delta_u0 and Get_delta_ua choose a norm-specific routine from PL.norm, fill in a default
' distance ls from the slab thickness PL.hm when none is given, and write the result to Öff.dui or
' Öff.dua. The DIN and SIA routines split the edge line into sectors, flagged in mSektor and
' bounded by mAlfa_A/mAlfa_E. They add up straight pieces, arcs around a column corner
' (Get_Bogen_delta_ui) and arcs of a full circle (Get_Kreis_delta_ui). The sector arrays, mSa,
' mSb, mBeta and mFall are class state read here, so they must be set before these routines run.
' Angles are in degrees and can exceed 360 when a range wraps past zero.
Option Explicit On
Option Infer On

Imports System.Math
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.EnumDictionary.eComponent
Imports SOLRITO.Contracts
Imports SOLRITO.Calculation.Contracts.Constants.Calculation
Imports SellaVia.Measurement.clsMeasurement

Partial Public Class clsSOLRITO_u

#Region "Declaration"

#End Region


    ''' <summary>
    ''' Returns the x coordinate where the line y = M·x through the origin meets the circle with
    ''' centre (xM, yM) and radius r. Kennung picks which of the two intersections is returned.
    ''' </summary>
    Private Function x_Schnittpunkt_Kreis(Kennung As Byte, xM As Double, yM As Double, M As Double, r As Double) As Double
        Dim x As Double

        ' Substituting y = M·x into (x−xM)² + (y−yM)² = r² gives (1+M²)x² − (2xM+2M·yM)x +
        ' (xM²+yM²−r²) = 0. B and c are its coefficients after dividing by (1+M²), so the roots
        ' are −B/2 ± √((B/2)²−c).
        Dim B As Double = -(2.0 * xM + 2.0 * M * yM) / (1.0 + M ^ 2.0)
        Dim c As Double = (xM ^ 2.0 + yM ^ 2.0 - r ^ 2.0) / (1.0 + M ^ 2.0)

        Select Case Kennung
            Case 1
                ' The root with the larger x. Example: xM = yM = 0, M = 0, r = 2 gives B = 0 and c
                ' = −4, so this returns 2 and the Kennung 2 branch returns −2. If the line misses
                ' the circle, the radicand is negative and Sqrt yields NaN.
                x = -B / 2.0 + Sqrt((B / 2.0) ^ 2.0 - c)
            Case 2
                x = -B / 2.0 - Sqrt((B / 2.0) ^ 2.0 - c)
            ' Any other Kennung leaves x at its default of 0.
            Case Else

        End Select

        Return x
    End Function

    ''' <summary>
    ''' Returns the length of the corner arc of radius ls in sector SektorNr that falls inside the
    ''' cut range Alpha2..Alpha1, where Alpha1 is the larger angle. Gamma1/Gamma2 are the arc's own
    ''' end angles around its centre (xM, yM). MaxWinkel is the arc's full opening angle. AddWinkel
    ''' shifts Atan results into the arc's quadrant, and Kennung selects the circle intersection.
    ''' </summary>
    Private Function Get_Bogen_delta_ui(SektorNr As Byte, Alpha1 As Double, Alpha2 As Double, MaxWinkel As Double, Gamma1 As Double, Gamma2 As Double, Kennung As Byte, xM As Double, yM As Double, AddWinkel As Double, ls As Double) As Double

        ' On any runtime error, control jumps to the end label, and the function returns whatever
        ' value it had reached, which starts at 0.
        On Error GoTo Err_Get_Bogen_Sektor

        Get_Bogen_delta_ui = 0.0

        ' Sectors not flagged in mSektor, or not overlapping the cut range, contribute 0.
        If mSektor(SektorNr) Then
            Dim SE, SA As Double
            Dim Beta1, Beta2 As Double
            Dim xx, yy As Double
            SE = mAlfa_E(SektorNr)
            SA = mAlfa_A(SektorNr)
            Beta1 = Alpha1
            Beta2 = Alpha2
            If Schnitt_Schnittwinkel(SE, SA, Beta1, Beta2, False, False, 0.0) Then
                ' The stored sector bounds are reloaded after the overlap test, so the comparisons
                ' below start from the table values whatever the test did with its arguments.
                SA = mAlfa_A(SektorNr)
                SE = mAlfa_E(SektorNr)
                ' When the cut range has wrapped past 360 but the sector lies in the first half
                ' turn, the sector is lifted by a full turn so both are measured on the same
                ' scale.
                If Alpha1 > 360.0 And SA < 180.0 Then
                    SA += 360.0
                    SE += 360.0
                End If
                ' The cut range covers the whole sector, so the full arc counts:
                ' 2π·ls·MaxWinkel/360. Example: ls = 0.1 and MaxWinkel = 90 give about 0.157.
                If Alpha1 >= SE And Alpha2 <= SA Then
                    '1. Die Randlast verläuft in einem Bogenrand, ohne Sektorgrenzen zu schneiden
                    Get_Bogen_delta_ui = (6.283185307179586 * ls * (MaxWinkel) / 360.0)
                ElseIf Alpha1 < SE And Abs(Alpha1 - SA) > 0.0001 Then
                    'Liegt der Start-Alpha1 in einem Bogenrand, nur Teil ab Alpha1 anteilsmäßig berücksichtigen
                    xx = x_Schnittpunkt_Kreis(Kennung, xM, yM, TanGrad(Alpha1), ls)
                    yy = TanGrad(Alpha1) * xx
                    ' The point where the ray Alpha1 meets the arc is turned into an angle around
                    ' the arc centre. Atan only gives −90..90, so AddWinkel (0, 180 or 360) places
                    ' it in the arc's quadrant.
                    Gamma1 = AddWinkel + Atan((yy - yM) / (xx - xM)) * 180.0 / PI
                    Get_Bogen_delta_ui = (6.283185307179586 * ls * (Gamma1 - Gamma2) / 360.0)
                End If
                ' This test is separate from the one above, so when both cut edges fall inside the
                ' sector, Gamma2 is also replaced here. The result is then recomputed from both
                ' updated end angles, overwriting the earlier value.
                If Alpha2 > SA And Abs(Alpha2 - SE) > 0.0001 Then
                    'Liegt der Ende-Alpha2 in einem Bogenrand, nur Teil bis Alpha2 anteilsmäßig berücksichtigen
                    xx = x_Schnittpunkt_Kreis(Kennung, xM, yM, TanGrad(Alpha2), ls)
                    yy = TanGrad(Alpha2) * xx
                    Gamma2 = AddWinkel + Atan((yy - yM) / (xx - xM)) * 180.0 / PI
                    Get_Bogen_delta_ui = (6.283185307179586 * ls * (Gamma1 - Gamma2) / 360.0)
                End If
            End If
        End If

        Exit Function

Err_Get_Bogen_Sektor:

    End Function

    ''' <summary>
    ''' Returns the length of the full-circle edge line in sector SektorNr that lies inside the cut
    ''' range Alpha2..Alpha1. The circle's diameter is the column size plus 2·ls, and the cut range
    ''' is split in two when it wraps across 0°/360°.
    ''' </summary>
    Private Function Get_Kreis_delta_ui(SektorNr As Byte, Alpha1 As Double, Alpha2 As Double, ls As Double) As Double
        'function ueberprueft  ob strecke Alpha 2 Alpha1 krreisnaehrungsstrcke schneidet wenn  laenge im Winkel Alpha1-Alpha 2 innerhalb der Randmoment ("sektor") liegt

        Dim Alpha1_() As Double = New Double(1) {}
        Dim Alpha2_() As Double = New Double(1) {}
        ' One entry per piece of a cut range that has been split at the 0°/360° boundary. Only
        ' index 0 is used when no split is needed.
        Dim dui_() As Double = New Double(1) {}

        Dim SEP, SE, SA As Double
        Dim Beta1, Beta2 As Double
        Dim i, MaxI As Byte

        ' A runtime error ends the function, returning its current value, which starts at 0.
        On Error GoTo Err_Get_Kreis_Sektor

        Get_Kreis_delta_ui = 0.0

        If mSektor(SektorNr) Then

            SE = mAlfa_E(SektorNr)
            SA = mAlfa_A(SektorNr)
            Beta1 = Alpha1
            Beta2 = Alpha2
            ' Only sectors whose angle range overlaps the cut range contribute. Otherwise the
            ' result stays 0.
            If Schnitt_Schnittwinkel(SE, SA, Beta1, Beta2, False, False, 0.0) Then
                'die Winkelbereiche von Schnlittwinkel und Sektor schneiden
                If PL.norm = SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL Or PL.norm = SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_ZUL Then
                    ' The column dimension used as the inner diameter of the circle depends on the
                    ' norm: ST.d for ZUL and POLEN_ZUL, ST.c for every other norm.
                    SEP = ST.d
                Else
                    SEP = ST.c
                End If

                'die routenlaenge ist folgende
                SA = mAlfa_A(SektorNr)
                SE = mAlfa_E(SektorNr)

                ' Example: Alpha1 = 400 and Alpha2 = 320 become the pieces 0..40 and 320..360.
                ' Both are then tested against the unshifted sector.
                If Alpha1 > 360.0 And SA < 180.0 Then
                    'Schnittwinkel über dem Winkel 360° Winkelgrenze
                    MaxI = 1
                    Alpha1_(0) = Alpha1 - 360.0
                    Alpha2_(0) = 0.0

                    'Randmoment wird geteilt!!!

                    Alpha1_(1) = 360.0
                    Alpha2_(1) = Alpha2

                ElseIf SE > 360.0 And Alpha2 < 180.0 Then
                    'Randmoment bleibt unverändert
                    'Schnittwinkel unter der Winkelgrenze 0° - 360°
                    MaxI = 0
                    ' The sector has been stored above 360 while the cut range sits near zero, so
                    ' the cut range is lifted by a full turn instead.
                    Alpha1_(0) = Alpha1 + 360.0
                    Alpha2_(0) = Alpha2 + 360.0
                Else
                    'Randmoment bleibt unverändert
                    MaxI = 0
                    Alpha1_(0) = Alpha1
                    Alpha2_(0) = Alpha2
                End If

                'folgend mal für die einzelne Seite neu zwischen Sektorgrenzen umlegen
                For i = 0 To 1
                    ' Both entries are cleared so that, when MaxI = 0, the unused second entry
                    ' adds nothing to the sum.
                    dui_(i) = 0.0
                Next i


                ' The branch order matters: a sector lying exactly inside the piece takes the
                ' first branch, a piece lying inside the sector takes the second, and only partial
                ' overlaps reach the Else.
                For i = 0 To MaxI
                    'Randlinie (il) vollständig vorhanden
                    If SE <= Alpha1_(i) And SA >= Alpha2_(i) Then
                        ' Arc length is π·(SEP+2·ls)·Δangle/360. Example: SEP = 0.3, ls = 0.1 and
                        ' a 90° sector give π·0.5·0.25 ≈ 0.393.
                        dui_(i) = ((PI * (SEP + 2 * ls) * (SE - SA) / 360))
                    ElseIf Alpha1_(i) <= SE And Alpha2_(i) >= SA Then
                        'Sektorgrenze schneidet Randlinie (il)
                        dui_(i) = (PI * (SEP + 2 * ls) * (Alpha1_(i) - Alpha2_(i)) / 360)
                    Else
                        If Alpha1_(i) > SA And Alpha1_(i) < SE Then
                            ' Only the upper cut edge lies inside the sector, so the arc runs from
                            ' the sector start SA up to Alpha1.
                            dui_(i) = (PI * (SEP + 2 * ls) * (Alpha1_(i) - SA) / 360)
                        End If
                        If Alpha2_(i) < SE And Alpha2_(i) > SA Then
                            ' Only the lower cut edge lies inside the sector, so the arc runs from
                            ' Alpha2 up to the sector end SE.
                            dui_(i) = ((PI * (SEP + (2 * ls)) * (SE - Alpha2_(i))) / 360)
                        End If

                    End If

                Next i


                ' Adds the lengths of the two pieces of a split range. Without a split, dui_(1) is
                ' 0.
                Get_Kreis_delta_ui = dui_(0) + dui_(1)

            End If

        End If

        Exit Function

Err_Get_Kreis_Sektor:

    End Function

    ''' <summary>
    ''' Tests whether an angle, reduced to one turn, lies strictly inside AlfaA1..AlfaE1 or
    ''' AlfaA2..AlfaE2. The second range defaults to 0..0, which no angle can satisfy.
    ''' </summary>
    Private Function IsWinkel_im_Bereich(ByVal Winkel As Double, AlfaA1 As Double, AlfaE1 As Double, Optional AlfaA2 As Double = 0.0, Optional AlfaE2 As Double = 0.0) As Boolean

        Dim ret As Boolean

        ' Reduces the angle to 0 ≤ Winkel < 360 using Int, which rounds down. Example: −30 becomes
        ' −30 − 360·(−1) = 330, and 400 becomes 40.
        Winkel -= 360.0 * Int(Winkel / 360.0)
        ' The bounds are exclusive, so an angle equal to a limit is out of range. With the ranges
        ' −90..90 and 270..450, exactly 90 and 270 are therefore rejected.
        ret = (Winkel > AlfaA1 And Winkel < AlfaE1) Or (Winkel > AlfaA2 And Winkel < AlfaE2)

        Return ret

    End Function

#Region "Laufzeitberechnung"

    ''' <summary>
    '''     berechnet die Langzeitverformung in Abhängigkeit der geometrischen Verhältnisse zum
    '''     Rand und Stütze
    ''' </summary>
    ''' <param name="Kennung"></param>
    ''' <param name="Öff"></param>
    ''' <param name="St"></param>
    ''' <param name="PL"></param>
    ''' <param name="ls"></param>
    ''' <param name="affin"></param>
    Public Sub Get_delta_ui(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, St As clsSOLRITO_Stütze, PL As clsSOLRITO_Platte, Optional ls As Double = 0.0, Optional affin As Boolean = True)

        ' A negligible opening (a below 0.01) is given a zero result, and no norm routine runs.
        If Öff.a < 0.01 Then
            Öff.dui = 0.0
            Return
        End If


        Select Case PL.norm
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SWE_ZUL
                Get_delta_ui_SWE(Kennung, Öff, St, PL, ls, affin)
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_ZUL             'ZUL
                Get_delta_ui_ZUL(Kennung, Öff, St, PL)
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_DIN, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DIN           'DIN
                Get_delta_ui_DIN(Kennung, Öff, St, PL)
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BS_8110             'BS8110
                ' An ls of 0.01 or less counts as not given, and the norm's default multiple of
                ' PL.hm is used. Here 1.5·hm gives 0.375 for hm = 0.25.
                If ls <= 0.01 Then
                    ls = 1.5 * PL.hm
                End If
                Get_delta_ui_BS8110(Kennung, Öff, St, PL, ls, affin)

            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BS_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DIN_1045_1, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ÖNORM_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL_DIN1045_1,
                 SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.PL_2005, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL_HUNG2006, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.CZ_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DAU_ZUL,
                 SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BEL_ZUL
                'alles gleich der Stahlbetonverfahrens
                If ls <= 0.01 Then
                    ls = 1.5 * PL.hm
                End If
                Get_delta_ui_BS8110HDB(Kennung, Öff, St, PL, ls, affin)
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_FRA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_GER, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_ITA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_A, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_SWE, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ETA
                If ls <= 0.01 Then
                    ' The Eurocode group and ETA default to 2·hm.
                    ls = 2 * PL.hm
                End If
                Get_delta_ui_BS8110HDB(Kennung, Öff, St, PL, ls, affin)
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262_2013_03, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262_2013

                If ls <= 0.01 Then
                    ls = 0.5 * PL.hm
                End If
                Get_delta_ui_BS8110HDB(Kennung, Öff, St, PL, ls, affin)

            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_ZUL               'SIA

                ' For the legacy u type or fall10/fall11, the SIA routine always receives 0.5·hm,
                ' and any ls the caller passed is ignored.
                If SIA.u_Type = SOLRITO.Contracts.EnumDictionary.eU_TYP_SIA.LEGACY Or St.Fall = "fall10" Or St.Fall = "fall11" Then
                    Get_delta_ui_SIA(Kennung, Öff, St, PL, 0.5 * PL.hm)
                Else
                    If ls <= 0.01 Then
                        ls = 0.5 * PL.hm
                    End If
                    Get_delta_ui_BS8110HDB(Kennung, Öff, St, PL, ls, affin)
                End If

            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262

                Select Case St.Fall
                    ' These column cases always use the SIA routine. The remaining cases depend on
                    ' where ke is taken from.
                    Case "fall2", "fall3", "fall4", "fall6", "fall7", "fall8", "fall9", "fall10", "fall11"
                        If ls <= 0.01 Then
                            ls = 0.5 * PL.hm
                        End If
                        Get_delta_ui_SIA(Kennung, Öff, St, PL, ls)
                    Case Else
                        If SIA262.ke_From = SOLRITO.Calculation.Kernel.EnumDictionary.eLEF_InputCalculation.LEF_SIA_43627 Then
                            If ls <= 0.01 Then
                                ls = 0.5 * PL.hm
                            End If
                            Get_delta_ui_SIA(Kennung, Öff, St, PL, ls)
                        Else
                            If ls <= 0.01 Then
                                ls = 0.5 * PL.hm
                            End If
                            Get_delta_ui_BS8110HDB(Kennung, Öff, St, PL, ls, affin)
                        End If

                End Select

            ' Norms not listed, including SWE_ZUL's siblings without a case, leave Öff.dui as it
            ' was.
            Case Else


        End Select

    End Sub

    ''' <summary>
    '''     berechnet den Langzeitverformung in Abhängigkeit der geometrischen Verhältnisse zum
    '''     Rand und Stütze
    ''' </summary>
    ''' <param name="Kennung"></param>
    ''' <param name="Öff"></param>
    ''' <param name="St"></param>
    ''' <param name="PL"></param>
    ''' <param name="ls"></param>
    ''' <param name="affin"></param>
    Public Sub Get_delta_u0(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, St As clsSOLRITO_Stütze, PL As clsSOLRITO_Platte, Optional ls As Double = 0.0, Optional affin As Boolean = True)

        ' A negligible opening gets a zero result, and no norm routine runs.
        If Öff.a < 0.01 Then
            Öff.dui = 0.0
            Return
        End If

        ' Only the BS and Eurocode families compute a value here. ZUL and DIN set the result to 0,
        ' and every other norm leaves the opening unchanged.
        Select Case PL.norm
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_ZUL                  'ZUL
                Öff.dui = 0
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_DIN, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DIN                 'DIN
                Öff.dui = 0
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BS_8110, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BS_ZUL                   'BS 8110
                Get_delta_u0_BS(Kennung, Öff, St, PL, ls, affin)
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_FRA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_GER,
                 SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_ITA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_A,
                 SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_SWE, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ETA    'Eurocode 2
                Get_delta_u0_EC2(Kennung, Öff, St, PL, ls, affin)

        End Select

    End Sub

    ''' <summary>
    ''' Subroutine zur Berechnung der durch die Sofortverformung erzeugten Laufzeitrandverformung
    ''' ermittelt die Laufzeitverformungen im Bereich außerhalb der Pilzkopfnachweise (an der Rand bzw. innerhalb Streifenbreite)
    ''' </summary>
    ''' <param name="Kennung">Kennung: 1 = Rand innerer Tab. 5.; 2 = Rand äußerer Tab. 5.; 3 = Rand Pilzkopf (an Stütze); 4 = Rand innerhalb Stb. (Pilzkopf)</param>
    ''' <param name="Öff">Pilzkopföffnung auf der die Randverformung berechnet werden soll</param>
    ''' <param name="St">zugehörige Stütze der Pilzkopföffnung</param>
    ''' <param name="PL">aktuelle ausgewählte Platte</param>
    ''' <param name="ls">'für weitere Normensätze wird ausschließlich der Wert der gewünschten Randverformung am Rand des Pilzkopfes berechnet</param>
    ''' <param name="affin">Affinitätsfaktor für den Pilzkopf</param>
    Public Sub Get_delta_ua(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, St As clsSOLRITO_Stütze, PL As clsSOLRITO_Platte, Optional ls As Double = 0.0, Optional affin As Boolean = True)

        ' A negligible opening gets a zero Öff.dua, and no norm routine runs.
        If Öff.a < 0.01 Then
            Öff.dua = 0.0
            Return
        End If


        Select Case PL.norm
            ' For all of these norms, the deformation outside the column-head area is not computed
            ' and is set to 0.
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ETA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DIN, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.POLEN_DIN, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BS_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DIN_1045_1, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ÖNORM_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL_DIN1045_1, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.PL_2005, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.ZUL_HUNG2006,
                SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_FRA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_GER, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_ITA, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_A, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_SWE,
                SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.CZ_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.DAU_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BEL_ZUL,
                SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.BS_8110, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262_2013_03, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262_2013

                'nach folgenden Normensätze bleibt die Randverformung außerhalb des Pilzkopfbereichs unverändert
                Öff.dua = 0
                Return

            ' Only the SIA family computes Öff.dua. SWE_ZUL and any norm not listed leave it
            ' unchanged.
            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_ZUL, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262, SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SIA_262_ZUL           'SIA

                'nach folgedem Normensatz wird die Verformung außerhalb des Pilzkopfbereichs geburechnet
                Get_delta_ua_SIA(Kennung, Öff, St, PL, ls)
                Return

            Case SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.SWE_ZUL

        End Select

    End Sub

#End Region

#Region "EC2"

#End Region

#Region "DIN"

    ''' <summary>
    ''' Computes the DIN edge-line length inside the cut angle from the circle arcs of sectors 1 and
    ''' 2, with ls = hm/2. It also stores the cut angle reduced by its overlap with the mWhS range.
    ''' </summary>
    Private Sub Get_delta_ui_DIN(Kennung As Byte, Öff As clsSOLRITO_Öffnung, St As clsSOLRITO_Stütze, PL As clsSOLRITO_Platte)
        Dim Lx(2) As Double


        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel = Nothing


        ' Kennung 1 uses the opening's cut angle and 2 its effective cut angle. Callers must pass
        ' 1 or 2, because no other value assigns a cut angle.
        Select Case Kennung
            Case 1 'Innere Tabelle
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel

            Case Else

        End Select

        'die routenlaenge ist folgende
        Lx(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, PL.hm / 2)
        Lx(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, PL.hm / 2)

        ' Lx(0) holds the total of the two sector arcs, which becomes Öff.dui.
        Lx(0) = Lx(1) + Lx(2)

        Öff.dui = Lx(0)

        Dim dAlpha As Double


        ' If the cut angle overlaps the mWhS_A..mWhS_E range, the dAlpha taken from that test is
        ' subtracted from deltaAlpha. Otherwise deltaAlpha is stored unchanged.
        If Schnitt_Schnittwinkel(mWhS_E, mWhS_A, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, _
                                 False, False, dAlpha) Then
            'Start- bzw. Endwinkel des Randmomentes ist um die Winkelverschiebung dAlpha kleiner
            Öff.dAlfaA = Schnittwinkel.deltaAlpha - dAlpha
        Else
            Öff.dAlfaA = Schnittwinkel.deltaAlpha
        End If


    End Sub



#End Region

#Region "SIA"


    ''' <summary>
    ''' Sums the SIA edge-line length inside the cut angle over 12 sectors. Sectors 1, 4, 7 and 10
    ''' are straight lines at x = ±mSa and y = ±mSb. The other eight are corner arcs of radius ls,
    ''' two per corner, split by the angles in mBeta.
    ''' </summary>
    Private Sub Get_Sektor_ui(Öff As clsSOLRITO_Öffnung, Schnittwinkel As clsSOLRITO_Schnittwinkel, ls As Double)
        Dim XA(), XE, YE As Double
        Dim sng() As clsPoint
        Dim i As Integer
        Dim xx, Beta2 As Double

        ' Index 0 collects the sum and indices 1..12 hold one sector each. All are zeroed, so
        ' sectors that are skipped contribute nothing.
        ReDim XA(12)
        ReDim sng(1)

        For i = 0 To sng.GetUpperBound(0)
            sng(i) = New clsPoint
        Next i


        For i = 0 To 12
            XA(i) = 0
        Next i


        '#######################################################################################
        'Bei SIA ist die Sektorladen von variabler Größe

        Select Case mFall
            ' XE and YE set the spacing of the four corner arc centres, which lie at (±XE/2,
            ' ±YE/2). For fall6/fall7 all four centres meet at the origin, so the arcs form one
            ' circle.
            Case "fall6", "fall7"    'Fall 6 und 7
                XE = 0.0
                YE = 0.0

            Case "fall8"    'Fall 8
                XE = ST.d
                YE = ST.d

            Case "fall10"    'Fall 10
                ' Only the excess of the larger column dimension is kept. Example: d = 0.5 and b =
                ' 0.3 give XE = 0.2 and YE = 0, so the left and right centre pairs sit 0.1 from
                ' the axis.
                If ST.d >= ST.b Then
                    XE = ST.d - ST.b
                    YE = 0.0
                Else
                    XE = 0.0
                    YE = ST.b - ST.d
                End If

            Case "fall11"    'Fall 11
                ' With a slab edge on the left or right, the offset d−b is taken along x.
                ' Otherwise it is taken along y.
                If PL.Rand_Links Or PL.Rand_Rechts Then
                    XE = ST.d - ST.b
                    YE = 0.0
                Else
                    XE = 0.0
                    YE = ST.d - ST.b
                End If

            ' By default the arc centres sit at the column's corners, offset by d and b.
            Case Else
                XE = ST.d
                YE = ST.b
        End Select
        '########################################################################################
        Dim SE, SA As Double
        Dim Beta1 As Double
        ' Sector 1 is the straight right-hand line at x = mSa. Its length inside the cut range is
        ' the difference of the y values where the two cut rays hit it.
        If mSektor(1) Then
            SE = mAlfa_E(1)
            SA = mAlfa_A(1)
            Beta1 = Schnittwinkel.Alpha1
            Beta2 = Schnittwinkel.Alpha2
            If Schnitt_Schnittwinkel(SE, SA, Beta1, Beta2, False, False, 0.0) Then
                'SE unten der Sektor und SA oben (Start bei 0 nach Norden)
                sng(0).X = mSa
                xx = TanGrad(mAlfa_E(1)) * sng(0).X
                ' A ray can only reach the right-hand line when its angle points right, so
                ' otherwise the sector edge is used. Alpha1's hit is capped at the sector's upper
                ' edge.
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, -90.0, 90.0, 270.0, 450.0) Then
                    'Beta 1 lian -90 bis 90 Grad oder größer 270
                    sng(0).Y = TanGrad(Schnittwinkel.Alpha1) * sng(0).X
                    If sng(0).Y > xx Then
                        sng(0).Y = xx
                    End If
                Else
                    sng(0).Y = xx
                End If

                ' Example: mSa = 0.5, Alpha1 = 45 and Alpha2 = 0, with both rays inside the sector
                ' edges, give Y values of 0.5 and 0, so XA(1) = 0.5.
                sng(1).X = sng(0).X
                xx = TanGrad(mAlfa_A(1)) * sng(1).X
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, -90.0, 90.0, 270.0, 450.0) Then
                    'Beta 2 lian -90 bis 90 Grad oder größer 270
                    sng(1).Y = TanGrad(Schnittwinkel.Alpha2) * sng(1).X
                    ' Alpha2's hit is raised to at least the sector's lower edge, so the length
                    ' never extends outside the sector.
                    If sng(1).Y < xx Then
                        sng(1).Y = xx
                    End If
                Else
                    sng(1).Y = xx
                End If

                XA(1) = sng(0).Y - sng(1).Y
            End If
        End If

        ' Top-right corner, first arc: the centre is at (XE/2, YE/2), and Kennung 1 takes the
        ' intersection with the larger x. The arc spans 0..mBeta(1) around its centre, and
        ' AddWinkel 0 keeps Atan results as they are.
        XA(2) = Get_Bogen_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                   mBeta(1), mBeta(1), 0, 1, XE / 2.0,
                                   YE / 2.0, 0, ls)
        ' Top-right corner, second arc: it spans mBeta(1)..90 and opens by 90 − mBeta(1).
        XA(3) = Get_Bogen_delta_ui(3, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                   90 - mBeta(1), 90, mBeta(1), 1, XE / 2.0,
                                   YE / 2.0, 0, ls)

        ' Sector 4 is the straight top line at y = mSb. Its length inside the cut range is the
        ' difference of the x values where the rays hit it.
        If mSektor(4) Then
            SE = mAlfa_E(4)
            SA = mAlfa_A(4)
            Beta1 = Schnittwinkel.Alpha1
            Beta2 = Schnittwinkel.Alpha2

            If Schnitt_Schnittwinkel(SE, SA, Beta1, Beta2, False, False, 0.0) Then
                'SE rechts der Sektor und SA links (Start bei 0 nach Norden)
                sng(0).Y = mSb
                xx = sng(0).Y / TanGrad(mAlfa_E(4))
                ' x is found as y / tan(angle). At exactly 90° the ray is vertical, so x is set to
                ' 0 directly, avoiding a division by the tangent of 90°.
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, 0, 180.0) Then
                    'Schnittwinkel zwischen 0 und 180 Grad
                    If Schnittwinkel.Alpha1 <> 90.0 Then
                        sng(0).X = sng(0).Y / TanGrad(Schnittwinkel.Alpha1)
                    Else
                        sng(0).X = 0.0
                    End If

                    ' The larger cut angle Alpha1 hits further left, so its x is raised to at
                    ' least the sector edge's x. Alpha2's hit is capped at the other edge.
                    If sng(0).X < xx Then
                        sng(0).X = xx
                    End If
                Else
                    sng(0).X = xx
                End If

                sng(1).Y = sng(0).Y
                xx = sng(1).Y / TanGrad(mAlfa_A(4))
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, 0, 180.0) Then
                    'Schnittwinkel zwischen 0 und 180 Grad
                    If Schnittwinkel.Alpha2 <> 90.0 Then
                        sng(1).X = sng(1).Y / TanGrad(Schnittwinkel.Alpha2)
                    Else
                        sng(1).X = 0.0
                    End If

                    If sng(1).X > xx Then
                        sng(1).X = xx
                    End If
                Else
                    sng(1).X = xx
                End If

                XA(4) = sng(1).X - sng(0).X
            End If
        End If

        ' Top-left corner: centres at (−XE/2, YE/2), Kennung 2 takes the intersection with the
        ' smaller x, and AddWinkel 180 maps Atan into the left half.
        XA(5) = Get_Bogen_delta_ui(5, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                   90 - mBeta(2), 180 - mBeta(2), 90, 2,
                                   -XE / 2.0, YE / 2.0, 180, ls)

        XA(6) = Get_Bogen_delta_ui(6, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                   mBeta(2), 180, 180 - mBeta(2), 2,
                                   -XE / 2.0, YE / 2.0, 180, ls)

        ' Sector 7 is the straight left line at x = −mSa. Here Alpha2 gives the upper point,
        ' because angles on the left side grow downward.
        If mSektor(7) Then
            SE = mAlfa_E(7)
            SA = mAlfa_A(7)
            Beta1 = Schnittwinkel.Alpha1
            Beta2 = Schnittwinkel.Alpha2
            If Schnitt_Schnittwinkel(SE, SA, Beta1, Beta2, False, False, 0.0) Then
                'SE unten der Sektor und SA oben (Start bei 0 nach Norden)
                sng(0).X = -mSa
                xx = TanGrad(mAlfa_A(7)) * sng(0).X
                ' A ray reaches the left line only for angles strictly between 90 and 270.
                ' Otherwise the sector edge gives the point.
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, 90.0, 270.0) Then
                    'Beta 2 lian zwischen 90 und 270 Grad
                    sng(0).Y = TanGrad(Schnittwinkel.Alpha2) * sng(0).X
                    If sng(0).Y > xx Then
                        sng(0).Y = xx
                    End If
                Else
                    sng(0).Y = xx
                End If

                sng(1).X = sng(0).X
                xx = TanGrad(mAlfa_E(7)) * sng(1).X
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, 90.0, 270.0) Then
                    'Beta 1 lian zwischen 90 und 270 Grad
                    sng(1).Y = TanGrad(Schnittwinkel.Alpha1) * sng(1).X
                    If sng(1).Y < xx Then
                        sng(1).Y = xx
                    End If
                Else
                    sng(1).Y = xx
                End If

                ' XA(7) is the upper y minus the lower y along the left line, clamped to the
                ' sector edges.
                XA(7) = sng(0).Y - sng(1).Y
            End If
        End If

        ' Bottom-left corner: centres at (−XE/2, −YE/2), using the same root choice and 180° shift
        ' as the top-left arcs.
        XA(8) = Get_Bogen_delta_ui(8, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                   mBeta(3), 180 + mBeta(3), 180, 2, -XE / 2.0,
                                   -YE / 2.0, 180, ls)

        XA(9) = Get_Bogen_delta_ui(9, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                   90 - mBeta(3), 270, 180 + mBeta(3), 2,
                                   -XE / 2.0, -YE / 2.0, 180, ls)

        ' Sector 10 is the straight bottom line at y = −mSb. Angles strictly between 180 and 360
        ' can hit it, and exactly 270 gives x = 0.
        If mSektor(10) Then
            SE = mAlfa_E(10)
            SA = mAlfa_A(10)
            Beta1 = Schnittwinkel.Alpha1
            Beta2 = Schnittwinkel.Alpha2
            If Schnitt_Schnittwinkel(SE, SA, Beta1, Beta2, False, False, 0.0) Then
                'SE unten der Sektor und SA oben (Start bei 0 nach Norden)
                sng(0).Y = -mSb
                xx = sng(0).Y / TanGrad(mAlfa_A(10))
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, 180.0, 360.0) Then
                    'Beta 2 lian zwischen 180 und 360 Grad
                    If Schnittwinkel.Alpha2 <> 270.0 Then
                        sng(0).X = sng(0).Y / TanGrad(Schnittwinkel.Alpha2)
                    Else
                        sng(0).X = 0.0
                    End If

                    If sng(0).X < xx Then
                        sng(0).X = xx
                    End If
                Else
                    sng(0).X = xx
                End If

                sng(1).Y = sng(0).Y
                xx = sng(1).Y / TanGrad(mAlfa_E(10))
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, 180.0, 360.0) Then
                    'Beta 1 lian zwischen 180 und 360 Grad
                    If Schnittwinkel.Alpha1 <> 270.0 Then
                        sng(1).X = sng(1).Y / TanGrad(Schnittwinkel.Alpha1)
                    Else
                        sng(1).X = 0.0
                    End If

                    If sng(1).X > xx Then
                        sng(1).X = xx
                    End If
                Else
                    sng(1).X = xx
                End If

                ' XA(10) is the right-end x minus the left-end x along the bottom line.
                XA(10) = sng(1).X - sng(0).X
            End If
        End If

        ' Bottom-right corner: centres at (XE/2, −YE/2), Kennung 1, and AddWinkel 360 so that
        ' negative Atan results land near the end of the turn.
        XA(11) = Get_Bogen_delta_ui(11, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                    90 - mBeta(4), 360 - mBeta(4), 270, 1,
                                    XE / 2.0, -YE / 2.0, 360, ls)

        XA(12) = Get_Bogen_delta_ui(12, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2,
                                    mBeta(4), 360, 360 - mBeta(4), 1, XE / 2.0,
                                    -YE / 2.0, 360, ls)

        ' The twelve sector lengths are added into XA(0), which becomes the opening's dui.
        For i = 1 To 12
            XA(0) = XA(0) + XA(i)
        Next i

        Öff.dui = XA(0)

    End Sub
#End Region

End Class
