' Computes the critical-perimeter quantities of the calculation for the layout chosen by m_Fall:
' areas enclosed at a distance from the loaded area, a reduced load factor, the governing
' perimeter distance found by a narrowing grid search, reduced loaded lengths for blade columns,
' tangential spacing limits, and the selection of a studrail arrangement. IsBladeColumn sets
' m_dm_crit, m_a1 and m_b1, which GetAcrit_out and the search read later, so it must run first.
' Get_VRdc_acrit wraps the search and, for single foundations with automatic soil pressure,
' repeats it until m_SIGMA_0 settles. Get_VRd_ct_a uses the outer area to reduce the design load.
' Get_Typ refreshes the spacing limits and then walks the candidate arrangements.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.ABZ
Imports SOLRITO.Contracts.Calculation.DIN
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.EAD
Imports ASFrame.Extensions
Imports System.Math
Imports System.Linq

Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements IETAResult(Of PerimeterType, QdynBasis)
    Implements IInnerPerimeterResultETA(Of PerimeterType)
    Implements IOuterPerimeterResultETA(Of PerimeterType)
    Implements IAnchorDistanceZoneC

    ''' <summary>
    ''' Returns the area inside a perimeter at distance lw_crit around the full loaded area m_A by
    ''' m_B for the layout in m_Fall; m_E and m_c add edge strips. Where two shapes are possible
    ''' (cases 2, 3, 4, 6, 7), the smaller area is kept and m_InnerPerimeterType_Acrit records
    ''' Rectangular for it. Any m_Fall outside 1 to 10 returns 0.
    ''' </summary>
    Protected Overrides Function GetAcrit(ByVal lw_crit As Double) As Double
        ' Reset on every call, so a Rectangular choice from an earlier distance does not carry
        ' over to this one.
        m_InnerPerimeterType_Acrit = m_PerimeterType

        Dim acritA As Double = 0
        Select Case m_Fall
            Case 1
                'Kreuzförmig
                acritA = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2

            Case 2
                ' A oder Ecklage
                acritA = m_A * m_B + lw_crit * (m_A + 2 * m_B) + m_E * (m_A + 2 * lw_crit) + PI * (lw_crit ^ 2) / 2
                ' Closed case 1 shape for comparison; if it is smaller than the edge shape, it
                ' governs.
                Dim NewValue = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_InnerPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 3
                ' B oder Ecklage
                acritA = m_A * m_B + lw_crit * (2 * m_A + m_B) + m_c * (m_B + 2 * lw_crit) + PI * (lw_crit ^ 2) / 2
                Dim NewValue = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_InnerPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 4
                ' Innenbereich
                acritA = m_A * m_B + lw_crit * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + PI * (lw_crit ^ 2) / 4
                Dim NewValue = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_InnerPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 5
                'Ecklage
                acritA = PI * (m_A / 2 + lw_crit) ^ 2

            Case 6
                'Randlage
                acritA = PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
                ' Full circle for comparison against the half circle plus the edge strip.
                Dim NewValue = PI * (m_A / 2 + lw_crit) ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_InnerPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 7
                'Innenbereich
                acritA = PI * (m_A / 2 + lw_crit) ^ 2 / 4 + (lw_crit + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
                Dim NewValue = PI * (m_A / 2 + lw_crit) ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_InnerPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 8
                'Runde-Lage
                acritA = m_A * m_A + 2 * m_A * lw_crit + PI * lw_crit ^ 2 / 4

            Case 9
                'Ecklage
                acritA = m_A * m_B + lw_crit * (m_A + 2 * m_B) + PI * (lw_crit ^ 2) / 2

            Case 10
                'Kreuzförmig
                If (m_A >= m_B) Then
                    acritA = PI * (m_B / 2 + lw_crit) ^ 2 + (m_A - m_B) * (m_B + 2 * lw_crit)
                Else
                    acritA = PI * (m_A / 2 + lw_crit) ^ 2 + (m_B - m_A) * (m_A + 2 * lw_crit)
                End If

        End Select

        Return acritA

    End Function

    ''' <summary>
    ''' Same case table as GetAcrit, but cases 1, 2, 3, 9 and 10 use the reduced lengths m_a1/m_b1
    ''' set by IsBladeColumn; cases 4 to 8 match GetAcrit. The shape choice is recorded in
    ''' m_OuterPerimeterType_Acrit, and GetAcrit's field is left alone.
    ''' </summary>
    Private Function GetAcrit_out(ByVal lw_crit As Double) As Double
        m_OuterPerimeterType_Acrit = m_PerimeterType

        Dim acritA As Double = 0
        Select Case m_Fall
            Case 1
                'Kreuzförmig
                acritA = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + PI * lw_crit ^ 2

            Case 2
                ' A oder Ecklage
                acritA = m_a1 * m_B + lw_crit * (m_a1 + 2 * m_B) + m_E * (m_a1 + 2 * lw_crit) + PI * (lw_crit ^ 2) / 2
                Dim NewValue = m_a1 * m_B + 2 * lw_crit * (m_a1 + m_B) + PI * lw_crit ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_OuterPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 3
                ' B oder Ecklage
                acritA = m_A * m_b1 + lw_crit * (2 * m_A + m_b1) + m_c * (m_b1 + 2 * lw_crit) + PI * (lw_crit ^ 2) / 2
                Dim NewValue = m_A * m_b1 + 2 * lw_crit * (m_A + m_b1) + PI * lw_crit ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_OuterPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 4
                ' Innenbereich
                acritA = m_A * m_B + lw_crit * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + PI * (lw_crit ^ 2) / 4
                Dim NewValue = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_OuterPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 5
                'Ecklage
                acritA = PI * (m_A / 2 + lw_crit) ^ 2

            Case 6
                'Randlage
                acritA = PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
                Dim NewValue = PI * (m_A / 2 + lw_crit) ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_OuterPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 7
                'Innenbereich
                acritA = PI * (m_A / 2 + lw_crit) ^ 2 / 4 + (lw_crit + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
                Dim NewValue = PI * (m_A / 2 + lw_crit) ^ 2
                If NewValue < acritA Then
                    acritA = NewValue
                    m_OuterPerimeterType_Acrit = PerimeterType.Rectangular
                End If

            Case 8
                'Runde-Lage
                acritA = m_A * m_A + 2 * m_A * lw_crit + PI * lw_crit ^ 2 / 4

            Case 9
                'Ecklage
                acritA = m_a1 * m_B + lw_crit * (m_a1 + 2 * m_B) + PI * (lw_crit ^ 2) / 2

            Case 10
                'Kreuzförmig
                If (m_A >= m_B) Then
                    ' The branch is still chosen by comparing m_A with m_B, but the strip length
                    ' uses the reduced m_a1.
                    acritA = PI * (m_B / 2 + lw_crit) ^ 2 + (m_a1 - m_B) * (m_B + 2 * lw_crit)
                Else
                    acritA = PI * (m_A / 2 + lw_crit) ^ 2 + (m_b1 - m_A) * (m_A + 2 * lw_crit)
                End If

        End Select

        Return acritA

    End Function

    ''' <summary>
    ''' Sets m_BETA_red = max(Beta_red * m_BETAfak, min_BETA_red), where Beta_red = 1/(1.2 +
    ''' m_BETAfak*m_ls/(k*m_d)) and k is 40, 20 or 15 by case. Example for case 2: m_BETAfak=1.4,
    ''' m_ls=400, m_d=250 gives 1/(1.2+0.112)=0.762, so m_BETA_red is about 1.067 unless the minimum
    ''' is larger.
    ''' </summary>
    Protected Overridable Sub Beta_red_Calculation()
        Dim Beta_red = 1.0

        Select Case m_Fall
            Case 1, 5, 10 'Kreuz- und Randlage, Plattenrand
                ' Cases 1, 5, 10 and 8, 9 reduce only when their flag allows it; otherwise
                ' Beta_red stays 1 and m_BETA_red is m_BETAfak, or min_BETA_red if that is larger.
                If Me.AllowBetaRedCase1Case5Case10 Then
                    Beta_red = 1.0 / (1.2 + m_BETAfak * m_ls / (40 * m_d))
                End If
            Case 2, 3, 6
                'Ecklage  & Eckage, Ecke am Plattenrand
                Beta_red = 1.0 / (1.2 + m_BETAfak * m_ls / (20 * m_d))
            Case 4, 7 'Zweifache Ecklage, Eckstütze
                Beta_red = 1.0 / (1.2 + m_BETAfak * m_ls / (15 * m_d))
            Case 8, 9 'Ecklage
                If Me.AllowBetaRedCase8Case9 Then
                    Beta_red = 1.0 / (1.2 + m_BETAfak * m_ls / (40 * m_d))
                End If
        End Select

        ' An m_Fall outside 1 to 9 also leaves Beta_red at 1.
        m_BETA_red = Max(Beta_red * m_BETAfak, Me.min_BETA_red)

    End Sub

    ''' <summary>
    ''' Beta_red_Calculation runs first because m_BETA_red is a divisor below. Only bottom plates
    ''' and single foundations change m_VEd here: the input load is reduced by m_SIGMA_0 times the
    ''' outer area at m_ls.
    ''' </summary>
    Protected Overrides Sub Get_VRd_ct_a()
        Beta_red_Calculation()

        m_VRd_ct_a_HDB = m_vRd_ct_m_a * m_ua_HDB

        If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
            m_Acrit_lsw = GetAcrit_out(m_ls)

            ' With the flag set, the full pressure resultant is subtracted; otherwise it is scaled
            ' by 1/m_BETA_red before subtraction.
            If m_UseBottomPlateWithBETA_red Then
                m_VEd = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw
            Else
                m_VEd = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw / m_BETA_red
            End If

        ElseIf m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
            m_Acrit_lsw = GetAcrit_out(m_ls)

            ' Here the automatic-pressure flag selects the unscaled deduction instead.
            If m_IsSigma0Auto Then
                m_VEd = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw
            Else
                m_VEd = m_VEdInput - m_SIGMA_0 * m_Acrit_lsw / m_BETA_red
            End If
        End If

    End Sub

    ''' <summary>
    ''' m_PerimeterID holds "tmp" while the search runs and is restored at the end. With no
    ''' Try/Finally, an exception in between leaves "tmp" in place.
    ''' </summary>
    Protected Overrides Sub Get_VRdc_acrit()

        Dim PerimeterIDSaved = m_PerimeterID
        Dim InvalidPerimeterID As String = "tmp"
        m_PerimeterID = InvalidPerimeterID
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.SingleFoundation
                'MAP-374 Berücksichtigte, dass das Einzelfundament als erstes berechnet wird und für weiter Perimeter SIGMA_0_auto gesetzt ist.
                If m_IsSigma0Auto Then

                    ' Fixed-point iteration from zero pressure: each pass reruns the search with
                    ' the current m_SIGMA_0, then solves sigma*lx*ly*BETAfak = VRdc_1_1 +
                    ' BETAfak*sigma*Acrit for the next value. It stops once the change falls below
                    ' 1e-6.
                    m_SIGMA_0 = 0

                    Dim SIGMA_0_alt As Double

                    Do
                        SIGMA_0_alt = m_SIGMA_0
                        Calculation_VRdc_acrit()

                        m_SIGMA_0 = (m_VRdc_1_1 + m_Acrit * m_SIGMA_0 * m_BETAfak) / (m_lx * m_ly) / m_BETAfak
                    Loop Until Abs(m_SIGMA_0 - SIGMA_0_alt) < 0.000001

                    ' Load share outside the final area. Example: lx=ly=2000 and
                    ' m_Acrit_VRd_sy=1e6 give a fraction of 0.25, so m_VEdInput*0.75*m_BETAfak.
                    m_VEd_BetaFak_VRdsy = m_VEdInput * (1 - m_Acrit_VRd_sy / (m_lx * m_ly)) * m_BETAfak
                Else
                    Calculation_VRdc_acrit()
                    m_VEd_BetaFak_VRdsy = (m_VEdInput - m_Acrit * m_SIGMA_0) * m_BETAfak
                End If

                ' Applied with *=, so the incoming value is the base. Example: m_dm_crit=300 and
                ' m_ls_Acrit=450 multiply it by 1.333.
                m_min_vRd_ct_m_crit *= 2 * m_dm_crit / m_ls_Acrit
                m_ucrit = m_ucrit_ls_Acrit

            Case Else
                Calculation_VRdc_acrit()
                m_VEd_BetaFak_VRdsy = (m_VEdInput - m_Acrit * m_SIGMA_0) * m_BETAfak
                m_min_vRd_ct_m_crit *= 2 * m_dm_crit / m_ls_Acrit
                m_ucrit = m_ucrit_ls_Acrit
        End Select

        m_PerimeterID = PerimeterIDSaved

    End Sub

    ''' <summary>
    ''' Finds the distance l in [0.001, 2.5*m_dm_crit] that minimises BETAfak*SIGMA_0*Acrit(l) +
    ''' CRdc_1_X/l*u(l). Each pass samples 10 evenly spaced points and shrinks the interval around
    ''' the smallest, until the step is below 1e-5. The resulting distance is then capped and all
    ''' outputs are recomputed there.
    ''' </summary>
    Private Sub Calculation_VRdc_acrit()

        Dim l_nenn = 0.001
        Dim l_a = 2.5 * m_dm_crit
        m_A0 = ST.a * 100

        Dim Tol = 0.00001
        Dim ANumber = 10

        ' Declares indices 0 to 10; only 0 to 9 are filled and searched, so GetUpperBound(0)-1 is
        ' the last sampled index, 9.
        Dim VRdc_1_1_A(ANumber) As Double
        Dim VRdc_1_X As Double
        ' Factor common to every sample, so each sample's resistance is CRdc_1_X / l * u(l).
        Dim CRdc_1_X As Double = m_CRdc_ucrit * m_kappa * (m_roh_crit * m_fck) ^ (1.0 / 3) * 2 * m_dm_crit * m_dm_crit
        Dim Iterationsnummer As Integer = 0

        Dim min_VRdc_1_1 As Double
        Dim min_A As Integer

        Do
            Iterationsnummer += 1

            ' Example: m_dm_crit=200 gives an interval of 0.001 to 500 and a step of about 50; the
            ' samples run from 0.001 to about 450.
            VRdc_1_X = (l_a - l_nenn) / ANumber

            'Minimalen Wert in A(i) suchen
            For i = 0 To ANumber - 1
                m_ls_Acrit = l_nenn + i * VRdc_1_X

                m_VRdc_1_1 = CRdc_1_X / m_ls_Acrit * Get_u(m_ls_Acrit)

                m_Acrit = GetAcrit(m_ls_Acrit)

                VRdc_1_1_A(i) = m_BETAfak * m_SIGMA_0 * m_Acrit + m_VRdc_1_1
            Next

            min_A = 0
            min_VRdc_1_1 = VRdc_1_1_A(0)

            For i = 0 To ANumber - 1
                If VRdc_1_1_A(i) < min_VRdc_1_1 Then
                    min_A = i
                    min_VRdc_1_1 = VRdc_1_1_A(i)
                End If
            Next

            ' A minimum at index 0 keeps the first step; at index 9 it keeps the last step up to
            ' l_a; otherwise the interval spans the neighbours i-1 to i+1. Example: minimum at 4
            ' with a step of 50 gives l_nenn+150 to l_nenn+250, and the next step is 10.
            If VRdc_1_X >= Tol Then
                Select Case min_A
                    Case 0
                        l_a = l_nenn + VRdc_1_X
                    Case VRdc_1_1_A.GetUpperBound(0) - 1
                        l_nenn = l_a - VRdc_1_X
                    Case Else
                        l_a = l_nenn + (min_A + 1) * VRdc_1_X
                        l_nenn = l_nenn + (min_A - 1) * VRdc_1_X
                End Select
            End If

        Loop While VRdc_1_X >= Tol

        ' The lower bound of the final interval is taken, capped at m_dm_crit with a steel shear
        ' head and at 2*m_dm_crit without.
        If WithSteelShearHead Then
            m_ls_Acrit = Min(m_dm_crit, l_nenn)
        Else
            m_ls_Acrit = Min(2 * m_dm_crit, l_nenn)
        End If

        ' Same expression as the loop's CRdc_1_X / l * u(l), evaluated at the final distance. The
        ' GetAcrit calls after it leave m_InnerPerimeterType_Acrit matching this distance.
        m_VRdc_1_1 = m_CRdc_ucrit * m_kappa * (m_roh_crit * m_fck) ^ (1.0 / 3) * 2 * m_dm_crit / m_ls_Acrit * Get_u(m_ls_Acrit) * m_dm_crit
        m_Acrit = GetAcrit(m_ls_Acrit)
        m_ucrit_ls_Acrit = Get_u(m_ls_Acrit)

        m_Acrit_VRd_sy = GetAcrit(m_ls_Acrit)
    End Sub


    ''' <summary>
    ''' Without a steel shear head, m_dm_crit is recomputed from m_d and the penetration depth; with
    ''' one, the existing value is kept. Each case limits the loaded lengths to m_a1/m_b1 and flags
    ''' a blade column when a length is cut by more than 0.01 or the perimeter check is negative.
    ''' Results are copied to ST (lengths divided by 10), and CreateGeometryModelAction is invoked
    ''' if set.
    ''' </summary>
    Public Overrides Function IsBladeColumn() As Boolean
        If Not m_WithSteelShearHead Then
            m_dm_crit = m_d - m_hA_PenetrationDepth
        End If

        Select Case m_Fall
            Case 1
                'Kreuzförmig
                If m_A >= m_B Then
                    ' Example: m_A=1200, m_B=300, m_dm_crit=200 gives b1=300 and a1=min(600, 900,
                    ' 1200)=600; the check is 2400-1800=600, but a1 is cut, so it is a blade
                    ' column.
                    Dim m_b_1 = Min(m_B, 3 * m_dm_crit)
                    m_b1 = Min(m_b_1, m_B)
                    Dim m_a_1 = Min(2 * m_B, 6 * m_dm_crit - m_b1)
                    m_a1 = Min(m_a_1, m_A)
                Else
                    Dim m_a_1 = Min(m_A, 3 * m_dm_crit)
                    m_a1 = Min(m_a_1, m_A)
                    Dim m_b_1 = Min(2 * m_A, 6 * m_dm_crit - m_a1)
                    m_b1 = Min(m_b_1, m_B)
                End If

                ' Negative when the reduced perimeter 2*(a1+b1) exceeds 12*m_dm_crit.
                Dim crosscheckCriteria = 12 * m_dm_crit - 2 * (m_a1 + m_b1)
                m_aIsBladeColumn = Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = Abs(m_B - m_b1) > 0.01
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or crosscheckCriteria < 0.0
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10
                Me.m_IsBladeColumn = ST.IsBladeColumn

                CreateGeometryModelAction?.Invoke()

                Return ST.IsBladeColumn

            Case 2
                'A oder Ecklage
                Dim m_b_1 = Min(m_B, 3 * m_dm_crit)
                m_b1 = Min(m_b_1, m_B)
                Dim m_a_1 = Min(2 * m_B, 6 * m_dm_crit - m_b1)
                m_a1 = Min(m_a_1, m_A)

                ' The check uses the reduced b1; b1 is then reset to the full m_B, so b is never
                ' flagged in this case.
                Dim crosscheckCriteria = 11 * m_dm_crit - 2 * (m_a1 + m_b1)
                m_b1 = m_B

                m_aIsBladeColumn = Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = False
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or crosscheckCriteria < 0.0
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10
                Me.m_IsBladeColumn = ST.IsBladeColumn

                CreateGeometryModelAction?.Invoke()

                Return ST.IsBladeColumn

            Case 3
                'B oder Eckstütze
                Dim m_a_1 = Min(m_A, 3 * m_dm_crit)
                m_a1 = Min(m_a_1, m_A)
                Dim m_b_1 = Min(2 * m_A, 6 * m_dm_crit - m_a1)
                m_b1 = Min(m_b_1, m_B)

                ' Mirror of case 2: the check uses the reduced a1, then a1 is reset to m_A.
                Dim crosscheckCriteria = 11 * m_dm_crit - 2 * (m_a1 + m_b1)
                m_a1 = m_A

                m_aIsBladeColumn = False
                m_bIsBladeColumn = Abs(m_B - m_b1) > 0.01
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or crosscheckCriteria < 0.0
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10
                Me.m_IsBladeColumn = ST.IsBladeColumn

                CreateGeometryModelAction?.Invoke()

                Return ST.IsBladeColumn

            Case 9
                'Plattenrandstütze an Ecke
                Dim m_a_1 = Min(a, 3 * m_dm_crit)
                m_a1 = Min(m_a_1, a)
                Dim m_b_1 = Min(2 * a, 6 * m_dm_crit - a1)
                m_b1 = Min(m_b_1, b)

                Dim crosscheckCriteria = 11 * m_dm_crit - 2 * (m_a1 + m_b1)
                m_b1 = m_B

                m_aIsBladeColumn = Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = False
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or crosscheckCriteria < 0.0
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10
                Me.m_IsBladeColumn = ST.IsBladeColumn

                CreateGeometryModelAction?.Invoke()

                Return ST.IsBladeColumn

            Case 10
                'Plattenrandstütze
                If m_A >= m_B Then
                    Dim m_b_1 = m_B
                    m_b1 = m_b_1
                    Dim m_a_1 = Min(2 * m_B, 6 * m_dm_crit - m_b1)
                    m_a1 = Min(m_a_1, m_A)
                    ' The reduced long side is never shorter than the full short side.
                    If m_a1 < m_B Then
                        m_a1 = m_B
                    End If

                    ' Perimeter of the half-round end, b1*PI, plus the two straight sides,
                    ' 2*(a1-b1).
                    Dim crosscheckCriteria = 12 * m_dm_crit - (m_b1 * PI + 2 * (m_a1 - m_b1))
                    m_aIsBladeColumn = Abs(m_A - m_a1) > 0.01
                    m_bIsBladeColumn = Abs(m_B - m_b1) > 0.01
                    ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or crosscheckCriteria < 0.0
                    ST.a1 = m_a1 / 10
                    ST.b1 = m_b1 / 10
                    Me.m_IsBladeColumn = ST.IsBladeColumn

                    CreateGeometryModelAction?.Invoke()

                    Return ST.IsBladeColumn
                Else
                    Dim m_a_1 = m_A
                    m_a1 = m_a_1
                    Dim m_b_1 = Min(2 * m_A, 6 * m_dm_crit - m_a1)
                    m_b1 = Min(m_b_1, m_B)
                    If m_b1 < m_A Then
                        m_b1 = m_A
                    End If

                    Dim crosscheckCriteria = 12 * m_dm_crit - (m_a1 * PI + 2 * (m_b1 - m_a1))
                    m_aIsBladeColumn = Abs(m_A - m_a1) > 0.01
                    m_bIsBladeColumn = Abs(m_B - m_b1) > 0.01
                    ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or crosscheckCriteria < 0.0
                    ST.a1 = m_a1 / 10
                    ST.b1 = m_b1 / 10
                    Me.m_IsBladeColumn = ST.IsBladeColumn

                    CreateGeometryModelAction?.Invoke()

                    Return ST.IsBladeColumn
                End If

            ' Other layouts use the full lengths and are never blade columns.
            Case Else
                m_aIsBladeColumn = False
                m_bIsBladeColumn = False
                ST.IsBladeColumn = False
                Me.m_IsBladeColumn = False
                m_a1 = m_A
                m_b1 = m_B

                CreateGeometryModelAction?.Invoke()

                Return False
        End Select

    End Function

    ''' <summary>
    ''' Sets the inner, outer and tangential spacing limits. The special branch needs the
    ''' plus-service option enabled, a prefabricated slab, a bond proof other than lattice-only, and
    ''' m_Fall not 1, 5 or 10; the Nothing checks are inside AndAlso groups, so the
    ''' non-short-circuit And does not dereference Nothing.
    ''' </summary>
    Protected Overrides Sub SetDistanceLimits()
        'Greifen, die folgenden Bedingungen?
        If (PlusService IsNot Nothing AndAlso Me.PlusService.Enabled AndAlso Me.PlusService.AnchordistanceForPrefabricatedSlabAccordingToApproval) _
        And m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab And (m_BondProof IsNot Nothing AndAlso m_BondProof.BoundProofType <> Project.EBondProofTypes.LatticeGridersOnly) _
        And m_Fall <> 1 And m_Fall <> 5 And m_Fall <> 10 Then


            ' Example: m_h=250 and m_d=200 give 500, then caps of min(500,340)=340 inside and
            ' min(500,700)=500 outside.
            Select Case m_h
                Case Is <= 300
                    Me.zulElemabst = 2 * m_h
                    Me.m_S_tang_Max_Outside = 2 * m_h
                    Me.zulElemabst_Aussen = 2 * m_h
                Case Is <= 600
                    Me.zulElemabst = 600
                    Me.m_S_tang_Max_Outside = 600
                    Me.zulElemabst_Aussen = 600
                Case Else
                    Me.zulElemabst = Me.h
                    Me.m_S_tang_Max_Outside = Me.h
                    Me.zulElemabst_Aussen = Me.h
            End Select

            Me.zulElemabst = Min(Me.zulElemabst, 1.7 * m_d)
            Me.m_S_tang_Max_Outside = Min(Me.m_S_tang_Max_Outside, 3.5 * m_d)
            Me.zulElemabst_Aussen = Min(Me.zulElemabst_Aussen, 3.5 * m_d)
        Else
            Me.zulElemabst = 1.7 * m_dm_crit
            Me.m_S_tang_Max_Outside = 3.5 * m_d
            Me.zulElemabst_Aussen = 3.5 * m_d
        End If

        ' These tighter caps for foundations and bottom plates apply after either branch.
        If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Or m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
            Me.zulElemabst = Min(Me.zulElemabst, 1.5 * m_d)
            Me.m_S_tang_Max_Outside = Min(Me.m_S_tang_Max_Outside, 2 * m_d)
            Me.zulElemabst_Aussen = Min(Me.zulElemabst_Aussen, 2 * m_d)
        End If
    End Sub


    ''' <summary>
    ''' Picks the first filtered studrail arrangement whose spacing checks pass and stores it in
    ''' m_StudrailPositions; if none passes, it stays Nothing. d_check_max is m_d for the listed
    ''' kinds, 0 for any other HDBArt, and 0.8*m_d for foundations and bottom plates whatever the
    ''' kind.
    ''' </summary>
    Protected Overrides Sub Get_Typ()
        'Typ ermitteln, wenn in der Liste der HDB-Lieferprogramme einer zur Auswahl steht

        Dim d_check_max = 0.0
        Me.m_StudrailPositions = Nothing
        SetDistanceLimits()

        Select Case HDBArt
            Case EnumDictionary.eHDBArt.HDB2er3er
                d_check_max = m_d

            Case EnumDictionary.eHDBArt.HDBcomplete
                If Me.m_lsExisting < 1.13 * m_d Then
                    d_check_max = m_d
                Else
                    d_check_max = m_d
                End If

            Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                d_check_max = m_d
        End Select

        'Bei einem Einzelfundament oder einer Bodenplatte wird 0.8 * m_d als Prüfwert eingesetzt
        If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Or m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
            d_check_max = 0.8 * m_d
        End If

        m_dA = 0

        ' Saved so that a rejected arrangement can restore the stud count that Get_Stud_select may
        ' have changed.
        Dim nStud = m_nStud
        ' Drops positions whose name contains any filter entry; if that removes all of them, the
        ' full list is used.
        Dim mStudrailPositions = StudrailPosition.ListOfStudrailPositions.Where(Function(n) Not StudrailPositionsFilter.Where(Function(filterEntry) n.Name.Contains(filterEntry)).Any).ToList()

        'Alle Reihen durchsuchen und Bewehrung suchen (Wahlweise Prüfung auf ElemAbst besteht vor oder nach dem suchen ab der eingetragenen Anzahl Stützen)
        If mStudrailPositions.Count = 0 Then
            mStudrailPositions = StudrailPosition.ListOfStudrailPositions
        End If

        For i = 0 To mStudrailPositions.Count - 1

            Dim positionEntry = mStudrailPositions(i)

            ' m_Elementanzahl is set before Get_Stud_select runs for this arrangement.
            m_Elementanzahl = CheckRailsCutsPerimeter(positionEntry)

            Get_Stud_select()

            ' Only arrangements for which Get_Stud_select produced m_dA above 0.001 are checked;
            ' the others are skipped without resetting anything.
            If m_dA > 0.001 Then
                Bemess.ElemabstD = StudrailPosition.GetMaxTangentialDistance(positionEntry, d_check_max)
                Bemess.ElemabstDaus = StudrailPosition.GetMaxTangentialDistance(positionEntry, Me.m_lsExisting)

                ' Rejection clears m_dA and restores m_nStud unless the arrangement was
                ' manipulated, in which case the values stay.
                If Bemess.ElemabstD > Me.zulElemabst Then
                    If StudrailPosition.IsArrangementManipulated = False Then
                        m_dA = 0
                        m_nStud = nStud
                    End If
                ElseIf Bemess.ElemabstDaus > Me.zulElemabst_Aussen And i <> mStudrailPositions.Count - 1 Then
                    If StudrailPosition.IsArrangementManipulated = False Then
                        m_dA = 0
                        m_nStud = nStud
                    End If
                Else
                    m_StudrailPositions = positionEntry
                    Exit Sub
                End If

            End If

        Next

    End Sub

End Class
