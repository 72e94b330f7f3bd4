' Supplies the depth variants and the later steps of the calculation. Get_dm maps each edm key to
' a depth, and that choice follows m_WithSteelShearHead. Get_erflw_HDB bisects the required length
' m_ls by driving Get_ua and Get_VRd_a, leaving m_ls, m_ua, m_ke_red and slot 2 at the last trial.
' The remaining members build the steel shear head type string, emergency reinforcement and cost,
' check openings, detect blade columns, set distance limits and write the depth report. Get_vorhua
' evaluates the provided length, then restores m_ls and recomputes m_ua.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports SOLRITO.Contracts.Calculation

Namespace HDB974

#Region "Get dm Without Steel Shear Head Index"
    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)

        ''' <summary>
        ''' Without a steel shear head, keys dm_1 to dm_4 add the penetration depth back to m_d or
        ''' m_dm_red, and every other key returns m_d. m_d 190, m_dm_red 160 and depth 20 give 210
        ''' for dm_1 and 180 for dm_3. With a head, Get_dm_WithSteelShearHead decides.
        ''' </summary>
        Private Function Get_dm(ByVal Key As edm) As Double

            If m_WithSteelShearHead Then
                Return Get_dm_WithSteelShearHead(Key)

            Else

                Select Case Key
                    Case edm.dm_1_kr
                        Return m_d + m_hA_PenetrationDepth

                    Case edm.dm_2_zulElemabst_Aussen
                        Return m_dm_red + m_hA_PenetrationDepth

                    Case edm.dm_3_ua
                        Return m_dm_red + m_hA_PenetrationDepth

                    Case edm.dm_4_Vrda
                        Return m_dm_red + m_hA_PenetrationDepth

                    Case Else
                        Return m_d
                End Select

            End If
        End Function
    End Class
#End Region


#Region "Get dm With Steel Shear Head Index"

    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)

        ''' <summary>
        ''' Maps each key to m_d, m_dm_red or m_dmX. A key without a Case returns 0, the default
        ''' value of a Double function, so every key a caller passes needs an entry here.
        ''' </summary>
        Private Function Get_dm_WithSteelShearHead(ByVal Key As edm) As Double

            Select Case Key

                Case edm.dm_1_kr
                    Return m_d

                Case edm.dm_2_zulElemabst_Aussen
                    Return m_dm_red

                Case edm.dm_3_ua
                    Return m_dm_red

                Case edm.dm_4_Vrda
                    Return m_dm_red

                Case edm.dm_5_ucrit
                    ' The control perimeter, resistance, blade and inner spacing keys use m_dmX =
                    ' m_d − m_cSSH. DoCalculation clears it to 0 at each run and then sets it.
                    Return m_dmX

                Case edm.dm_6_VRd
                    Return m_dmX

                Case edm.dm_7_VRdeff
                    Return m_dmX

                Case edm.dm_8_VRd_max
                    Return m_dmX

                Case edm.dm_9_maxVRd_max
                    Return m_dmX

                Case edm.dm_10_kr_ucrit
                    Return m_dmX

                Case edm.dm_11_kr_VRdmax
                    Return m_dmX

                Case edm.dm_12_nue
                    Return m_d

                Case edm.dm_13_15Proz
                    Return m_d

                Case edm.dm_14_AnchorCount
                    Return m_d

                Case edm.dm_15_BladeColumn
                    Return m_dmX

                Case edm.dm_16_minOmega
                    Return m_d

                Case edm.dm_17_maxOmega
                    Return m_d

                Case edm.dm_18_zulElemabst
                    Return m_dmX

                Case edm.dm_20_ke_red
                    Return m_d

                Case edm.dm_21_mRd
                    Return m_d

                Case edm.dm_22_lx
                    Return m_d

                Case edm.dm_23_krmin
                    Return m_d

                Case edm.dm_24_mRd_gr_maxmRd
                    Return m_d

                Case edm.dm_25_roh
                    Return m_d

                Case edm.dm_26_radial_Anchor_Distance
                    Return m_d

            End Select
        End Function

    End Class
#End Region

#Region "Get_erflw_HDB HDB_DL Index"
    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)

        ''' <summary>
        ''' Erforderliche Länge HDB 2er/3er
        ''' </summary>
        ''' <remarks></remarks>
        Private Function Get_erflw_HDB() As Boolean

            ' m_ke_red starts at m_ke, and Get_VRd_a may change it per trial length. The first
            ' check uses the largest length Maxls_n_x_dm * m_d. If the outer resistance there
            ' still falls below m_VEd / m_ke_red, no length is enough: code 1020 is set and False
            ' is returned.
            m_ke_red = m_ke
            Get_erflw_HDB = True
            m_ls = Maxls_n_x_dm * m_d
            Get_ua()
            Get_VRd_a()

            If m_VEd / m_ke_red > m_VRd(2) Then
                Get_erflw_HDB = False
                m_ErrorCode = 1020
                If m_IsDataWritingBack = False Then
                    OnRequesting(New ParameterRequest(Of OkRequest)("lsGreaterMaxls", OkRequest.Ok, {New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)}))

                End If

                Reporting.WriteLine(String.Format("{0} = {1}", "m_ke_red", m_ke_red))
                Exit Function
            End If

            ' Bisection on m_ls between 0 and the maximum until the bracket is within 0.01. A
            ' resistance above the load shrinks the length, otherwise it grows; a maximum of 800
            ' starts at 400. The function returns True with m_ls at the last trial.
            Dim LevelMin As Double = 0
            Dim LevelMax As Double = Maxls_n_x_dm * m_d
            m_ls = (LevelMax - LevelMin) / 2 + LevelMin
            While Math.Abs(LevelMax - LevelMin) > 0.01
                Get_ua()

                Get_VRd_a()

                If m_VEd / m_ke_red < m_VRd(2) Then
                    LevelMax = m_ls
                    m_ls = m_ls - (m_ls - LevelMin) / 2


                Else
                    LevelMin = m_ls
                    m_ls = (LevelMax - m_ls) / 2 + m_ls
                End If

            End While

        End Function


        Private Sub Get_VRd_a()
            Get_VRd_a(EnumDictionary.eSIA262_Value.e_ua)
        End Sub

        ''' <summary>
        ''' For LEF_SIA_43627, m_ke_red is m_ke for m_Fall 1, 5 and 10 and 1 otherwise. For
        ''' LEF_Cal_ZUL and LEF_SIA_ke with HDB it grows with m_ls, by 0.2 for cases 4, 7 and 8 and
        ''' by 0.15 for the rest, capped at 1: m_ke 0.8, m_ls 300 and dm 200 give 0.98. Other
        ''' sources keep it.
        ''' </summary>
        Private Sub Get_VRd_a(ByVal Index As EnumDictionary.eSIA262_Value)
            Select Case m_ke_From
                Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_43627
                    Select Case m_Fall
                        Case 1, 5, 10
                            m_ke_red = m_ke
                        Case 4, 7, 8
                            m_ke_red = 1
                        Case Else
                            m_ke_red = 1
                    End Select

                Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL, EnumDictionary.eLEF_InputCalculation.LEF_SIA_ke
                    If m_WithHDB Then
                        Select Case m_Fall
                            Case 1, 5, 10 ' ke = 1 fix

                            Case 4, 7, 8
                                m_ke_red = System.Math.Min((1 + 0.2 * m_ls / (Get_dm(edm.dm_20_ke_red))) * m_ke, 1) 'Formelbunden
                            Case Else
                                m_ke_red = System.Math.Min((1 + 0.15 * m_ls / (Get_dm(edm.dm_20_ke_red))) * m_ke, 1) 'Formelbunden
                        End Select

                    End If
            End Select
            ' A GetSIA call with n = 1 on m_ua at dm_4_Vrda, so Get_ua must run first.
            Call Get_VRd(True, Index, 1, m_ua, Get_dm(edm.dm_4_Vrda))
        End Sub

    End Class

#End Region

#Region "Get_erflw_HDB_complete Index"

    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)
        ''' <summary>
        ''' Spacings are 1.5 * m_dA (40 for m_dA 25), two of 0.5 * dm, then 0.75 * dm per further
        ''' stud, with dm = m_d − m_cSSH, plus m_lu = 75. m_dA 14, dm 180 and 5 studs give 21, 90,
        ''' 90, 135, 135 and a total of 546, matching m_lel1 = 21 + 450 + 75.
        ''' </summary>
        Private Sub Get_Typ_Name_complete_SteelShearHead()
            Dim Liste(12) As Double
            m_lu = 75
            m_typ = "HDB-" & m_dA & "/"
            m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            Dim dm As Double
            dm = Get_dm(edm.dm_26_radial_Anchor_Distance) - m_cSSH
            Dim j As Integer
            ' Liste holds indices 1 to 12 and is filled up to m_nStud, so m_nStud must stay at
            ' most 12. DoCalculation stops above m_max_nStud = 8.
            For j = 1 To 12
                Liste(j) = 0
            Next
            If Elementteilung = 1 Then
                m_lel1 = System.Math.Round(((m_nStud - 3) * 0.75 + 1) * dm)
                Liste(1) = System.Math.Round(m_dA * 1.5)
                Select Case m_dA
                    Case 25
                        Liste(1) = 40
                    Case Else
                        Liste(1) = System.Math.Round(m_dA * 1.5)
                End Select
                m_lel1 = Liste(1) + m_lel1 + m_lu
                Liste(2) = System.Math.Round(0.5 * dm)
                Liste(3) = Liste(2)
                For j = 4 To m_nStud
                    Liste(j) = System.Math.Round(0.75 * dm)
                Next
                m_l1 = Liste(1)
                m_l2 = Liste(2)
                m_l3 = Liste(3)
                m_l4 = Liste(4)
                m_l5 = Liste(5)
                m_l6 = Liste(6)
                m_l7 = Liste(7)
                m_l8 = Liste(8)
                m_l9 = Liste(9)
                m_l10 = Liste(10)
                m_l11 = Liste(11)
                m_l12 = Liste(12)
                Dim Summe As Double ' m_lu
                Summe = m_lu
                For j = 1 To 12
                    Summe = Summe + Liste(j)
                Next

                ' Only Elementteilung 1 writes the spacings; otherwise the string gets just the
                ' end length and m_lel1 keeps its earlier value.
                m_typinnen = m_typinnen & Summe & "-SP (" & m_l1 & "/" & m_l2 & "/" & m_l3
                If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & (m_nStud - 3) & "x" & m_l4
            End If
            m_typinnen = m_typinnen & "/" & m_lu & ")"
            ' Removes every "1x", so a single further stud prints as "/135" rather than "/1x135".
            m_typinnen = Replace(m_typinnen, "1x", "", 1)
            ' HDB_F adds m_lu once more before the length is stored in m_l.
            If HDBArt = EnumDictionary.eHDBArt.HDB_F Then
                m_lel1 = m_lel1 + m_lu
            End If
            m_l = m_lel1

        End Sub

    End Class
#End Region

#Region "GetAsEmergency Index"

    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)


        ''' <summary>
        ''' m_maxdsAsEmergency is 0.08 * m_d rounded down to the next listed size from 10 to 40: m_d
        ''' 300 gives 24, hence 22. Below 10 the raw value stays, for example 8 for m_d 100.
        ''' </summary>
        Private Sub GetAsEmergency()
            m_AsEmergency = (1.5 * m_VEd) / (1.4 * m_fsd)    'Querkraftvälze bei ausgefallenem Bügel 
            Dim m As Double

            m = 0.08 * m_d
            If m >= 40 Then
                m_maxdsAsEmergency = 40
            ElseIf m >= 34 Then
                m_maxdsAsEmergency = 34
            ElseIf m >= 30 Then
                m_maxdsAsEmergency = 30
            ElseIf m >= 26 Then
                m_maxdsAsEmergency = 26
            ElseIf m >= 22 Then
                m_maxdsAsEmergency = 22
            ElseIf m >= 20 Then
                m_maxdsAsEmergency = 20
            ElseIf m >= 18 Then
                m_maxdsAsEmergency = 18
            ElseIf m >= 16 Then
                m_maxdsAsEmergency = 16
            ElseIf m >= 14 Then
                m_maxdsAsEmergency = 14
            ElseIf m >= 12 Then
                m_maxdsAsEmergency = 12
            ElseIf m >= 10 Then
                m_maxdsAsEmergency = 10
            Else
                m_maxdsAsEmergency = 0.08 * m_d
            End If

        End Sub

    End Class

#End Region

#Region "Get Cost"
    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)
        ''' <summary>
        ''' The steel shear head price PF is added before the m_Is_As_necessary check, so it is
        ''' charged even when no studs are needed. m_dA 14 and m_ha 215 give 3.92 + 0.081 * 8 =
        ''' 4.568 per stud; 4 studs and 8 elements give ≈ 146.2. Unlisted diameters cost 0.
        ''' </summary>
        Private Sub Get_Cost()
            m_Cost = 0
            Dim Kosten As Double = 0
            If m_WithSteelShearHead Then
                m_Cost += m_SteelShearHead.PF
            End If
            If Not m_Is_As_necessary Then Exit Sub
            Select Case m_HDBArt
                Case EnumDictionary.eHDBArt.HDB2er3er, EnumDictionary.eHDBArt.HDBcomplete, EnumDictionary.eHDBArt.HDB_F
                    Select Case m_dA
                        Case 10
                            Kosten = (3.18 + 0.053 * (m_ha - 135) / 10) ' bei b=1,2m und l =0,75m 
                        Case 12
                            Kosten = (3.18 + 0.062 * (m_ha - 135) / 10) ' bei b=1,2m und l=0,75m 
                        Case 14
                            Kosten = (3.92 + 0.081 * (m_ha - 135) / 10) ' bei b=1,2m und l=0,75m 
                        Case 16
                            Kosten = (4.61 + 0.112 * (m_ha - 135) / 10) ' bei b=1,2m und l=0,75m 
                        Case 20
                            Kosten = (5.43 + 0.084 * (m_ha - 135) / 10) ' bei b=1,2m und l=0,75m 
                        Case 25
                            Kosten = (8.51 + 0.14 * (m_ha - 135) / 10) ' bei b=1,2m und l=0,75m 
                        Case 11, 13, 15
                    End Select

                    m_Cost += Kosten * m_nStud * m_Elementanzahl
                Case EnumDictionary.eHDBArt.LANLADEX_RISS_31
                    ' LANLADEX_RISS_31 is priced per element by rail, not per stud.
                    m_Cost += Get_CostLanladexRiss31() * m_Elementanzahl
            End Select
        End Sub

        ''' <summary>
        ''' Runs only with a steel shear head, openings and a head object. ST.d and ST.b take the
        ''' head size A in cm for the collision check and are then set to m_A / 10 and m_B / 10. The
        ''' first overlapping opening sets 1300 and ends the loop.
        ''' </summary>
        Private Sub CheckOpenings()
            If m_WithSteelShearHead = True And Öffnungen.Count > 0 And m_SteelShearHead IsNot Nothing Then
                ST.d = m_SteelShearHead.A.Value(Linear.cm)
                ST.b = m_SteelShearHead.A.Value(Linear.cm)

                CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_Check_Kollision()

                ST.d = m_A / 10
                ST.b = m_B / 10

                Dim i As Integer
                For i = 1 To Öffnungen.Count
                    If Öffnungen.Item(i).Überschneidung_Stütze = True Then
                        m_ErrorCode = 1300
                        Exit Sub
                    End If

                Next i

            End If

        End Sub

        ''' <summary>
        ''' Caps the effective sizes at 3 * dm for "fall1", "fall2", "fall3" and "fall9": m_A 1000
        ''' and dm 200 give m_a1 600, and a cut above 0.01 sets the blade flag. "fall10" caps the
        ''' larger dimension at 3 * dm plus the smaller. Other cases reset to m_A and m_B. ST gets
        ''' the sizes in tenths.
        ''' </summary>
        Public Overrides Function IsBladeColumn() As Boolean
            Dim a1 As Double
            Dim b1 As Double
            Dim dm As Double = Get_dm(edm.dm_15_BladeColumn)
            Select Case ST.Fall
                Case "fall1"
                    b1 = 3 * dm
                    m_b1 = System.Math.Min(b1, m_B)
                    a1 = 3 * dm
                    m_a1 = System.Math.Min(a1, m_A)
                    m_aIsBladeColumn = System.Math.Abs(m_A - m_a1) > 0.01
                    m_bIsBladeColumn = System.Math.Abs(m_B - m_b1) > 0.01
                    m_IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn
                Case "fall2", "fall3", "fall9"
                    b1 = 3 * dm
                    m_b1 = System.Math.Min(b1, m_B)
                    a1 = 3 * dm
                    m_a1 = System.Math.Min(a1, m_A)
                    m_aIsBladeColumn = System.Math.Abs(m_A - m_a1) > 0.01
                    m_bIsBladeColumn = System.Math.Abs(m_B - m_b1) > 0.01
                    m_IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn
                Case "fall10"
                    If m_A >= m_B Then
                        m_b1 = m_B
                        a1 = 3 * dm + m_B
                        m_a1 = System.Math.Min(a1, m_A)
                        m_aIsBladeColumn = System.Math.Abs(m_A - m_a1) > 0.01
                        m_bIsBladeColumn = False
                    Else
                        m_a1 = m_A
                        b1 = 3 * dm + m_A
                        m_aIsBladeColumn = False
                        m_b1 = System.Math.Min(b1, m_B)
                        m_bIsBladeColumn = System.Math.Abs(m_B - m_b1) > 0.01
                    End If
                    m_IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn
                Case Else
                    m_aIsBladeColumn = False
                    m_bIsBladeColumn = False
                    m_IsBladeColumn = False
                    m_a1 = m_A
                    m_b1 = m_B
            End Select
            ST.IsBladeColumn = m_IsBladeColumn
            ST.a1 = m_a1 / 10
            ST.b1 = m_b1 / 10
            Return m_IsBladeColumn
        End Function

        ''' <summary>
        ''' Always returns True.
        ''' </summary>
        Protected Overrides Function Get_erfls_Dyn() As Boolean
            Return True
        End Function

        Public Overrides Sub BladeColumnRequest()
        End Sub

        ''' <summary>
        ''' Price model for LANLADEX_RISS_31 per element. An unlisted m_dA leaves the stud and rail
        ''' terms at 0.
        ''' </summary>
        Private Function Get_CostLanladexRiss31() As Double
            Dim price As Double = 219.8
            Dim studBase As Double
            Dim studPerHeight As Double
            Dim studHead As Double
            Dim railPerLength As Double
            Dim overhang As Double = 75
            Dim overhangFactor As Double
            Dim railLength As Double = m_l
            Dim fixedPart As Double = 3
            Dim surcharge As Double = 1.1
            Select Case m_dA
                Case 14
                    studBase = 0.558
                    studPerHeight = 0.00133
                    studHead = 0.17
                    railPerLength = 0.00471
                    overhangFactor = 0.025
                Case 18
                    studBase = 0.761
                    studPerHeight = 0.0022
                    studHead = 0.19
                    railPerLength = 0.00471
                    overhangFactor = 0.025
                Case 20
                    studBase = 0.904
                    studPerHeight = 0.00271
                    studHead = 0.2125
                    railPerLength = 0.00471
                    overhangFactor = 0.0333
                Case 24
                    studBase = 1.22
                    studPerHeight = 0.00391
                    studHead = 0.2125
                    railPerLength = 0.00707
                    overhangFactor = 0.0333
            End Select
            ' Per element: m_nStud times the stud terms (base, a height term relative to 200,
            ' head, and overhang 75 times its factor), plus m_l * railPerLength * 1.1, plus 3, all
            ' scaled by 0.7056 * 219.8 / 100. m_dA 14, 4 studs, m_ha 250 and m_l 600 give 10.68 +
            ' 3.11 + 3 = 16.79, times 1.551 ≈ 26.0.
            Return 0.7056000000000001 * price / 100 * (m_nStud * (studBase + studPerHeight * (m_ha - 200) + studHead + overhang * overhangFactor) + railLength * railPerLength * surcharge + fixedPart)
        End Function

        ''' <summary>
        ''' Closed-form area for round cases whose perimeter is capped at 12 * m_d. 6 * m_d / m_A
        ''' and 3 * m_d / m_A are angles in radians for Math.Sin, Math.Tan and Math.Cos, and the sum
        ''' is multiplied by 4.
        ''' </summary>
        Private Function Get_RoundAcrit_u0_12d() As Double
            Return 4 * (3 * m_d / m_A * (m_A * m_d / 2 + m_d ^ 2 / 4) + m_A ^ 2 / 8 * (6 * m_d / m_A - Math.Sin(6 * m_d / m_A)) + (m_A / 2 * Math.Tan(3 * m_d / m_A)) ^ 2 * ((Math.PI - 6 * m_d / m_A) / 2 - Math.Sin((Math.PI - 6 * m_d / m_A) / 2) * Math.Cos((Math.PI - 6 * m_d / m_A) / 2)))
        End Function

        ''' <summary>
        ''' Degree versions of the trig functions, converting with π / 180: SinGrad(90) = 1 and
        ''' TanGrad(45) ≈ 1.
        ''' </summary>
        Public Function SinGrad(ByVal Alfa As Double) As Double
            Dim result As Double = Math.Sin(Alfa * Math.PI / 180)
            Return result
        End Function

        Public Function CosGrad(ByVal Alfa As Double) As Double
            Dim result As Double = Math.Cos(Alfa * Math.PI / 180)
            Return result
        End Function

        Public Function TanGrad(ByVal Alfa As Double) As Double
            Dim result As Double = Math.Tan(Alfa * Math.PI / 180)
            Return result
        End Function

        ''' <summary>
        ''' Writes keys 0 to 24 through dm_Name. Values 15, 16 and 19 print both directional depths.
        ''' Without a head 20 and 23 do the same; with a head they print m_dm minus (m_d − m_dmX).
        ''' </summary>
        Private Sub OutText_dm()
            Reporting.WriteLine()
            Reporting.WriteLine("----------------------- statische Nutzhöhen ----------------------------------")
            Dim i As Integer
            Dim ed As edm
            If Not m_WithSteelShearHead Then
                Reporting.WriteLine("[HDB bzw. DL]")
                For i = 0 To 24
                    ed = CType(i, edm)
                    Select Case i
                        Case 15, 16, 19, 20, 23
                            Reporting.WriteLine(dm_Name(ed) & ": dm,x = " & Format(m_dm_x, "0.00"))
                            Reporting.WriteLine(dm_Name(ed) & ": dm,y = " & Format(m_dm_y, "0.00"))
                        Case Else
                            Reporting.WriteLine(dm_Name(ed) & " = " & Format(Get_dm(ed), "0.00"))
                    End Select
                Next
            Else
                Reporting.WriteLine("[HDB + Pilz]")
                For i = 0 To 24
                    ed = CType(i, edm)
                    Select Case i
                        Case 15, 16, 19
                            Reporting.WriteLine(dm_Name(ed) & ": dm,x = " & Format(m_dm_x, "0.00"))
                            Reporting.WriteLine(dm_Name(ed) & ": dm,y = " & Format(m_dm_y, "0.00"))
                        Case 20, 23
                            Dim dmX As Double = m_d - m_dmX
                            Reporting.WriteLine(dm_Name(ed) & ": dm Pilz,x = " & Format(m_dm_x - dmX, "0.00"))
                            Reporting.WriteLine(dm_Name(ed) & ": dm Pilz,y = " & Format(m_dm_y - dmX, "0.00"))
                        Case Else
                            Reporting.WriteLine(dm_Name(ed) & " = " & Format(Get_dm_WithSteelShearHead(ed), "0.00"))
                    End Select
                Next
            End If
            Reporting.WriteLine("------------------------------------------------------------------------------------------------")
            Reporting.WriteLine()
        End Sub

        ''' <summary>
        ''' Any value without a Case returns "edm ???".
        ''' </summary>
        Private Function dm_Name(ByVal ed As edm) As String
            Select Case ed
                Case edm.dm_1_kr
                    Return "dm_1_kr"
                Case edm.dm_2_zulElemabst_Aussen
                    Return "dm_2_zulElemabst_Aussen"
                Case edm.dm_3_ua
                    Return "dm_3_ua"
                Case edm.dm_4_Vrda
                    Return "dm_4_Vrda"
                Case edm.dm_5_ucrit
                    Return "dm_5_ucrit"
                Case edm.dm_6_VRd
                    Return "dm_6_VRd"
                Case edm.dm_7_VRdeff
                    Return "dm_7_VRdeff"
                Case edm.dm_8_VRd_max
                    Return "dm_8_VRd_max"
                Case edm.dm_9_maxVRd_max
                    Return "dm_9_maxVRd_max"
                Case edm.dm_10_kr_ucrit
                    Return "dm_10_kr_ucrit"
                Case edm.dm_11_kr_VRdmax
                    Return "dm_11_kr_VRdmax"
                Case edm.dm_12_nue
                    Return "dm_12_nue"
                Case edm.dm_13_15Proz
                    Return "dm_13_15Proz"
                Case edm.dm_14_AnchorCount
                    Return "dm_14_AnchorCount"
                Case edm.dm_15_BladeColumn
                    Return "dm_15_BladeColumn"
                Case edm.dm_16_minOmega
                    Return "dm_16_minOmega"
                Case edm.dm_17_maxOmega
                    Return "dm_17_maxOmega"
                Case edm.dm_18_zulElemabst
                    Return "dm_18_zulElemabst"
                Case edm.dm_20_ke_red
                    Return "dm_20_ke_red"
                Case edm.dm_21_mRd
                    Return "dm_21_mRd"
                Case edm.dm_22_lx
                    Return "dm_22_lx"
                Case edm.dm_23_krmin
                    Return "dm_23_krmin"
                Case edm.dm_24_mRd_gr_maxmRd
                    Return "dm_24_mRd_gr_maxmRd"
                Case edm.dm_25_roh
                    Return "dm_25_roh"
                Case edm.dm_26_radial_Anchor_Distance
                    Return "dm_26_radial_Anchor_Distance"
                Case Else
                    Return "edm ???"
            End Select
        End Function

        ''' <summary>
        ''' Sets m_ls to m_lsExisting, evaluates the perimeter and the e_ua_vorh resistance, and
        ''' stores m_vorh_ua and the outer type. It then restores m_ls and recomputes m_ua at the
        ''' required length. Always returns False.
        ''' </summary>
        Protected Overrides Function Get_vorhua() As Boolean
            Dim ls As Double = m_ls
            m_ls = m_lsExisting
            Get_ua()
            m_vorh_ua = m_ua
            Get_VRd_a(EnumDictionary.eSIA262_Value.e_ua_vorh)
            m_OuterPerimeterType = m_TempPerimeterType
            m_ls = ls
            Get_ua()
            Return False
        End Function

        ''' <summary>
        ''' m_d is swapped for the dm_26 depth only for the base call and restored afterwards.
        ''' </summary>
        Protected Overrides Sub Get_Typ_Name_complete()
            Dim d As Double = m_d
            m_d = Get_dm(edm.dm_26_radial_Anchor_Distance)
            MyBase.Get_Typ_Name_complete()
            m_d = d
        End Sub

        ''' <summary>
        ''' The inner limit follows m_h: 1.7 * dm up to 300, dm * (2 − dm / 1000) below 1000, and dm
        ''' otherwise, so dm 200 with m_h 500 gives 360. The outer limit is 4 * dm_3 with HDB and 2
        ''' * dm_3 without.
        ''' </summary>
        Protected Overrides Sub SetDistanceLimits()
            If m_h <= 300 Then
                zulElemabst = 1.7 * Get_dm(edm.dm_18_zulElemabst)
            ElseIf m_h < 1000 Then
                zulElemabst = Get_dm(edm.dm_18_zulElemabst) * (2 - Get_dm(edm.dm_18_zulElemabst) / 1000)
            Else
                zulElemabst = Get_dm(edm.dm_18_zulElemabst)
            End If
            If m_WithHDB Then
                m_S_tang_Max_Outside = 4 * Get_dm(edm.dm_3_ua)
                zulElemabst_Aussen = m_S_tang_Max_Outside
            Else
                m_S_tang_Max_Outside = 2 * Get_dm(edm.dm_3_ua)
                zulElemabst_Aussen = m_S_tang_Max_Outside
            End If
        End Sub

        ''' <summary>
        ''' Passes half of m_d to PerimeterCalculation when it is set.
        ''' </summary>
        Public Overrides Sub Refresh()
            If PerimeterCalculation IsNot Nothing Then
                PerimeterCalculation.SetUcritPerimeter(0.5 * m_d)
            End If
        End Sub

        ''' <summary>
        ''' Same mapping as DoCalculation. An m_Fall outside 1 to 11 returns the enum's zero value.
        ''' </summary>
        Public Overrides Function GetInnerPerimeterType() As PerimeterType
            Dim result As PerimeterType
            Select Case m_Fall
                Case 1, 5, 10
                    result = PerimeterType.Type_0
                Case 2, 3, 6, 11
                    result = PerimeterType.Type_1
                Case 4, 7
                    result = PerimeterType.Type_3
                Case 8
                    result = PerimeterType.Type_4
                Case 9
                    result = PerimeterType.Type_5
            End Select
            Return result
        End Function

    End Class

#End Region
End Namespace
