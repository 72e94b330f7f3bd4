' Punching-shear checks for slabs, single foundations and bottom plates, driven by the geometry
' case m_Fall and the slab type m_SlabTyp. The methods read and write shared m_ fields rather than
' passing values, so their order matters: Calculation_VRd_max must run before Get_Is3Stud, and
' Get_VRd_ct_a_Dyn must follow Get_ua_TMP or Get_ua. Results that fail a check either set
' m_ErrorCode or raise OnRequesting dialogs. The answers are recorded in m_IsRepeated (the caller
' should recalculate) or m_SwitchingToHDBZ. Get_erfls_Dyn bisects on m_ls until the dynamic
' criterion holds.
Imports System.Math
Imports SOLRITO.Explicit
Imports SOLRITO.Extensions
Imports SellaVia
Imports SellaVia.Math
Imports SellaVia.Measurement

''' <summary> 
''' ETA
''' </summary>
Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements Contracts.Calculation.IETAResult(Of Contracts.EnumDictionary.PerimeterType, Contracts.EnumDictionary.QdynBasis), Contracts.Calculation.Perimeter.IInnerPerimeterResultETA(Of Contracts.EnumDictionary.PerimeterType), Contracts.Calculation.Perimeter.IOuterPerimeterResultETA(Of Contracts.EnumDictionary.PerimeterType),
                                                Contracts.IAnchorDistanceZoneC

    ''' <summary>
    ''' Applies only to single foundations whose SIGMA_0 was entered by hand. The limit is 1.4 times
    ''' vEd spread over lx*ly: vEd=1000 on an area of 2 gives 700, so an entered 750 fails. Both
    ''' failing branches set error 1411 and return False; only the interactive branch also raises a
    ''' request carrying the limit.
    ''' </summary>
    Protected Function IsSIGMAUpperLimitOK() As Boolean
        If m_SlabTyp.Equals(EnumDictionary.eSlabTyp.SingleFoundation) AndAlso Not (m_IsSigma0Auto) Then
            Dim m_SIGMA_0_UpperLimit As Double = vEd / (lx * ly) * 1.4
            If m_SIGMA_0 > m_SIGMA_0_UpperLimit Then
                If (m_IsDataWritingBack) Then
                    m_ErrorCode = 1411
                    Return False
                Else
                    Dim r1 As New ParameterRequest(Of Contracts.OkRequest)("Sigma0MoreThenVEd_Div_AFund140", Contracts.OkRequest.Ok, New KeyValuePair(Of String, Double)() {New KeyValuePair(Of String, Double)("VEd_Div_AFund140", m_SIGMA_0_UpperLimit)})
                    OnRequesting(r1)
                    m_ErrorCode = 1411
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    'ETA 2.4.2.5b
    Private Function IsVEd_AA_OK() As Boolean

        ' Or evaluates both sides. The check runs only for a single foundation that needs
        ' reinforcement; every other combination passes without touching m_VEd_AA.
        If Not m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Or Not m_Is_As_necessary Then
            Return True
        End If

        With Me
            Dim ueberstand_x As Double
            Dim ueberstand_y As Double
            Dim VRdc_AA_ueberstand_x As Double
            Dim VRdc_AA_ueberstand_y As Double

            ' Case 5 subtracts A from both sides, while cases 1 and 10 use A in x and B in y. Any
            ' other m_Fall throws, so callers must keep this check to these three cases.
            Select Case m_Fall
                Case 1
                    ueberstand_x = (.lx - .A) / 2
                    ueberstand_y = (.ly - .B) / 2
                Case 5
                    ueberstand_x = (.lx - .A) / 2
                    ueberstand_y = (.ly - .A) / 2
                Case 10
                    ueberstand_x = (.lx - .A) / 2
                    ueberstand_y = (.ly - .B) / 2
                Case Else
                    Throw New NotImplementedException
            End Select


            ' Uses the larger overhang. Despite its name, VRdc_AA_ueberstand_x becomes the area of
            ' the strip beyond erf_ls+d, and VRdc_AA_ueberstand_y becomes the section width across
            ' it. Example: lx=ly=2000, A=400, erf_ls=200, d=400 gives an overhang of 800 and an
            ' area of (800-600)*2000=400000.
            If ueberstand_x > ueberstand_y Then
                VRdc_AA_ueberstand_x = (ueberstand_x - (m_erf_ls + m_d)) * .ly
                VRdc_AA_ueberstand_y = .ly
            Else
                VRdc_AA_ueberstand_x = (ueberstand_y - (m_erf_ls + m_d)) * .lx
                VRdc_AA_ueberstand_y = .lx
            End If

            ' Load on that strip is vEd/(lx*ly) times the strip area times BETAfak.
            m_VEd_AA = .BETAfak * .vEd / (.lx * .ly) * VRdc_AA_ueberstand_x

            'ETA_2_4_2_5_B_TM_12.22.1 e4
            Dim vRdc1_min As Double = (m_min_vRd_ct_Factor / m_GAMMA_C) * .kappa ^ 1.5 * Sqrt(m_fck) 'ETA20 min VRd*,ct

            'ETA_2_4_2_5_B_TM_12.22.1 e3c
            Dim VEddynFactor As Double = 1 + Sqrt(200 / m_d)

            ' Resistance is the larger of the two per-area values, each times width*d. With d=200
            ' the size factor is 1+Sqrt(1)=2.
            m_VRdc_AA = Max(0.15 / m_GAMMA_C * VEddynFactor * (.roh_crit * m_fck) ^ (1 / 3) * VRdc_AA_ueberstand_y * m_d,
                                vRdc1_min * VRdc_AA_ueberstand_y * m_d)

            ' If both overhangs lie within erf_ls plus m_DistanceFactor_ua*d, no check is needed:
            ' the load is zeroed and the previous ratio is left as it was. Otherwise the ratio is
            ' stored, and the 1.0001 tolerance lets values just above 1 pass.
            If ueberstand_x <= m_erf_ls + m_DistanceFactor_ua * m_d And ueberstand_y <= m_erf_ls + m_DistanceFactor_ua * m_d Then
                m_VEd_AA = 0
                Return True
            Else
                m_VEd_AA_DIV_VRdc_AA = m_VEd_AA / m_VRdc_AA
                Return m_VEd_AA_DIV_VRdc_AA < 1.0001
            End If
        End With

    End Function

    ''' <summary>
    ''' Perimeter length u0 at the loaded area minus the hole reduction m_du0, plus the enclosed
    ''' area m_ASt_u0. With openings, the geometry action is swapped to the u0 model and run so that
    ''' Get_du0_holes sees the u0 geometry. The normal action and the saved m_PerimeterModel are
    ''' restored afterwards.
    ''' </summary>
    Protected Overridable Sub Calculation_u0_VRd_max()

        Dim tmpPerimeterModel As Perimeter.Contracs.IPerimeterModel = m_PerimeterModel
        If Öffnungen.Count > 0 Then
            CreateGeometryModelAction = AddressOf CreateGeometryModel_u0_VRd_max
            CreateGeometryModelAction?.Invoke()
        End If

        ' A case outside 1..10 leaves u0 at 0 and m_ASt_u0 at its old value.
        m_u0_VRd_max = 0
        Get_du0_holes()

        With Me
            Select Case m_Fall
                Case 1
                    ' Case 1 takes all four sides, cases 2/3/9 three sides and case 4 two sides.
                    ' Example a1=300, b1=400: case 1 gives 1400, case 2 gives 300+800=1100 before
                    ' m_du0.
                    m_u0_VRd_max = 2 * (.a1 + .b1) - m_du0
                    m_ASt_u0 = .a1 * .b1
                Case 2
                    m_u0_VRd_max = .a1 + 2 * .b1 - m_du0
                    m_ASt_u0 = .a1 * .b1
                Case 3
                    m_u0_VRd_max = .b1 + 2 * .a1 - m_du0
                    m_ASt_u0 = .a1 * .b1
                Case 4
                    m_u0_VRd_max = .b1 + .a1 - m_du0
                    m_ASt_u0 = .a1 * .b1
                Case 5
                    ' Circle length is capped at 12*m_dm_crit: A=400 gives 1256.6, which a cap of
                    ' 1200 (dm_crit=100) replaces. The area is taken from a1, not A.
                    m_u0_VRd_max = System.Math.Min(PI * .A - m_du0 - 0, 12 * m_dm_crit)
                    m_ASt_u0 = PI / 4 * .a1 ^ 2
                Case 6
                    ' Cases 6 and 7 replace the circle by a square of equal area with side about
                    ' 0.886*A. Case 6 counts three sides, case 7 two.
                    Dim da1 As Double = Sqrt(PI / 4 * .A ^ 2)
                    m_u0_VRd_max = da1 + 2 * da1 - m_du0
                    m_ASt_u0 = da1 ^ 2
                Case 7
                    Dim da1 As Double = Sqrt(PI / 4 * .A ^ 2)
                    m_u0_VRd_max = (da1 + da1) - m_du0
                    m_ASt_u0 = da1 ^ 2
                Case 8
                    m_u0_VRd_max = 2 * .A - m_du0
                    m_ASt_u0 = ((.A) ^ 2 - (.A - .B) ^ 2)
                Case 9
                    m_u0_VRd_max = .a1 + 2 * .b1 - m_du0
                    m_ASt_u0 = .a1 * .b1
                Case 10
                    ' Two half circles on the shorter side plus two straight lengths. Example
                    ' a1=600, b1=300: 300*PI+600 = about 1542.5 before m_du0.
                    If (.A >= .B) Then
                        m_u0_VRd_max = .b1 * PI + 2 * (.a1 - .b1) - m_du0
                        m_ASt_u0 = PI * (.b1 / 2) ^ 2 + (.a1 - .b1) * .b1
                    Else
                        m_u0_VRd_max = .a1 * PI + 2 * (.b1 - .a1) - m_du0
                        m_ASt_u0 = PI * (.a1 / 2) ^ 2 + (.b1 - .a1) * .a1
                    End If
            End Select
        End With

        ' Restoring here keeps later perimeter work on the normal model; without it the u0 model
        ' would leak into ucrit calculations.
        If Öffnungen.Count > 0 Then
            CreateGeometryModelAction = AddressOf CreateGeometryModel
            m_PerimeterModel = tmpPerimeterModel
        End If

    End Sub

    ''' <summary>
    ''' Prefactor 1.96 for slabs and 1.5 for foundations and bottom plates; DIN4149 lowers both
    ''' to 1.4. Other slab types leave m_VRd_max_HDB unchanged.
    ''' </summary>
    Protected Overridable Sub Calculation_VRd_max()

        With Me
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                    m_VRdMaxPreFactor = 1.96
                    If .DIN4149 Then
                        m_VRdMaxPreFactor = 1.4
                    End If
                    m_VRd_max_HDB = m_VRdMaxPreFactor * m_VRdc_VRdMax_m * .ucrit

                Case EnumDictionary.eSlabTyp.SingleFoundation
                    m_VRdMaxPreFactor = 1.5
                    If .DIN4149 Then
                        m_VRdMaxPreFactor = 1.4
                    End If
                    Dim vmin_Factor As Double = 1
                    If DesignCode = "ETAD" AndAlso ShearSlenderness > 2 Then vmin_Factor = 1.2
                    If .IsSigma0Auto Then
                        ' With automatic SIGMA_0, soil relief is applied by dividing by (1 -
                        ' Acrit/(lx*ly)). With an entered SIGMA_0, Acrit*SIGMA_0*BETAfak is added
                        ' instead. The 1.2 factor applies only under ETAD with shear slenderness
                        ' above 2.
                        m_VRd_max_HDB = m_VRdMaxPreFactor * System.Math.Max(vmin_Factor * vRdc1_m2, vmin_m2) * .ucrit * m_d / (1 - .Acrit / (.lx * .ly))
                    Else
                        m_VRd_max_HDB = m_VRdMaxPreFactor * System.Math.Max(vmin_Factor * vRdc1_m2, vmin_m2) * .ucrit * m_d + .Acrit * m_SIGMA_0 * .BETAfak
                    End If
                Case EnumDictionary.eSlabTyp.BottomPlate
                    m_VRdMaxPreFactor = 1.5
                    If .DIN4149 Then
                        m_VRdMaxPreFactor = 1.4
                    End If
                    Dim vmin_Factor As Double = 1
                    ' For bottom plates the 1.2 factor applies under ETAD regardless of
                    ' slenderness. The soil term is reduced by m_SIGMA_0_RedFactor only when soil
                    ' pressure is not iterated.
                    If DesignCode = "ETAD" Then vmin_Factor = 1.2
                    If Not (m_IsSoilPressureIterative) Then
                        m_VRd_max_HDB = m_VRdMaxPreFactor * System.Math.Max(vmin_Factor * vRdc1_m2, vmin_m2) * .ucrit * m_d + m_SIGMA_0_RedFactor * .Acrit * m_SIGMA_0 * .BETAfak
                    Else
                        m_VRd_max_HDB = m_VRdMaxPreFactor * System.Math.Max(vmin_Factor * vRdc1_m2, vmin_m2) * .ucrit * m_d + .Acrit * m_SIGMA_0 * .BETAfak
                    End If
            End Select

        End With

        ' Per-length value derived from the total. A slab type outside these cases keeps the
        ' previous m_VRd_max_HDB.
        m_vRd_max_m = m_VRd_max_HDB / m_ucrit
    End Sub

    ''' <summary>
    ''' Resistance at the u0 perimeter. ETAD takes m_VRd_ct directly and skips the u0 geometry
    ''' entirely.
    ''' </summary>
    Private Sub Calculation_VRd_max_u0()

        ' BEmessung ETAD
        If DesignCode = "ETAD" Then
            m_VRd_max_u0 = m_VRd_ct
            Exit Sub
        End If

        Calculation_u0_VRd_max()

        With Me
            ' Strength reduction: fck=30 gives 0.6*(1-0.12)=0.528.
            Dim red_f_ck As Double = 0.6 * (1 - m_fck / 250)
            If .SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation And
                .IsSigma0Auto Then

                ' Same soil handling as in Calculation_VRd_max: divide by the free area share for
                ' an automatic SIGMA_0 on single foundations, otherwise add
                ' ASt_u0*SIGMA_0*BETAfak.
                m_VRd_max_u0 = 0.4 * red_f_ck * m_fcd * m_u0_VRd_max * m_dm_crit / (1 - m_ASt_u0 / (.lx * .ly))
            Else
                m_VRd_max_u0 = 0.4 * red_f_ck * m_fcd * m_u0_VRd_max * m_dm_crit + m_ASt_u0 * .SIGMA_0 * .BETAfak
            End If
        End With

    End Sub

    ''' <summary>
    ''' ASt is an equivalent column size. Rectangles use 1.13*Sqrt(A*B), so 300x400 gives about 391.
    ''' Round cases use A, and case 8 uses 1.13*A. Three studs are set only when d&gt;500,
    ''' size&lt;500 and load above 85 % of m_VRd_max_HDB, so Calculation_VRd_max must have run. A
    ''' case outside 1..10 leaves ASt at 0.
    ''' </summary>
    Protected Overrides Sub Get_Is3Stud()
        With Me
            Dim ASt As Double
            Select Case m_Fall
                Case 1, 2, 3, 4,
                     9, 10
                    ASt = 1.13 * Sqrt(.A * .B)

                Case 5, 6, 7

                    ASt = .A
                Case 8
                    ' Quadrat
                    ASt = 1.13 * Sqrt(.A * .A)

            End Select

            If m_d > 500 And
                ASt < 500 And
                m_VEd_BetaFak > 0.85 * m_VRd_max_HDB Then
                m_Is3Stud = True
            Else
                m_Is3Stud = False
            End If

            ' Foundations and bottom plates never use the three-stud layout, whatever the test
            ' above gave.
            If .SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or .SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then m_Is3Stud = False
        End With
    End Sub

    ' Bestimmt die MaXimale und Minimale Länge eines Perimeters NICHT für u0
    Public Overrides Function GetInnerPerimeterType() As Contracts.EnumDictionary.PerimeterType
        With Me


            Dim PerimID As String = m_PerimeterID

            ' Distance of the perimeter from the loaded area: ucrit_fac*d for inner perimeters, ls
            ' + m_DistanceFactor_ua*d for "ua".
            Dim ucrit_TMP As Double = m_ucrit_fac * m_d
            If PerimID = "ua" Then
                ucrit_TMP = m_ls + m_DistanceFactor_ua * m_d
            End If

            Select Case m_Fall
                Case 1, 5, 10
                    ' These cases have a single shape, so no lengths are compared.
                    m_TempPerimeterType = 0
                Case 2
                    ' Each variant is written into the PerimeterService entry under the same ID
                    ' and its net length read back in mm. The entry is left holding the last
                    ' variant built, not necessarily the chosen one.
                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 1)
                    Dim PerimTMP1 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 2)
                    Dim PerimTMP2 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    ' Strict comparison: on equal lengths the later variant's code (1) wins.
                    If PerimTMP1 < PerimTMP2 Then
                        m_TempPerimeterType = 0
                    Else
                        m_TempPerimeterType = 1
                    End If

                Case 3
                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 1)
                    Dim PerimTMP1 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 3)
                    Dim PerimTMP2 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    If PerimTMP1 < PerimTMP2 Then
                        m_TempPerimeterType = 0
                    Else
                        m_TempPerimeterType = 1
                    End If

                Case 4
                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 1)
                    Dim PerimTMP1 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 2)
                    Dim PerimTMP2 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 3)
                    Dim PerimTMP3 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 4)
                    Dim PerimTMP4 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    ' The shortest of four variants is chosen, with codes 0/3/5/8 for variants
                    ' 1..4. Ties fall through to the later variant.
                    If PerimTMP1 < PerimTMP2 And PerimTMP1 < PerimTMP3 And PerimTMP1 < PerimTMP4 Then
                        m_TempPerimeterType = 0
                    ElseIf PerimTMP2 < PerimTMP3 And PerimTMP2 < PerimTMP4 Then
                        m_TempPerimeterType = 3
                    ElseIf PerimTMP3 < PerimTMP4 Then
                        m_TempPerimeterType = 5
                    Else
                        m_TempPerimeterType = 8
                    End If

                Case 6
                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 5)
                    Dim PerimTMP5 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    ' The second variant depends on the edge flags of PL: 62 when the upper or
                    ' lower edge is set, otherwise 63.
                    If PL.Rand_Oben Or PL.Rand_Unten Then
                        PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 62)
                    Else
                        PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 63)
                    End If
                    Dim PerimTMP6 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    If PerimTMP5 < PerimTMP6 Then
                        m_TempPerimeterType = 0
                    Else
                        m_TempPerimeterType = 1
                    End If

                Case 7
                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 5)
                    Dim PerimTMP5 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 62)
                    Dim PerimTMP6 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 63)
                    Dim PerimTMP7 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    PerimeterCalculation.SetUiPerimeter(PerimID, ucrit_TMP, 7)
                    Dim PerimTMP8 As Double = PerimeterService.Item(PerimID).Net.length(SellaVia.Measurement.Linear.mm)

                    If PerimTMP5 < PerimTMP6 And PerimTMP5 < PerimTMP7 And PerimTMP5 < PerimTMP8 Then
                        m_TempPerimeterType = 0
                    ElseIf PerimTMP6 < PerimTMP7 And PerimTMP6 < PerimTMP8 Then
                        m_TempPerimeterType = 3
                    ElseIf PerimTMP7 < PerimTMP8 Then
                        m_TempPerimeterType = 5
                    Else
                        m_TempPerimeterType = 8
                    End If
                Case 8
                    m_TempPerimeterType = 16
                Case 9
                    m_TempPerimeterType = 32
            End Select

            ' The same routine serves both roles; the ID decides whether the outer or the inner
            ' type is updated. A case outside 1..10 returns whatever m_TempPerimeterType held
            ' before.
            If PerimID = "ua" Then
                m_OuterPerimeterType = m_TempPerimeterType
            Else
                m_InnerPerimeterType = m_TempPerimeterType
            End If

            Return m_TempPerimeterType

        End With
    End Function

    Protected Overrides Sub GetMinRohM()

        Dim minRohx As Double
        Dim minRohy As Double
        Dim f_ETAD As Double

        ' Share factors per case string. An unlisted string leaves both at 0, giving a minimum
        ' ratio of 0.
        Select Case ST.Fall
            Case "fall1", "fall5", "fall10"
                minRohx = 1 / 8
                minRohy = 1 / 8
            Case "fall2"
                minRohx = 1 / 4
                minRohy = 1 / 8
            Case "fall3"
                minRohx = 1 / 8
                minRohy = 1 / 4
            Case "fall4"
                minRohx = 1 / 2
                minRohy = 1 / 2
            Case "fall6"
                minRohx = 1 / 4
                minRohy = 1 / 8
            Case "fall7"
                minRohx = 1 / 2
                minRohy = 1 / 2
            Case "fall8"
                minRohx = 1 / 8
                minRohy = 1 / 8
            Case "fall9"
                minRohx = 1 / 4
                minRohy = 1 / 8
            Case "fall11"
                minRohx = 1 / 4
                minRohy = 1 / 8
        End Select

        ' The load is reduced by the soil reaction under ST.a*100: subtracted via SIGMA_0, or
        ' proportionally to lx*ly when SIGMA_0 is automatic.
        f_ETAD = m_VEd
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.BottomPlate
                f_ETAD = m_VEd - ST.a * 100.0 * m_SIGMA_0
            Case EnumDictionary.eSlabTyp.SingleFoundation
                If IsSigma0Auto Then
                    f_ETAD = m_VEd * (1 - ST.a * 100 / (m_lx * m_ly))
                Else
                    f_ETAD = m_VEd - ST.a * 100.0 * m_SIGMA_0
                End If
            Case Else
                f_ETAD = m_VEd
        End Select

        ' Percentage rounded up to two decimals. Example: 1/8, f_ETAD=500000, d=200 gives
        ' 62500*1.15/18000000*100 = 0.3993, rounded up to 0.40. The combined value is the
        ' geometric mean of x and y.
        m_min_roh_Mx = MathPlus.RoundUp(minRohx * f_ETAD * 1.15 / (450 * m_d ^ 2) * 100.0, 2)
        m_min_roh_My = MathPlus.RoundUp(minRohy * f_ETAD * 1.15 / (450 * m_d ^ 2) * 100.0, 2)

        m_min_roh_M = System.Math.Sqrt(m_min_roh_Mx * m_min_roh_My)

    End Sub

    ''' <summary>
    ''' NA9.3.1.1 Mindestbewehrung gegen Durchstanzen in ETA 08/0077
    ''' </summary>
    Protected Overridable Function RohGreaterEqualMinRoh_NA9_3_1_1() As Boolean
        ' ETAD skips this minimum entirely.
        If m_DesignCode.Equals("ETAD") Then
            Return True
        End If


        Dim minRoh As Double = MinRho_NA9_3_1_1
        Dim eps As Double = 0.0001

        ' Fails only when the shared error flag is on and minRoh exceeds m_roh or m_roh_crit by
        ' more than eps. Being above max_roh sets error 100 before any dialog.
        If Ec2FraCalculation.RohGreaterEqualMinRohIsError And (minRoh > m_roh + eps Or minRoh > m_roh_crit + eps) Then
            If minRoh > max_roh Then
                m_ErrorCode = 100
            End If
            ' Without dialogs the check fails with error 100.
            If Not (m_ShowMessage) Or m_IsDataWritingBack Then
                m_ErrorCode = 100
                Return False
            ElseIf minRoh <= max_roh Then
                ' Any answer except Cancel marks the calculation for repetition; both paths still
                ' return False.
                Dim options As Contracts.IOptionsRequest = GetReinforcementRationOptionsRequest("MinRoh_NA9_3_1_1", minRoh, minRoh, minRoh, max_roh)
                OnRequesting(options)
                If Not options.Answer.ID = "Cancel" Then
                    m_IsRepeated = True
                    Return False
                Else
                    m_ErrorCode = 100
                    Return False
                End If
            Else
                ' minRoh cannot be reached within max_roh, so only an information request with the
                ' ratios is raised.
                Dim r1 As New ParameterRequest(Of Contracts.YesNoRequest)("RohGreaterEqualMinRoh", Contracts.YesNoRequest.Unknown)
                r1.Params.Add("min_roh_Mx", m_min_roh_Mx)
                r1.Params.Add("min_roh_My", m_min_roh_My)
                r1.Params.Add("min_roh_M", minRoh)
                r1.Params.Add("max_roh_M", max_roh)
                OnRequesting(r1)
                Return False
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns True only when dialogs are allowed, the required ratio fits within max_roh, and the
    ''' user picks an option other than Cancel or SwitchToHDBZ.
    ''' </summary>
    Protected Overrides Function VEdGreaterVRdmaxIncreaseRohRequest() As Boolean
        If Not (m_ShowMessage) Or m_IsDataWritingBack Then
            Return False
        ElseIf m_erf_roh <= max_roh Then

            Dim options As Contracts.IOptionsRequest = GetReinforcementRationOptionsRequest("VEdGreaterVRdmax", m_erf_roh, m_erf_roh, m_erf_roh, max_roh)
            ' AndAlso binds tighter than Or: the switch option is offered to bottom plates and
            ' foundations when the plus service is enabled, or when m_Fall is not 4, 7, 8 or 9.
            If (PlusService IsNot Nothing AndAlso PlusService.Enabled Or
                Not m_Fall = 4 And Not m_Fall = 7 And Not m_Fall = 8 And Not m_Fall = 9) AndAlso
                (SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) Then
                options.Options.Add(New RequestOption("SwitchToHDBZ", True))
            End If

            OnRequesting(options)

            ' Overwritten on every request, so a later non-switch answer clears an earlier switch.
            m_SwitchingToHDBZ = options.Answer.ID = "SwitchToHDBZ"
            If Not options.Answer.ID = "Cancel" And
                Not options.Answer.ID = "SwitchToHDBZ" Then
                m_IsRepeated = True
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the user answers No to an offered switch. Yes and other answers
    ''' return False after setting the relevant flag.
    ''' </summary>
    Private Function VEdGreaterVRdmaxError() As Boolean

        ' Nothing is shown when dialogs are off or a switch to HDBZ was already chosen.
        If Not (m_ShowMessage) Or
            m_IsDataWritingBack Or
            m_SwitchingToHDBZ Then

            Return False
        End If

        If (SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) And
            IsItPossibleToSwitchToHDBZ Then

            Dim r1 As New ParameterRequest(Of Contracts.YesNoRequest)("VEdGreaterVRdmaxSwitchToHDBZ", Contracts.YesNoRequest.Unknown)
            OnRequesting(r1)

            Select Case r1.Answer
                Case Contracts.YesNoRequest.Yes
                    ' A switch replaces repetition, so m_IsRepeated is cleared.
                    m_SwitchingToHDBZ = True
                    m_IsRepeated = False
                    Return False
                Case Contracts.YesNoRequest.No
                    Return True
                Case Else
                    Return False
            End Select

        End If
        If IsItPossibleToSwitchToSteelShearHead Then
            Dim r1 As New ParameterRequest(Of Contracts.YesNoRequest)("VEdGreaterVRdmaxSwitchToSteelShearHead", Contracts.YesNoRequest.Unknown)
            OnRequesting(r1)
            Select Case r1.Answer
                Case Contracts.YesNoRequest.Yes
                    m_IsRepeated = True
                    Return False
                Case Contracts.YesNoRequest.No
                    Return True
                Case Else
                    Return False
            End Select
        End If

        ' No alternative is available, so only a plain error message is shown.
        OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))

        Return False
    End Function

    'Quick and dirty 22.1. V9
    Protected Overrides Function Get_erfls_Dyn() As Boolean

        Dim m_lsDyn_OK As Boolean = True

        ' Starts at ls=0: if the dynamic criterion already holds, no extra length is needed.
        m_ls = 0
        m_lsDyn = m_ls

        ' u_A bestimmen
        Get_ua_TMP()
        Get_VRd_ct_a_Dyn()

        ' Criterion: Beta*VEddynMax/VRd must not exceed min(0.9, 0.5+0.45*Beta*VEddynMin/VRd). A
        ' minimum ratio of 0.6 gives a limit of 0.77.
        If m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn <= System.Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn) Then
            PlusRTF.OutText("ls,dyn = " & Format(m_lsDyn, "0.00") & " mm")

            m_erf_ua_Dyn = m_ua_HDB
        Else
            ' Tries the largest allowed ls, Maxls_n_x_dm*d. If even that fails, error 1020 is set
            ' and the method returns False.
            m_ls = Maxls_n_x_dm * m_d
            m_lsDyn = m_ls
            Get_ua_TMP()
            Get_VRd_ct_a_Dyn()
            If m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn > System.Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn) Then
                m_erf_ua_Dyn = m_ua_HDB
                m_lsDyn_OK = False

                m_ErrorCode = 1020
                If (m_ShowMessage And Not m_IsDataWritingBack) Then
                    OnRequesting(New ParameterRequest(Of Contracts.OkRequest)("lsGreaterMaxls", Contracts.OkRequest.Ok,
                                                      New KeyValuePair(Of String, Double)() {
                                                      New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)}))
                End If
            Else
                ' Bisection between lsOld (failing) and eps (passing, despite the name) until they
                ' are within 0.01 mm. With d=200 and Maxls_n_x_dm=2, the first trial is 200. Each
                ' step rebuilds ua and resistance before testing.
                Dim lsOld As Double = 0.0
                Dim eps As Double = Maxls_n_x_dm * m_d
                m_ls = ((eps - lsOld) / 2 + lsOld)
                While (System.Math.Abs(eps - lsOld) > 0.01)

                    Get_ua_TMP()
                    Get_VRd_ct_a_Dyn()

                    If m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn < System.Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn) Then
                        eps = m_ls
                        m_ls = m_ls - ((m_ls - lsOld) / 2)
                    Else
                        lsOld = m_ls
                        m_ls = ((eps - m_ls) / 2 + m_ls)
                    End If
                End While

                ' The final ua is built by Get_ua instead of the temporary variant, so the stored
                ' m_ua_HDB matches the converged ls.
                Get_ua()
                m_lsDyn = m_ls
                m_erf_ua_Dyn = m_ua_HDB
                PlusRTF.OutText("ls,dyn = " & Format(m_lsDyn, "0.00") & " mm")
            End If

        End If

        Return m_lsDyn_OK

    End Function

    ''' <summary>
    ''' Must run after Get_ua_TMP or Get_ua, because VRd_ct_a_Dyn is built from the current
    ''' m_ua_HDB.
    ''' </summary>
    Private Sub Get_VRd_ct_a_Dyn()

        Select Case m_Basis_dyn
            Case Contracts.EnumDictionary.QdynBasis.ZUL 'ALPHA_VERS_STRANG für ls <= 0,15*d
                Select Case m_Fall
                    Case 4, 7
                        ' Reduction 1.17*Beta_dynFak/(1+k*ls/d), at least 1, where k is 0.2 for
                        ' cases 4 and 7 and 0.15 otherwise. Example Beta_dynFak=1.2, ls=d:
                        ' 1.404/1.15 = about 1.221. A basis outside these three leaves
                        ' m_Beta_dynRed unchanged.
                        m_Beta_dynRed = System.Math.Max(1.17 * m_Beta_dynFak / (1 + 0.2 * m_ls / m_d), 1)
                    Case Else
                        m_Beta_dynRed = System.Math.Max(1.17 * m_Beta_dynFak / (1 + 0.15 * m_ls / m_d), 1)
                End Select
            Case Contracts.EnumDictionary.QdynBasis.Value10 'Kommt derzeit nicht vor.
                m_Beta_dynRed = System.Math.Max(m_Beta_dynFak / (1 + 0.1 * m_ls / m_d), 1.1)
            Case Contracts.EnumDictionary.QdynBasis.DIN_1045_1
                m_Beta_dynRed = m_Beta_dynFak
        End Select

        ' Per-length resistance times the current ua length.
        m_VRd_ct_a_Dyn = m_vRd_ct_m_a * m_ua_HDB

    End Sub

End Class
