' Computes punching-shear resistances at three approximation levels. Each level fills the
' per-direction arrays m_Psi_x/y, m_kr_x/y and m_VRdc_x/y at an index, then records the smaller
' direction in m_VRdc and its factor in m_kr. Levels 1 and 3 evaluate closed formulas. Level 2 and
' the helper routines find the resistance by bisection, calling Get_mSd to turn each trial
' resistance into a moment that feeds back into ψ and kr. Calculation_bs reads m_rs_x and m_rs_y,
' so each level sets those first, and m_mRd_x/y must be current before any ψ uses them. The
' reinforcement search, the Vds/2 search and the ke reduction all build on these same shared
' fields.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Math
Imports SellaVia.Math.MathPlus
Partial Public Class SIA2622013Calculation
    Inherits DesignCodeMethodBase
    Implements Contracts.Calculation.ISIA2622013Result(Of PerimeterType)
    Implements IInnerPerimeterResultSIA2622013(Of PerimeterType)
    Implements IOuterPerimeterResultSIA2622013(Of PerimeterType)
    Implements IAnchorDistanceZoneC
#Region " Calculation Approx Level 1"
    ''' <summary>
    ''' Level 1 uses no applied moment: ψ is computed as if the ratio m_mSd/m_mRd were 1, so neither
    ''' index 0 nor index 1 needs iteration.
    ''' </summary>
    Private Sub CalculationApproximationLevel_1()
        ' A single foundation takes r_s as half of its own plan dimensions. Every other slab type
        ' takes 0.22 of the spans, e.g. m_lx = 5 gives m_rs_x = 1.1.
        If m_SlabTyp = eSlabTyp.SingleFoundation Then
            m_rs_x = m_lx_SingleFundation / 2
            m_rs_y = m_ly_SingleFundation / 2
        Else
            m_rs_x = 0.22 * m_lx
            m_rs_y = 0.22 * m_ly
        End If

        'mSd
        m_Psi_x(0) = 1.5 * m_rs_x / m_dm_x_Input * m_fsd / m_Es
        ' ψ = 1.5·r_s/d·fsd/Es for each direction; e.g. r_s = 1.1, d = 0.2 and fsd/Es = 0.002 give
        ' 8.25·0.002 = 0.0165.
        m_Psi_y(0) = 1.5 * m_rs_y / m_dm_y_Input * m_fsd / m_Es

        ' Must follow the r_s assignments above, because the strip width is derived from m_rs_x
        ' and m_rs_y.
        Calculation_bs()

        'kr
        m_kr_x(0) = 1 / (0.45 + 0.18 * m_Psi_x(0) * m_dm_x_Input * m_kg)
        ' kr = 1/(0.45 + 0.18·ψ·d·kg); with ψ·d·kg ≥ 0 the factor lies between 0 and 1/0.45 ≈
        ' 2.22.
        m_kr_y(0) = 1 / (0.45 + 0.18 * m_Psi_y(0) * m_dm_y_Input * m_kg)

        'Ecken im Achsraster
        m_mRd_x = (m_roh_x / 100) * m_fsd * m_dm_x_Input ^ 2 * (1 - (m_roh_x / 100 / 2) * (m_fsd / m_fcd))
        ' Bending resistance from the ratio in percent: ρ/100·fsd·d²·(1 − ρ/200·fsd/fcd); e.g. ρ =
        ' 1 and fsd/fcd = 20 give a lever factor of 1 − 0.005·20 = 0.9. The same expression is
        ' repeated wherever m_roh_x/y changes.
        m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

        ' Index 0 holds the plain resistance kr·τcd·dv·ucrit·ke for each direction.
        m_VRdc_x(0) = m_kr_x(0) * m_tau_cd * m_dv * m_ucrit * m_ke
        m_VRdc_y(0) = m_kr_y(0) * m_tau_cd * m_dv * m_ucrit * m_ke

        ' The smaller direction governs, and the branch below stores the kr of that same
        ' direction; a tie picks x.
        m_VRdc(0) = System.Math.Min(m_VRdc_x(0), m_VRdc_y(0))

        If m_VRdc_x(0) <= m_VRdc_y(0) Then
            m_kr(0) = m_kr_x(0)
        Else
            m_kr(0) = m_kr_y(0)
        End If

        ' Index 1 is the upper limit: the prefactored index-0 resistance, capped by a fixed stress
        ' times dv·ucrit·ke. With IsArt03 the cap stress is the larger of 4·τcd and 4, e.g. τcd =
        ' 0.9 gives max(3.6, 4) = 4; otherwise it is 3.5·τcd.
        If IsArt03 Then
            'Allow to Applay Art 4.3.8 IN HB07
            '-Allow to Applay VRdc Max
            '   - When Slab are connect to wall
            '       - bei Innenwand
            '           und Randwand
            '       - bei Ecke unter Neigung = 45°
            '                   infolge Wandes, deren Normallinie mit Richtung der Kleinste Verschieblichkeit hat einen Winkel kleiner als 15°
            m_VRdc_x(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_x(0) * m_tau_cd * m_dv * m_ucrit * m_ke,
                                              System.Math.Max(4 * m_tau_cd, 4) * m_dv * m_ucrit * m_ke) 'tau_cd_max = in500676 art 4.5.3.2.2 d)
            m_VRdc_y(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_y(0) * m_tau_cd * m_dv * m_ucrit * m_ke,
                                              System.Math.Max(4 * m_tau_cd, 4) * m_dv * m_ucrit * m_ke) 'tau_cd_max = in500676 art 4.5.3.2.2 d)
        Else
            m_VRdc_x(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_x(0) * m_tau_cd * m_dv * m_ucrit * m_ke, 3.5 * m_tau_cd * m_dv * m_ucrit * m_ke)
            m_VRdc_y(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_y(0) * m_tau_cd * m_dv * m_ucrit * m_ke, 3.5 * m_tau_cd * m_dv * m_ucrit * m_ke)
        End If

        ' Index 1 reuses the index-0 ψ and kr, since only the cap differs between the two indices
        ' at this level.
        m_Psi_x(1) = m_Psi_x(0)
        m_Psi_y(1) = m_Psi_y(0)
        m_kr_x(1) = m_kr_x(0)
        m_kr_y(1) = m_kr_y(0)

        'TO HB07 länge 2.3 in innenknoten oder 1.5u in Brüstungsknoten
        m_VRdc(1) = System.Math.Min(m_VRdc_x(1), m_VRdc_y(1))

        If m_VRdc_x(1) <= m_VRdc_y(1) Then
            m_kr(1) = m_kr_x(1)
        Else
            m_kr(1) = m_kr_y(1)
        End If
    End Sub

#End Region

#Region " Calculation Approx Level 2"

    ''' <summary>
    ''' Level 2 finds both resistances iteratively through Calculation_VRdc: the first call uses
    ''' factor 1 for the plain resistance, the second m_PreFactorMaxVRdc for the upper limit.
    ''' </summary>
    Private Sub CalculationApproximationLevel_2()
        If m_SlabTyp = eSlabTyp.SingleFoundation Then
            m_rs_x = m_lx_SingleFundation / 2
            m_rs_y = m_ly_SingleFundation / 2
        ElseIf (m_InnerPerimeterOptions <> eInnerPerimeterOptions.UserDefined) Then
            ' With a user-defined inner perimeter option and no single foundation, r_s keeps the
            ' value already in m_rs_x/m_rs_y instead of being derived from the spans.
            m_rs_x = 0.22 * m_lx
            m_rs_y = 0.22 * m_ly
        End If


        'Ecken im Achsraster
        m_mRd_x = (m_roh_x / 100) * m_fsd * m_dm_x_Input ^ 2 * (1 - (m_roh_x / 100 / 2) * (m_fsd / m_fcd))
        ' mRd must be set before Calculation_VRdc, because each bisection step divides the moment
        ' by m_mRd_x/y to get ψ.
        m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

        'bs
        Calculation_bs()


        'VRdc
        Calculation_VRdc(eSIA262_Value.e_ucrit, 1.0, m_ucrit, m_dv, m_dm_x_Input, m_dm_y_Input)
        Calculation_VRdc(eSIA262_Value.e_VRdmax, m_PreFactorMaxVRdc, m_ucrit, m_dv, m_dm_x_Input, m_dm_y_Input)

    End Sub

#End Region

#Region " Calculation Approx Level 3"
    ''' <summary>
    ''' Level 3 takes r_s and the design moments straight from input, so ψ is a closed formula in
    ''' m_mSd/m_mRd and no bisection is needed.
    ''' </summary>
    Private Sub CalculationApproximationLevel_3()

        'Define r_s
        m_rs_x = m_rsx_Input
        m_rs_y = m_rsy_Input


        'MSd Input
        For i = 0 To 4
            ' Slots 0 to 4 of both moment arrays receive the same input moment, so any of these
            ' indices read later sees it.
            m_mSd_x(i) = m_mSd_x_Input
            m_mSd_y(i) = m_mSd_y_Input
        Next

        'Ecken im Achsraster
        m_mRd_x = (m_roh_x / 100) * m_fsd * m_dm_x_Input ^ 2 * (1 - (m_roh_x / 100 / 2) * (m_fsd / m_fcd))
        m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

        'mSd
        m_Psi_x(0) = (1.2 * m_rs_x) / m_dm_x_Input * m_fsd / m_Es * (m_mSd_x_Input / m_mRd_x) ^ (1.5)
        ' ψ = 1.2·r_s/d·fsd/Es·(mSd/mRd)^1.5; e.g. a moment ratio of 0.64 contributes 0.64^1.5 =
        ' 0.512, while a ratio above 1 enlarges ψ.
        m_Psi_y(0) = (1.2 * m_rs_y) / m_dm_y_Input * m_fsd / m_Es * (m_mSd_y_Input / m_mRd_y) ^ (1.5)


        'Display in Input or Result
        'HB07 Anhang A: fc_Cal and MSd = 0 when MEds < 0.2 *mRd and fc_Cal = fck

        Calculation_bs()

        'kr
        m_kr_x(0) = System.Math.Min(1 / (0.45 + 0.18 * m_Psi_x(0) * m_dm_x_Input * m_kg), 2)
        ' kr is capped at 2 here; e.g. ψ·d·kg = 0 would otherwise give 1/0.45 ≈ 2.22.
        m_kr_y(0) = System.Math.Min(1 / (0.45 + 0.18 * m_Psi_y(0) * m_dm_y_Input * m_kg), 2)

        ' From here the steps mirror level 1: the minimum over directions at index 0, then a
        ' capped upper limit at index 1 built from the same kr.
        m_VRdc_x(0) = m_kr_x(0) * m_tau_cd * m_dv * m_ucrit * m_ke
        m_VRdc_y(0) = m_kr_y(0) * m_tau_cd * m_dv * m_ucrit * m_ke

        m_VRdc(0) = System.Math.Min(m_VRdc_x(0), m_VRdc_y(0))

        If m_VRdc_x(0) <= m_VRdc_y(0) Then
            m_kr(0) = m_kr_x(0)
        Else
            m_kr(0) = m_kr_y(0)
        End If

        If IsArt03 Then
            'Allow to Applay Art 4.3.8 IN HB07
            '-Allow to Applay VRdc Max
            '   - When Slab are connect to wall
            '       - bei Innenwand
            '           und Randwand
            '       - bei Ecke unter Neigung = 45°
            '                   infolge Wandes, deren Normallinie mit Richtung der Kleinste Verschieblichkeit hat einen Winkel kleiner als 15°
            m_VRdc_x(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_x(0) * m_tau_cd * m_dv * m_ucrit * m_ke,
                                              System.Math.Max(4 * m_tau_cd, 4) * m_dv * m_ucrit * m_ke) 'tau_cd_max = in500676 art 4.5.3.2.2 d)
            m_VRdc_y(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_y(0) * m_tau_cd * m_dv * m_ucrit * m_ke,
                                              System.Math.Max(4 * m_tau_cd, 4) * m_dv * m_ucrit * m_ke) 'tau_cd_max = in500676 art 4.5.3.2.2 d)
        Else
            m_VRdc_x(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_x(0) * m_tau_cd * m_dv * m_ucrit * m_ke, 3.5 * m_tau_cd * m_dv * m_ucrit * m_ke)
            m_VRdc_y(1) = System.Math.Min(m_PreFactorMaxVRdc * m_kr_y(0) * m_tau_cd * m_dv * m_ucrit * m_ke, 3.5 * m_tau_cd * m_dv * m_ucrit * m_ke)
        End If


        m_Psi_x(1) = m_Psi_x(0)
        m_Psi_y(1) = m_Psi_y(0)
        m_kr_x(1) = m_kr_x(0)
        m_kr_y(1) = m_kr_y(0)

        'TO HB07 länge 2.3 in innenknoten oder 1.5u in Brüstungsknoten
        m_VRdc(1) = System.Math.Min(m_VRdc_x(1), m_VRdc_y(1))

        If m_VRdc_x(1) <= m_VRdc_y(1) Then
            m_kr(1) = m_kr_x(1)
        Else
            m_kr(1) = m_kr_y(1)
        End If
    End Sub
#End Region

#Region " Calculation Functions"
    ''' <summary>
    ''' Both branches run the same bisection; the slab type only decides whether m_SIGMA_0 is
    ''' updated afterwards.
    ''' </summary>
    Private Sub Calculation_VRdc(ByVal index As eSIA262_Value, ByVal n As Double, ByVal u As Double, ByVal dv As Double, ByVal d_x As Double, ByVal d_y As Double)
        Select Case m_SlabTyp


            Case eSlabTyp.SingleFoundation
                If m_IsSigma0Auto Then
                    Calculation_VRdc_Run(index, n, u, dv, d_x, d_y)
                    ' m_SIGMA_0 is the resistance divided by lx·ly − Acrit, not below zero; e.g.
                    ' VRdc = 900, lx·ly = 4 and Acrit = 1 give 300.
                    m_SIGMA_0 = System.Math.Max(0, m_VRdc(index) / (m_lx * m_ly - m_Acrit))
                Else
                    Calculation_VRdc_Run(index, n, u, dv, d_x, d_y)
                End If
            Case Else
                Calculation_VRdc_Run(index, n, u, dv, d_x, d_y)
        End Select

    End Sub

    ''' <summary>
    ''' Finds, per direction, the resistance V at which kr computed from the moment belonging to V
    ''' reproduces V. If n·kr·τcd·dv·u·ke falls below the trial V, the upper bound drops to V;
    ''' otherwise the lower bound rises to it.
    ''' </summary>
    Private Sub Calculation_VRdc_Run(ByVal index As eSIA262_Value, ByVal n As Double, ByVal u As Double, ByVal dv As Double, ByVal d_x As Double, ByVal d_y As Double)
        Dim mSd_x As Double
        Dim mSd_y As Double
        Dim VRdc_min As Double = 0
        ' The start bound uses kr = 1/0.45, its value at ψ = 0. Example: n·τcd·dv·u·ke = 450 gives
        ' VRdc_max = 1000 and a first trial of 500. The interval halves each pass and stops at
        ' width ≤ 0.01, after 17 passes (1000/2^17 ≈ 0.0076).
        Dim VRdc_max As Double = n * m_tau_cd * dv * u * m_ke / 0.45

        'Richtung x
        m_VRdc_x(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
        ' Get_mSd is called with each trial resistance, and the loop then reads the moment back
        ' from m_mSd_x(index), so each ψ follows the latest trial.
        Get_mSd(m_VRdc_x(index), index)

        ' If the start bound is already ≤ 0.01 the loop never runs and mSd_x stays 0, which is
        ' what gets written back below.
        Do While System.Math.Abs(VRdc_max - VRdc_min) > 0.01
            mSd_x = m_mSd_x(index)
            m_Psi_x(index) = 1.5 * m_rs_x / d_x * m_fsd / m_Es * (mSd_x / m_mRd_x) ^ (1.5)
            m_kr_x(index) = System.Math.Min(1 / (0.45 + 0.18 * m_Psi_x(index) * d_x * m_kg), 2)
            If n * m_kr_x(index) * m_tau_cd * dv * u * m_ke < m_VRdc_x(index) Then
                VRdc_max = m_VRdc_x(index)
                m_VRdc_x(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
            Else
                VRdc_min = m_VRdc_x(index)
                m_VRdc_x(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
            End If
            Get_mSd(m_VRdc_x(index), index)
        Loop

        'Richtung y
        VRdc_min = 0
        ' The y search restarts from the same bounds and does not depend on the x result.
        VRdc_max = n * m_tau_cd * dv * u * m_ke / 0.45
        m_VRdc_y(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
        Get_mSd(m_VRdc_y(index), index)
        Do While System.Math.Abs(VRdc_max - VRdc_min) > 0.01
            mSd_y = m_mSd_y(index)
            m_Psi_y(index) = 1.5 * m_rs_y / d_y * m_fsd / m_Es * (mSd_y / m_mRd_y) ^ (1.5)
            m_kr_y(index) = System.Math.Min(1 / (0.45 + 0.18 * m_Psi_y(index) * d_y * m_kg), 2)
            If n * m_kr_y(index) * m_tau_cd * dv * u * m_ke < m_VRdc_y(index) Then
                VRdc_max = m_VRdc_y(index)
                m_VRdc_y(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
            Else
                VRdc_min = m_VRdc_y(index)
                m_VRdc_y(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
            End If
            Get_mSd(m_VRdc_y(index), index)
        Loop

        ' Writes back the moments the final ψ values were computed from, taken at the start of the
        ' last pass rather than after the last Get_mSd call.
        m_mSd_x(index) = mSd_x
        m_mSd_y(index) = mSd_y

        ' As in the closed forms, the smaller direction governs and its kr goes to m_kr(index); a
        ' tie picks x.
        m_VRdc(index) = System.Math.Min(m_VRdc_x(index), m_VRdc_y(index))

        If m_VRdc_x(index) <= m_VRdc_y(index) Then
            m_kr(index) = m_kr_x(index)
        Else
            m_kr(index) = m_kr_y(index)
        End If

    End Sub

    ''' <summary>
    ''' Strip width is 1.5·√(rs_x·rs_y), but not more than the smaller span; e.g. rs_x = rs_y = 2
    ''' with spans 6 and 5 give min(3, 5) = 3. m_Fall then trims it per direction using m_A, m_B,
    ''' m_C and m_E; an unlisted value leaves m_bsX and m_bsY as they were.
    ''' </summary>
    Private Sub Calculation_bs()

        m_bs = System.Math.Min(1.5 * System.Math.Sqrt(m_rs_x * m_rs_y), System.Math.Min(m_lx, m_ly))

        Select Case m_Fall
            Case 1, 5, 10
                m_bsX = m_bs
                m_bsY = m_bs
            Case 2

                ' Case 2 clips x at m_A + 2(m_B + m_E) and keeps one full half of bs in y; e.g. bs
                ' = 3, m_B = 0.4 and m_E = 0.5 give bsY = 1.5 + min(1.5, 0.7) = 2.2.
                m_bsX = System.Math.Min(m_A + 2 * (m_B + m_E), m_bs)
                m_bsY = m_bs / 2 + System.Math.Min(m_bs / 2, m_B / 2 + m_E)

            Case 3

                ' Case 3 mirrors case 2 with the axes swapped, using m_A and m_C.
                m_bsY = System.Math.Min(m_B + 2 * (m_A + m_C), m_bs)
                m_bsX = m_bs / 2 + System.Math.Min(m_bs / 2, m_A / 2 + m_C)

            Case 4

                ' Case 4 builds each direction from two halves, each limited to bs/2.
                m_bsX = System.Math.Min(System.Math.Min(m_B + m_E, m_C) + m_A / 2, m_bs / 2) _
                        + System.Math.Min(m_A / 2 + m_B + m_E, m_bs / 2)

                m_bsY = System.Math.Min(System.Math.Min(m_A + m_C, m_E) + m_B / 2, m_bs / 2) _
                        + System.Math.Min(m_B / 2 + m_A + m_C, m_bs / 2)

            Case 6
                ' Cases 6 and 7 replace m_A by a = √π/2·m_A, whose square equals π·m_A²/4, the
                ' area of a circle of diameter m_A; e.g. m_A = 0.4 gives a ≈ 0.354.
                Dim a As Double = System.Math.Sqrt(Math.PI) / 2 * m_A

                m_bsX = System.Math.Min(a + 2 * (a + m_E), m_bs)
                m_bsY = m_bs / 2 + System.Math.Min(m_bs / 2, a / 2 + m_E)
            Case 7
                Dim a As Double = System.Math.Sqrt(Math.PI) / 2 * m_A

                m_bsX = System.Math.Min(System.Math.Min(a + m_E, m_C) + a / 2, m_bs / 2) _
                        + System.Math.Min(a / 2 + a + m_E, m_bs / 2)

                m_bsY = System.Math.Min(System.Math.Min(a + m_C, m_E) + a / 2, m_bs / 2) _
                        + System.Math.Min(a / 2 + a + m_C, m_bs / 2)
            Case 8

                ' Case 8 is symmetric: both directions get min(m_A/2, bs/2) + min(1.5·m_A, bs/2).
                m_bsX = System.Math.Min(m_A / 2, m_bs / 2) _
                        + System.Math.Min(m_A / 2 + m_A, m_bs / 2)

                m_bsY = System.Math.Min(m_A / 2, m_bs / 2) _
                        + System.Math.Min(m_A / 2 + m_A, m_bs / 2)
            Case 9

                m_bsX = System.Math.Min(m_A + 2 * m_B, m_bs)
                m_bsY = m_bs / 2 + System.Math.Min(m_bs / 2, m_B / 2)
        End Select

    End Sub

    ''' <summary>
    ''' m_erf_roh_x/y start at −1 and stay there unless level 2 finds a required ratio. Levels 1 and
    ''' 3, and any other level value, leave them at −1.
    ''' </summary>
    Private Sub Calculation_RohVRdmax()
        m_erf_roh_x = -1
        m_erf_roh_y = -1

        Select Case ApproximationLevel
            Case 1 'Kein VRdmax Nachweis geführt
            Case 2
                Calculation_RohVRdmax_2()
            Case 3 'Kein VRdmax Nachweis geführt
        End Select
    End Sub


    ''' <summary>
    ''' Bisects, per direction, for the ratio at which the index-1 resistance scaled by m_cv_Factor
    ''' meets m_VEd, then restores the actual ratios. The search only starts if the maximum ratios
    ''' already suffice; otherwise m_erf_roh_x/y keep the −1 set by the caller.
    ''' </summary>
    Private Sub Calculation_RohVRdmax_2()

        Dim temp_roh_x As Double
        Dim temp_roh_y As Double

        'VRdmax Nachweis mit min Bewehrung
        temp_roh_x = m_roh_x
        ' The actual ratios are saved here and put back at the end, because the search writes
        ' m_roh_x/y and m_mRd_x/y directly.
        temp_roh_y = m_roh_y

        'Nachweis mit max Bewehrung
        m_roh_x = m_max_roh_x
        m_roh_y = m_max_roh_y

        m_mRd_x = (m_roh_x / 100) * m_fsd * m_dm_x_Input ^ 2 * (1 - (m_roh_x / 100 / 2) * (m_fsd / m_fcd))
        m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

        Calculation_VRdc(eSIA262_Value.e_VRdmax, m_PreFactorMaxVRdc, m_ucrit, m_dv, m_dm_x_Input, m_dm_y_Input)
        ' Every Calculation_VRdc call in this routine is followed by the same m_cv_Factor scaling
        ' of slot 1, so each comparison uses the scaled value.
        m_VRdc(1) *= m_cv_Factor
        m_VRdc_x(1) *= m_cv_Factor
        m_VRdc_y(1) *= m_cv_Factor

        Dim ls_min As Double
        Dim ls_max As Double
        ' Bisection on the ratio in [0, 2]: the width halves from 2 to ≤ 0.0001 in 15 passes, and
        ' each pass reruns the nested resistance bisection.
        If m_VEd <= m_VRdc(1) Then
            ls_min = 0
            ls_max = 2 ' 2% m_roh_min

            m_ls = (ls_max - ls_min) / 2 + ls_min
            ' m_ls is a class field that also enters r0 in the ke reduction and the
            ' plastic-perimeter routine, so this search leaves it at its last midpoint.
            Do While System.Math.Abs(ls_max - ls_min) > 0.0001
                m_roh_x = m_ls
                m_mRd_x = (m_roh_x / 100) * m_fsd * m_dm_x_Input ^ 2 * (1 - (m_roh_x / 100 / 2) * (m_fsd / m_fcd))
                m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

                Calculation_VRdc(eSIA262_Value.e_VRdmax, m_PreFactorMaxVRdc, m_ucrit, m_dv, m_dm_x_Input, m_dm_y_Input)

                m_VRdc(1) *= m_cv_Factor
                m_VRdc_x(1) *= m_cv_Factor
                m_VRdc_y(1) *= m_cv_Factor

                ' A resistance above m_VEd moves the upper bound down to the current ratio;
                ' otherwise the lower bound moves up. E.g. m_VEd = 500 with VRdc_x(1) = 560 at the
                ' first trial ratio 1 gives the next trial 0.5.
                If m_VEd < (m_VRdc_x(1)) Then
                    ls_max = m_ls
                    m_ls = m_ls - (m_ls - ls_min) / 2
                Else
                    ls_min = m_ls
                    m_ls = (ls_max - m_ls) / 2 + m_ls
                End If
            Loop
            ' The value stored is the last tried ratio, assigned at the start of the final pass.
            m_erf_roh_x = MathPlus.RoundUp(m_roh_x, 2)

            ls_min = 0
            ls_max = 2 ' 2% m_roh_min

            m_ls = (ls_max - ls_min) / 2 + ls_min
            Do While System.Math.Abs(ls_max - ls_min) > 0.0001
                ' During the y search, m_roh_x and m_mRd_x keep their values from the end of the x
                ' search, not the saved actual ratio.
                m_roh_y = m_ls
                m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

                Calculation_VRdc(eSIA262_Value.e_VRdmax, m_PreFactorMaxVRdc, m_ucrit, m_dv, m_dm_x_Input, m_dm_y_Input)

                m_VRdc(1) *= m_cv_Factor
                m_VRdc_x(1) *= m_cv_Factor
                m_VRdc_y(1) *= m_cv_Factor


                If m_VEd < m_VRdc_y(1) Then
                    ls_max = m_ls
                    m_ls = m_ls - (m_ls - ls_min) / 2
                Else
                    ls_min = m_ls
                    m_ls = (ls_max - m_ls) / 2 + m_ls
                End If
            Loop
            m_erf_roh_y = MathPlus.RoundUp(m_roh_y, 2)

        End If


        ' Restoring the ratios and rerunning the resistance makes slot 1 reflect the actual
        ' reinforcement again rather than the last search trial.
        m_roh_x = temp_roh_x
        m_roh_y = temp_roh_y

        m_mRd_x = (m_roh_x / 100) * m_fsd * m_dm_x_Input ^ 2 * (1 - (m_roh_x / 100 / 2) * (m_fsd / m_fcd))
        m_mRd_y = (m_roh_y / 100) * m_fsd * m_dm_y_Input ^ 2 * (1 - (m_roh_y / 100 / 2) * (m_fsd / m_fcd))

        Calculation_VRdc(eSIA262_Value.e_VRdmax, m_PreFactorMaxVRdc, m_ucrit, m_dv, m_dm_x_Input, m_dm_y_Input)

        m_VRdc(1) *= m_cv_Factor
        m_VRdc_x(1) *= m_cv_Factor
        m_VRdc_y(1) *= m_cv_Factor

    End Sub

    ''' <summary>
    ''' Returns through xs and ys offsets derived from a perimeter U_plast made of straight parts
    ''' and arcs of radius r0. Each offset has the form (sum of part length times lever arm)/U_plast
    ''' minus half of bl. Cases 2, 6 and 9 set only ys, case 3 only xs, cases 1 and 5 neither, and
    ''' case 8 sets ys equal to xs; unset values keep what the caller passed.
    ''' </summary>
    Private Sub CalculationFollowingPlasticShearStressDistribution(ByRef xs As Double, ByRef ys As Double)

        '########################################
        'InnerPerimeter For Rectangel Form
        '########################################
        Dim r0 As Double
        ' Without a steel shear head, r0 also includes half of m_hA_PenetrationDepth; e.g. m_ls =
        ' 100, m_dm_red = 200 and a depth of 40 give 220 instead of 200.
        If m_WithSteelShearHead Then
            r0 = m_ls + 0.5 * m_dm_red
        Else
            r0 = m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth)
        End If


        Dim Al As Double
        Dim bl As Double
        Dim Al_H As Double
        Dim bl_H As Double
        Dim e_Anfang_H As Double = 0
        Dim e_Ende_H As Double = 0

        ' Al and bl take members a and b. Only cases 1 to 4 and 9 set Al_H and bl_H, and only
        ' those cases read them; an unlisted m_Fall leaves Al and bl at 0.
        Select Case m_Fall
            Case 1
                Al = a
                bl = b

                Al_H = a1
                bl_H = b1

            Case 2, 3, 4, 9
                Al = a
                bl = b

                Al_H = a1
                bl_H = b1

            Case 5, 6, 7
                Al = a
                bl = a

            Case 8
                Al = a
                bl = a
        End Select

        e_Anfang_H = c
        e_Ende_H = e



        Dim U_plast As Double
        Select Case m_Fall
            Case 1
                U_plast = 2 * (Al_H + bl_H) + 2 * r0 * Math.PI
            Case 2
                U_plast = 2 * bl + Al_H + Math.PI * r0 + 2 * e_Ende_H
                ' Example for case 2 with bl = 300, Al_H = 400, r0 = 200 and e_Ende_H = 0: U_plast
                ' ≈ 1628.3 and the bracket ≈ 558494, so ys ≈ 343.0 − 150 = 193.0, or 0.193 after
                ' the final division by 1000.
                ys = ((bl ^ 2 + Al_H * (bl + r0) + Math.PI * r0 * (bl + (2 * r0 / Math.PI))) - e_Ende_H ^ 2) / U_plast - bl / 2
            Case 3
                U_plast = 2 * Al + bl_H + Math.PI * r0 + 2 * e_Anfang_H
                xs = ((Al ^ 2 + bl_H * (Al + r0) + Math.PI * r0 * (Al + (2 * r0 / Math.PI))) - e_Anfang_H ^ 2) / U_plast - Al / 2
            Case 4
                U_plast = Al + bl + (Math.PI / 2) * r0 + e_Anfang_H + e_Ende_H
                xs = ((Al ^ 2 / 2 + bl * (Al + r0) + (Math.PI / 2) * r0 * (Al + (2 * r0 / Math.PI))) - e_Anfang_H ^ 2 / 2 + e_Ende_H * (Al + r0)) / U_plast - Al / 2
                ys = (((Al + e_Anfang_H) * (bl + r0) + bl ^ 2 / 2 + (Math.PI / 2) * r0 * (bl + (2 * r0 / Math.PI))) - e_Ende_H ^ 2 / 2) / U_plast - bl / 2


            Case 5
                U_plast = (Al + 2 * r0) * Math.PI
            Case 6
                U_plast = Math.PI * (r0 + bl / 2) + bl + 2 * e_Ende_H
                ys = (Math.PI * (r0 + bl / 2) * (2 * (r0 + bl / 2) / Math.PI + bl / 2) + bl ^ 2 / 4 - e_Ende_H ^ 2) / U_plast - bl / 2
            Case 7
                U_plast = Math.PI / 2 * (r0 + bl / 2) + bl + e_Anfang_H + e_Ende_H
                xs = ((Math.PI / 2 * (bl / 2 + r0) * (bl / 2 + 2 * (r0 + bl / 2) / Math.PI) + bl ^ 2 / 8 + (e_Ende_H + (bl / 2)) * (bl + r0)) - e_Anfang_H ^ 2 / 2) / U_plast - bl / 2
                ys = ((Math.PI / 2 * (bl / 2 + r0) * (bl / 2 + 2 * (r0 + bl / 2) / Math.PI) + bl ^ 2 / 8 + (e_Anfang_H + (bl / 2)) * (bl + r0)) - e_Ende_H ^ 2 / 2) / U_plast - bl / 2
            Case 8
                U_plast = 2 * bl + Math.PI / 2 * r0
                xs = ((bl ^ 2 / 2 + bl * (bl + r0) + Math.PI / 2 * r0 * (bl + (2 * r0 / Math.PI))) / U_plast) - bl / 2
                ys = xs
            Case 9
                U_plast = 2 * bl + Al + Math.PI * r0
                ys = ((bl ^ 2 + Al * (bl + r0) + Math.PI * r0 * (bl + (2 * r0 / Math.PI))) / U_plast) - bl / 2
        End Select

        ' Both results are divided by 1000 on every path, including values the cases above did not
        ' set.
        xs = xs / 1000
        ys = ys / 1000

    End Sub

    ''' <summary>
    ''' Returns m_ke unchanged except for inner-perimeter options 2 and 3 with m_Fall 1, 5 or 10. In
    ''' that case ke is reduced from the distance between the load's eccentricity and the offsets Ix
    ''' and Iy.
    ''' </summary>
    Public Function Calculation_ke_red() As Double
        '############################
        'Check ke_red
        '############################
        Select Case m_InnerPerimeterOptions

            Case 0
                Return m_ke
            Case 1
                Return m_ke
            Case 2, 3
                Select Case m_Fall
                    Case 1, 5, 10

                        Dim e_Anfang_x As Double
                        Dim e_Anfang_y As Double
                        Dim d_e As Double
                        ' VEd and the input eccentricities are divided by 1000, and GetAcrit(r0)
                        ' by 10^6, before they are combined.
                        Dim VEd As Double = m_VEd_Input / 1000
                        Dim MEdx As Double = m_InnerPerimeterOption_MEdx
                        Dim MEdy As Double = m_InnerPerimeterOption_MEdy
                        Dim Ix As Double = 0
                        Dim Iy As Double = 0

                        ' The eccentricity comes either from the moments divided by VEd or
                        ' directly from the eccentricity inputs.
                        If InnerPerimeterOption_IsMoment Then '0 = Fall of My and Mx Input

                            Select Case m_Fall
                                Case 1, 5, 10
                                    Ix = 0
                                    Iy = 0
                                Case Else
                                    CalculationFollowingPlasticShearStressDistribution(Ix, Iy)
                            End Select


                            Dim exdash As Double
                            Dim eydash As Double
                            Dim ed As Double = Math.Sqrt(MEdx ^ 2 + MEdy ^ 2)

                            ' The x offset takes MEdy/VEd and the y offset takes MEdx/VEd; e.g.
                            ' MEdy = 30 and VEd = 600 give 0.05.
                            eydash = MEdy / VEd
                            exdash = MEdx / VEd

                            Dim ed_dash As Double = Math.Sqrt(eydash ^ 2 + exdash ^ 2)

                            e_Anfang_x = eydash - Ix
                            e_Anfang_y = exdash - Iy

                            d_e = Math.Sqrt(e_Anfang_x ^ 2 + e_Anfang_y ^ 2)
                        Else

                            Select Case m_Fall
                                Case 1, 5, 10
                                    Ix = 0
                                    Iy = 0
                                Case Else
                                    CalculationFollowingPlasticShearStressDistribution(Ix, Iy)
                            End Select

                            e_Anfang_x = m_InnerPerimeterOption_eOutOfCenterX / 1000 - Ix
                            e_Anfang_y = m_InnerPerimeterOption_eOutOfCenterY / 1000 - Iy

                            d_e = Math.Sqrt(e_Anfang_x ^ 2 + e_Anfang_y ^ 2)
                        End If


                        Dim r0 As Double
                        If m_WithSteelShearHead Then
                            r0 = m_ls + 0.5 * m_dm_red
                        Else
                            r0 = m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth)
                        End If

                        ' ke = 1/(1 + d_e/D), where D = √(4·Acrit/π) is the diameter of a circle
                        ' of area Acrit, capped at 0.9. E.g. Acrit scaled to π/4 gives D = 1, so
                        ' d_e = 0.25 yields 0.8, and d_e = 0.1 yields 0.909, which the cap cuts to
                        ' 0.9.
                        Return System.Math.Min(1 / (1 + (d_e / Math.Sqrt(4 / Math.PI * GetAcrit(r0) / 10 ^ 6))), 0.9)

                    Case Else

                        Return m_ke

                End Select

        End Select
    End Function

#End Region

#Region " Calculation Vds/2"
    ''' <summary>
    ''' Searches, per direction, for a resistance at slot e_tmp that exceeds the slot-4 resistance
    ''' by exactly half of m_VEd, then stores that excess in m_Vd_s_x/y. It writes the shared m_Psi,
    ''' m_kr, m_mSd and m_VRdc arrays at that slot.
    ''' </summary>
    Private Sub Calculation_VdsDiv2()
        'Directly m_Psi, m_kr and m_VRdc is Overwritten
        Dim index As eSIA262_Value = eSIA262_Value.e_tmp 'landa
        Dim n As Double = 1
        Dim u As Double = m_ucrit
        Dim dv As Double = m_dv
        Dim d_x As Double = m_dm_x_Input
        Dim d_y As Double = m_dm_y_Input
        ' The flag is set before either search, whether or not a direction qualifies.
        m_IsVdsLEVdDiv2 = True


        ' Runs only when VRdc_x(4) > VEd/2; e.g. VEd = 800 and VRdc_x(4) = 500 qualify, and the
        ' target is 500 + 400 = 900. Otherwise the x values at this slot and m_Vd_s_x stay
        ' untouched.
        If (m_VEd - m_VRdc_x(4)) < (m_VEd / 2) Then
            Dim mSd_x As Double
            Dim VRdc_min As Double = 0
            ' The search range is 0 to twice the index-0 resistance.
            Dim VRdc_max As Double = m_VRdc_x(0) * 2

            'Richtung x
            m_VRdc_x(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
            Get_mSd(m_VRdc_x(index), index)

            ' Each pass first replaces the trial with the resistance computed from its moment,
            ' compares that, then sets the next midpoint. The loop ends when the midpoint is
            ' within 0.01 of VRdc_x(4) + VEd/2.
            Do While System.Math.Abs(m_VRdc_x(index) - m_VRdc_x(4) - m_VEd / 2) > 0.01
                mSd_x = m_mSd_x(index)
                m_Psi_x(index) = 1.5 * m_rs_x / d_x * m_fsd / m_Es * (mSd_x / m_mRd_x) ^ (1.5)
                m_kr_x(index) = System.Math.Min(1 / (0.45 + 0.18 * m_Psi_x(index) * d_x * m_kg), 2)
                m_VRdc_x(index) = n * m_kr_x(index) * m_tau_cd * dv * u * m_ke
                If (m_VRdc_x(index) - m_VRdc_x(4)) > m_VEd / 2 Then
                    VRdc_max = m_VRdc_x(index)
                    m_VRdc_x(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
                Else
                    VRdc_min = m_VRdc_x(index)
                    m_VRdc_x(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
                End If
                Get_mSd(m_VRdc_x(index), index)
            Loop
            m_mSd_x(index) = mSd_x
            m_Vd_s_x = m_VRdc_x(index) - m_VRdc_x(4) 'VEd = Vds + Vd'c normwidrig --> hier Reduktion Kraft aus Lasten
        End If


        ' The y direction repeats the x search with its own condition, bounds and moment.
        If (m_VEd - m_VRdc_y(4)) < (m_VEd / 2) Then
            'Richtung y
            Dim mSd_y As Double
            Dim VRdc_min As Double = 0
            Dim VRdc_max As Double = m_VRdc_y(0) * 2
            m_VRdc_y(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
            Get_mSd(m_VRdc_y(index), index)
            Do While System.Math.Abs(m_VRdc_y(index) - m_VRdc_y(4) - m_VEd / 2) > 0.01
                mSd_y = m_mSd_y(index)
                m_Psi_y(index) = 1.5 * m_rs_y / d_y * m_fsd / m_Es * (mSd_y / m_mRd_y) ^ (1.5)
                m_kr_y(index) = System.Math.Min(1 / (0.45 + 0.18 * m_Psi_y(index) * d_y * m_kg), 2)
                m_VRdc_y(index) = n * m_kr_y(index) * m_tau_cd * dv * u * m_ke
                If (m_VRdc_y(index) - m_VRdc_y(4)) > m_VEd / 2 Then
                    VRdc_max = m_VRdc_y(index)
                    m_VRdc_y(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
                Else
                    VRdc_min = m_VRdc_y(index)
                    m_VRdc_y(index) = (VRdc_max - VRdc_min) / 2 + VRdc_min
                End If
                Get_mSd(m_VRdc_y(index), index)
            Loop
            m_mSd_y(index) = mSd_y
            m_Vd_s_y = m_VRdc_y(index) - m_VRdc_y(4) 'VEd = Vds + Vd'c normwidrig --> hier Reduktion Kraft aus Lasten
        End If


        ' A direction that did not qualify enters this minimum with whatever its slot held before.
        m_VRdc(index) = System.Math.Min(m_VRdc_x(index), m_VRdc_y(index))

        If m_VRdc_x(index) <= m_VRdc_y(index) Then
            m_kr(index) = m_kr_x(index)
        Else
            m_kr(index) = m_kr_y(index)
        End If
    End Sub

#End Region

End Class
