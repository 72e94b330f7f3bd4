' Computes shear checks along control perimeters around a column in a slab and chooses stud rails
' for them, as an abstract base whose Calculation is supplied by subclasses. Start resets shared
' state, aligns the plate and column data, compares the effective depth with the entered bar
' diameters and then calls Calculation, which can combine the helpers here. Get_u and GetAcrit
' give the perimeter length and enclosed area at a distance from the column for the geometry case
' in m_Fall. Get_VRdct checks the critical perimeter, Get_erfls searches the required stud zone
' length, and Get_Typ, Get_Stud_select and the Get_Typ_Name routines pick diameters, rail layouts
' and type labels. The helpers exchange data through inherited fields such as m_Fall, m_dui,
' m_dua, m_TempPerimeterType, m_ls and m_VEd, several of which are temporarily rewritten and
' restored, so the order of calls matters.
Imports ASFrame.Extensions
Imports HDB
Imports SOLRITO.Calculation
Imports SOLRITO.Calculation.Kernel.Functions
Imports SOLRITO.Calculation.Kernel.Functions.DIN_Functions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Functions
Imports SOLRITO.DependencyRules.Contracts
Imports HDB.HDBPlugIns.Contracts
Imports SOLRITO.Project
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.TestWriter.Contracts
<Serializable()>
Public MustInherit Class DesignCodeMethodBase
    Inherits DesignCodeCalculationBase
    Implements ICalculationErrorResult
    Implements IValuesForCalculationOfPerimeter
    Implements IDefaultAnchorResults
    Implements IDefaultTypeResult

    ''' <summary>
    ''' Get_erfls calls this first and runs the static search for ls only when it returns True;
    ''' SetGet_erflsValues later merges m_lsDyn and m_erf_ua_Dyn with the static results.
    ''' </summary>
    Protected MustOverride Function Get_erfls_Dyn() As Boolean

    ' Dynamic (fatigue) load check, shared by the DIN 1045-1 and ETA calculations.
    Protected m_Basis_dyn As SOLRITO.Contracts.EnumDictionary.QdynBasis
    Protected m_Beta_dyn As Double
    Protected m_Beta_dynFak As Double
    Protected m_Beta_dynRed As Double
    Protected m_VRd_ct_a_Dyn As Double

    ' Load eccentricity from the moments, read by the SWE calculation through MyBase.
    Protected _Mx As Double
    Protected _My As Double
    Protected _ex As Double
    Protected _ey As Double
    Protected _eta As Double

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
    End Sub

#Region "NEW Area Perimeter"
#Region "max ρ per Code"

    ''' <summary>
    ''' Upper limit for the reinforcement ratio, capped at 2.0: count·fcd divided by (fyk /
    ''' m_GAMMA_S · fakt). With m_WithHDB the pair is 40 and 0.85; otherwise count is 42.5 and
    ''' m_maxRohLim picks fakt 0.85 (value 0) or 1.0 (value 1). Example: fcd 17, fyk 500 and γS 1.15
    ''' with HDB give 680 / 369.6 ≈ 1.84. If m_maxRohLim is neither 0 nor 1, fakt stays 0, the
    ''' Double division yields +Infinity for a positive numerator, and the cap returns 2.0.
    ''' </summary>
    Public Overridable ReadOnly Property max_roh As Double
        Get
            Dim retVal As Double

            Dim count As Double

            Dim fakt As Double

            If Me.m_WithHDB Then
                fakt = 0.85
                count = 40.0
            Else
                Select Case m_maxRohLim
                    Case 0
                        fakt = 0.85
                    Case 1
                        fakt = 1.0
                End Select
                count = 42.5
            End If

            retVal = Math.Min(count * Me.m_fcd / (Me.m_fyk / Me.m_GAMMA_S * fakt), 2.0)

            Return retVal

        End Get
    End Property

#End Region
#Region "Get_VRdct"

    ''' <summary>
    ''' Computes m_VRd_ct and the design shear per length m_vEdcrit_m on the critical perimeter at
    ''' 1.5·d. For edge and corner cases (2, 3, 4, 6, 7) whose edge distances all exceed 3·d, it
    ''' first tries the interior case (1, or 5 for circular) and stops there with
    ''' m_CalAsInternColumn set if that check passes. Otherwise it restores m_Fall and m_VEd and
    ''' repeats with the real case. m_Abs1052_9 flags an edge distance below d. m_VEd is left
    ''' reduced by the σ0 term, so the caller must supply the unreduced load.
    ''' </summary>
    Protected Overridable Sub Get_VRdct()
        Dim fall47 As Integer
        Dim detfallok As Boolean
        ' fall47 keeps the real case so it can be put back on both exits of the interior trial;
        ' Get_u and GetAcrit read m_Fall, so the temporary value steers them.
        fall47 = m_Fall
        detfallok = False
        m_CalAsInternColumn = False
        m_Abs1052_9 = False
        Select Case m_Fall
            Case 2
                ' Example with d = 200: m_E = 650 exceeds 600 and switches to case 1; m_E = 150 is
                ' below 200 and sets m_Abs1052_9; a value between 200 and 600 keeps case 2 with
                ' neither flag.
                If m_E > 3.0 * m_d Then
                    m_Fall = 1
                    detfallok = True
                ElseIf m_E < m_d Then
                    m_Abs1052_9 = True
                End If
            Case 3
                If m_c > 3.0 * m_d Then
                    m_Fall = 1
                    detfallok = True
                ElseIf m_c < m_d Then
                    m_Abs1052_9 = True
                End If
            Case 4
                ' Corner cases need both distances above 3·d to switch, while either distance
                ' below d sets the flag.
                If m_E > 3.0 * m_d And m_c > 3.0 * m_d Then
                    m_Fall = 1
                    detfallok = True
                ElseIf m_c < m_d Or m_E < m_d Then
                    m_Abs1052_9 = True
                End If
            Case 6
                If m_E > 3.0 * m_d Then
                    m_Fall = 5
                    detfallok = True
                ElseIf m_E < m_d Then
                    m_Abs1052_9 = True
                End If
            Case 7
                If m_E > 3.0 * m_d And m_c > 3.0 * m_d Then
                    m_Fall = 5
                    detfallok = True
                ElseIf m_c < m_d Or m_E < m_d Then
                    m_Abs1052_9 = True
                End If
        End Select
        If detfallok Then
            Dim vedsave As Double
            ' The load is saved because the σ0 reduction below changes m_VEd, and a failed
            ' interior trial must not leave that change behind.
            vedsave = m_VEd
            m_ucrit = Get_u(1.5 * m_d)
            m_VRd_ct = m_vRd_ct_m_crit * m_ucrit
            ' The reduction applies only when m_SIGMA_0 is above a tiny positive threshold, so
            ' zero or negative values leave m_VEd unchanged. Half of Acrit·σ0 is subtracted: Acrit
            ' = 1 000 000 with σ0 = 0.5 lowers m_VEd by 250 000.
            If m_SIGMA_0 > 9 / 10 ^ 7 Then
                m_Acrit = GetAcrit(1.5 * m_d)
                m_VEd = m_VEd - 1 / 2 * m_Acrit * m_SIGMA_0
            End If
            ' The check compares the load times m_BETAfak per unit perimeter length with
            ' m_vRd_ct_m_crit; m_VRd_ct is computed but not compared here.
            m_VEd_BetaFak = m_VEd * m_BETAfak
            m_vEdcrit_m = m_VEd_BetaFak / m_ucrit
            If m_vEdcrit_m <= m_vRd_ct_m_crit Then
                ' Die Anordnung funktioniert wie eine Innenstütze am Bauteilrand.
                m_CalAsInternColumn = True

                ' m_TempPerimeterType was set by the Get_u call above for the interior case, so
                ' the stored inner perimeter type describes the trial perimeter.
                m_InnerPerimeterType = CType(m_TempPerimeterType, Contracts.EnumDictionary.PerimeterType)
                m_Fall = fall47
                Exit Sub
            End If
            m_Fall = fall47
            m_VEd = vedsave
        End If

        ' Regular path with the real case, reached when no interior trial was made or when it
        ' failed.
        m_ucrit = Get_u(1.5 * m_d)
        m_VRd_ct = m_vRd_ct_m_crit * m_ucrit

        If m_SIGMA_0 > 9 / 10 ^ 7 Then
            m_Acrit = GetAcrit(1.5 * m_d)
            m_VEd = m_VEd - 1 / 2 * m_Acrit * m_SIGMA_0
        End If

        m_VEd_BetaFak = m_VEd * m_BETAfak
        m_vEdcrit_m = m_VEd_BetaFak / m_ucrit
        m_InnerPerimeterType = CType(m_TempPerimeterType, Contracts.EnumDictionary.PerimeterType)
    End Sub

#End Region
#Region "Get_du_holes"

    ''' <summary>
    ''' Sums the length deductions of the openings into m_dui. The distance is divided by 10 before
    ''' the opening service recomputes each opening's dui, and each dui is multiplied by 10 when
    ''' added, so m_dui is in the same unit as lp. The collection is walked from 1 to Count; with no
    ''' openings m_dui is 0. affin is passed through to the opening service.
    ''' </summary>
    Protected Overridable Sub Get_du_holes(ByVal lp As Double, Optional ByVal affin As Boolean = True)
        m_dui = 0.0

        If Öffnungen.Count > 0 Then
            CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_delta_ui(lp / 10.0, affin)
            For i As Integer = 1 To Öffnungen.Count
                m_dui = m_dui + Öffnungen(i).dui * 10.0
            Next i
        End If
    End Sub

#End Region
#Region "Get_u"

    ''' <summary>
    ''' Returns the length of the control perimeter at distance ls around the column for the case in
    ''' m_Fall, less the opening deduction. As side effects it sets m_TempPerimeterType to the shape
    ''' chosen and leaves in m_dui the deduction of that shape, which Get_ua and
    ''' GetInnerPerimeterType rely on. For a case outside 1 to 10 it returns 0 and changes neither
    ''' field.
    ''' </summary>
    Protected Overridable Function Get_u(ByVal ls As Double) As Double
        Dim retVal As Double
        Dim u1 As Double
        Dim u2 As Double
        Select Case m_Fall
            'congruency of  plate and column with distance--> always an inner column as outer column is sliding failure
            Case 1
                Get_du_holes(ls, False)
                ' Example: m_a1 = 300, m_b1 = 400, ls = 300 and no openings give 2·700 + 600π ≈
                ' 3284.96.
                retVal = 2.0 * (m_a1 + m_b1) + 2.0 * ls * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn

                'edge column with and without distance
                'Distance to the longer side
            Case 2
                Get_du_holes(ls, False) 'complete circle--> inner column
                retVal = 2.0 * (m_a1 + m_b1) + 2.0 * ls * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
                ' Every branch first computes the full circle around the column, then tries the
                ' edge-bounded alternatives and keeps the smallest perimeter. m_dui must match the
                ' perimeter finally chosen, so the deduction of the perimeter kept so far is stored
                ' in u2 and put back whenever an alternative is rejected.
                u2 = m_dui
                Get_du_holes(ls, True) 'u-shaped perimeter--> outer column
                ' With m_a1 = 300, m_B = 400, m_E = 200 and ls = 300 the U shape is 300 + 1200 +
                ' 300π ≈ 2442.48, shorter than the 3284.96 full ring, so the outer-column shape is
                ' kept.
                u1 = m_a1 + 2 * (m_B + m_E) + ls * Math.PI - m_dui
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumn
                Else
                    m_dui = u2
                End If

                'Distance to the shorter side
            Case 3
                Get_du_holes(ls, False)
                retVal = 2.0 * (m_a1 + m_b1) + 2.0 * ls * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
                u2 = m_dui
                ' u-förmiger Rundschnitt
                Get_du_holes(ls, True)
                u1 = m_b1 + 2 * (m_A + m_c) + ls * Math.PI - m_dui
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumn
                Else
                    m_dui = u2
                End If

                'edge or corner column close to the edge of the plate
            Case 4
                Get_du_holes(ls, False)
                ' The full ring here uses the real sides m_A and m_B rather than the clamped m_a1
                ' and m_b1.
                retVal = 2.0 * (m_A + m_B) + 2.0 * ls * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
                u2 = m_dui
                Get_du_holes(ls, True)
                ' Corner shape: both sides, both edge distances and a quarter circle of radius ls,
                ' that is π·ls/2.
                u1 = m_A + m_B + m_c + m_E + ls * Math.PI / 2.0 - m_dui
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterCornerColumn
                    ' Further alternatives follow in this case, so u2 moves to the accepted
                    ' deduction; a later rejection then restores this shape's deduction rather
                    ' than the full ring's.
                    u2 = m_dui
                Else
                    m_dui = u2
                End If

                ' Save_Fall and Restore_Fall on InRS bracket each alternative's opening deduction
                ' so it is computed under the named case; each Save_Fall here is matched by
                ' Restore_Fall before the comparison.
                InRS.Save_Fall("fall2")
                Get_du_holes(ls, True)
                u1 = m_A + 2 * (m_B + m_E) + ls * Math.PI - m_dui
                InRS.Restore_Fall()

                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumnE
                    u2 = m_dui
                Else
                    m_dui = u2
                End If

                InRS.Save_Fall("fall3")
                Get_du_holes(ls, True) 'u-shaped perimeter
                u1 = m_B + 2 * (m_A + m_c) + ls * Math.PI - m_dui
                InRS.Restore_Fall()
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumnC
                Else
                    m_dui = u2
                End If

                'circular column
            Case 5
                Get_du_holes(ls, False)
                ' Circular column of diameter m_A: the ring has diameter m_A + 2·ls, e.g. 400 and
                ' ls = 300 give 1000π ≈ 3141.59.
                retVal = (m_A + 2 * ls) * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
                'edge column with and without
            Case 6
                Get_du_holes(ls, False)
                retVal = (m_A + 2 * ls) * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
                u2 = m_dui
                Get_du_holes(ls, True)
                ' Half ring plus the diameter and two legs of length m_E.
                u1 = (m_A + 2 * ls) * Math.PI / 2.0 + m_A + 2 * m_E - m_dui
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumn
                Else
                    m_dui = u2
                End If

            Case 7
                Get_du_holes(ls, False)
                retVal = (m_A + 2 * ls) * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
                u2 = m_dui
                Get_du_holes(ls, True)
                ' Quarter ring plus the diameter and both edge distances; the two half-ring
                ' alternatives after it are each bracketed with Save_Fall("fall6").
                u1 = (m_A + 2 * ls) * Math.PI / 4.0 + m_A + m_c + m_E - m_dui
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterCornerColumn
                    u2 = m_dui
                Else
                    m_dui = u2
                End If

                InRS.Save_Fall("fall6")
                Get_du_holes(ls, True)
                u1 = (m_A + 2.0 * ls) * Math.PI / 2.0 + m_A + 2.0 * m_E - m_dui
                InRS.Restore_Fall()
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumnE
                    u2 = m_dui
                Else
                    m_dui = u2
                End If

                InRS.Save_Fall("fall6")
                Get_du_holes(ls, True)
                u1 = (m_A + 2.0 * ls) * Math.PI / 2.0 + m_A + 2.0 * m_c - m_dui
                InRS.Restore_Fall()
                If u1 < retVal Then
                    retVal = u1
                    m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumnC
                Else
                    m_dui = u2
                End If

                'Bladecolumns
            Case 8
                Get_du_holes(ls, True)
                ' Blade column: two lengths m_A plus a quarter circle of radius ls, with the
                ' affine deduction and no alternative shape.
                retVal = 2 * m_A + ls * Math.PI / 2 - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.BladeColumn

                ' Mittelanschluss Zugstrebe mit Lochrand
            Case 9
                ' Bei verdrehter Lage werden A und B vertauscht angesetzt.
                If Not (m_Fall9Twisted) Then
                    Get_du_holes(ls)
                Else
                    Dim Sta_dui_Status As Double = m_A
                    Dim Sta_duf_Status As Double = m_B
                    Dim Ust_dui_Status As Double = m_a1
                    Dim Ust_duf_Status As Double = m_b1
                    ' ST receives the swapped dimensions, divided by 10, with case "fall3" and is
                    ' pushed to InRS, so the deduction is computed for the turned geometry;
                    ' afterwards the unswapped values with "fall9" are written and pushed again.
                    ST.d = Sta_duf_Status / 10.0
                    ST.b = Sta_dui_Status / 10.0
                    ST.a1 = Ust_duf_Status / 10.0
                    ST.b1 = Ust_dui_Status / 10.0
                    ST.Fall = "fall3"
                    InRS.SetValue(ST, PL)
                    Get_du_holes(ls)
                    ST.d = Sta_dui_Status / 10.0
                    ST.b = Sta_duf_Status / 10.0
                    ST.a1 = Ust_dui_Status / 10.0
                    ST.b1 = Ust_duf_Status / 10.0
                    ST.Fall = "fall9"
                    InRS.SetValue(ST, PL)
                End If
                ' The perimeter formula is the same for both orientations; only the deduction
                ' depends on m_Fall9Twisted.
                retVal = m_a1 + 2 * m_B + ls * Math.PI - m_dui
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.Tension

                ' Mittelanschluss Zugstrebe mit Lochrand Fall neu
            Case 10
                ' Example with m_A ≥ m_B: m_a1 = 600, m_b1 = 300 and ls = 300 give 900π + 600 ≈
                ' 3427.43. Both branches take the same deduction.
                If m_A >= m_B Then
                    Get_du_holes(ls)
                    retVal = (m_b1 + 2 * ls) * Math.PI + 2 * (m_a1 - m_b1) - m_dui
                Else
                    Get_du_holes(ls)
                    retVal = (m_a1 + 2 * ls) * Math.PI + 2 * (m_b1 - m_a1) - m_dui
                End If
                m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn

        End Select
        Return retVal
    End Function

#End Region
#Region "GetAcrit"


    ''' <summary>
    ''' Returns the area enclosed by the perimeter at distance lw_crit for the case in m_Fall. For
    ''' edge and corner cases the edge-bounded area is compared with the full-ring area z and the
    ''' smaller is kept; this choice is made separately from the one in Get_u. Case 1 uses the
    ''' clamped m_a1 and m_b1, the other rectangular cases m_A and m_B. Example case 1: m_a1 = 300,
    ''' m_b1 = 400, lw_crit = 300 give 120 000 + 420 000 + 90 000π ≈ 822 743. Case 10 and unlisted
    ''' cases return 0.
    ''' </summary>
    Protected Overridable Function GetAcrit(ByVal lw_crit As Double) As Double
        Dim Acrit As Double
        Dim z As Double

        Select Case m_Fall
            Case 1
                Acrit = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2.0
            Case 2
                Acrit = m_A * m_B + lw_crit * (m_A + 2 * m_B) + m_E * (m_A + 2 * lw_crit) + Math.PI * lw_crit ^ 2 / 2
                z = m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2.0
                If z < Acrit Then Acrit = z
            Case 3
                Acrit = m_A * m_B + lw_crit * (2 * m_A + m_B) + m_c * (m_B + 2 * lw_crit) + Math.PI * lw_crit ^ 2 / 2
                z = m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2.0
                If z < Acrit Then Acrit = z
            Case 4
                Acrit = m_A * m_B + lw_crit * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + Math.PI * lw_crit ^ 2 / 4
                z = m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2.0
                If z < Acrit Then Acrit = z
            Case 5
                Acrit = Math.PI * (m_A / 2 + lw_crit) ^ 2
            Case 6
                Acrit = Math.PI * (m_A / 2 + lw_crit) ^ 2.0 / 2.0 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
                z = Math.PI * (m_A / 2 + lw_crit) ^ 2
                If z < Acrit Then Acrit = z
            Case 7
                Acrit = Math.PI * (m_A / 2 + lw_crit) ^ 2.0 / 4.0 + (lw_crit + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
                z = Math.PI * (m_A / 2 + lw_crit) ^ 2
                If z < Acrit Then Acrit = z
            Case 8
                Acrit = m_B * (2.0 * m_A - m_B) + 2 * m_A * lw_crit + Math.PI * lw_crit ^ 2.0 / 4.0
            Case 9
                If Not (m_Fall9Twisted) Then
                    'BluePage 49 links
                    Acrit = m_A * m_B + lw_crit * (m_A + 2 * m_B) + Math.PI * lw_crit ^ 2.0 / 2.0
                Else
                    'BluePage 49 rechts
                    Acrit = m_A * m_B + lw_crit * (2 * m_A + m_B) + Math.PI * lw_crit ^ 2.0 / 2.0
                End If
        End Select

        Return Acrit
    End Function

#End Region
#End Region
#Region "Get_Arrangement"
    ''' <summary>
    ''' Tries element counts from a to B in steps of Step_. For each count Get_Stud_select picks a
    ''' diameter; when one is found, Bem_Elementabstand computes the spacings, and an inner spacing
    ''' above zulElemabst or an outer one above zulElemabst_Aussen moves to the next arrangement
    ''' number before the count grows. When no diameter fits, Get_Stud_select advances m_anord
    ''' itself. Returns True at the first count whose spacings fit, leaving it in m_Elementanzahl;
    ''' on False the count has passed B. Example: (8, 20, 4) tries 8, 12, 16 and 20.
    ''' </summary>
    Protected Overridable Function Get_Arrangement(ByVal a As Integer, ByVal B As Integer, ByVal Step_ As Byte) As Boolean
        Dim detok As Boolean

        detok = False
        m_dA = 0
        m_Elementanzahl = a
        While m_Elementanzahl <= B
            Get_Stud_select()
            If m_dA > 0.001 Then
                Bem_Elementabstand()
                If Bemess.ElemabstD > zulElemabst Then
                    m_anord = m_anord + 1
                ElseIf Bemess.ElemabstDaus > zulElemabst_Aussen Then
                    m_anord = m_anord + 1
                Else
                    detok = True
                    Exit While
                End If
            End If
            m_Elementanzahl = m_Elementanzahl + Step_
        End While

        Return detok
    End Function

#End Region
#Region "Check_Arrangement"
    Protected Overridable Sub Check_Arrangement(Optional ByVal DeltaElementanzahl As Byte = 1)
        ' Fallback after a failed search: when the last inner spacing fitted and a diameter above
        ' 1 was found, it steps back one arrangement number and DeltaElementanzahl elements;
        ' otherwise it clears m_dA so callers see no result.
        If Bemess.ElemabstD <= zulElemabst And m_dA > 1 Then
            m_anord = m_anord - 1
            m_Elementanzahl = m_Elementanzahl - DeltaElementanzahl
        Else
            m_dA = 0
        End If
    End Sub

#End Region
#Region "Get_Stud_select"
    ''' <summary>
    ''' Picks a stud diameter m_dA for the area per element, m_AsC divided by m_Elementanzahl. m_dA
    ''' stays 0 when nothing fits, and then m_anord is advanced so arrangement searches move on,
    ''' except that the "Sonder" group stops at 100. Elementteilung is reset to 1 and set to 2 only
    ''' for split elements. A zero m_Elementanzahl gives an infinite or NaN quotient, which matches
    ''' no threshold and lands in Case Else.
    ''' </summary>
    Protected Overridable Sub Get_Stud_select()
        Dim Asvorh As Double
        Asvorh = m_AsC / m_Elementanzahl
        Elementteilung = 1
        m_dA = 0
        If Not (m_Is3Stud) Then

            Dim caseSelector As Boolean = True

            ' Comparing True with each Case expression takes the first Case that holds, so with
            ' ascending thresholds the smallest enabled diameter whose limit covers Asvorh wins;
            ' reordering the Cases changes the result.
            Select Case caseSelector

                Case Asvorh <= 157.07963267948966 And m_select10
                    m_dA = 10

                Case Asvorh <= 226.1946710584651 And m_select12
                    m_dA = 12

                Case Asvorh <= 307.8760800517997 And m_select14
                    m_dA = 14

                Case Asvorh <= 402.1238596594935 And m_select16
                    m_dA = 16

                Case Asvorh <= 508.93800988154646 And m_select18
                    m_dA = 18

                Case Asvorh <= 628.3185307179587 And m_select20
                    m_dA = 20

                Case Asvorh <= 904.7786842338604 And m_select24
                    m_dA = 24

                ' Second band for 24, divided by m_AscCorrection: with m_ThreeStudC_accept it
                ' raises m_nStud by one and uses a split element, or leaves with m_dA = 0 once
                ' m_max_nStud is reached. It is tested before the single 25 band, so with both
                ' enabled and m_AscCorrection = 1 an Asvorh of 950 ends here rather than at 25.
                Case Asvorh <= 1357.1680263507906 / m_AscCorrection And m_select24
                    If m_ThreeStudC_accept Then
                        If m_nStud < m_max_nStud Then
                            m_nStud = m_nStud + 1
                            m_dA = 24
                            Elementteilung = 2
                        Else
                            Exit Sub
                        End If
                    Else
                        If m_Anordnungsgruppe = "Sonder" And m_anord >= 100 Then Exit Sub
                        m_anord = m_anord + 1
                    End If

                Case Asvorh <= 981.7477042468104 And m_select25
                    m_dA = 25

                Case Asvorh <= 1472.6215563702156 / m_AscCorrection And m_select25
                    If m_ThreeStudC_accept Then
                        If m_nStud < m_max_nStud Then
                            m_nStud = m_nStud + 1
                            m_dA = 25
                            Elementteilung = 2
                        Else
                            Exit Sub
                        End If
                    Else
                        If m_Anordnungsgruppe = "Sonder" And m_anord >= 100 Then Exit Sub
                        m_anord = m_anord + 1
                    End If

                Case Else
                    If m_Anordnungsgruppe = "Sonder" And m_anord >= 100 Then Exit Sub
                    m_anord = m_anord + 1
            End Select
        Else
            ' Three-stud mode offers only split elements of 20, 24 or 25, each band divided by
            ' m_AscCorrection.
            Select Case True
                Case Asvorh <= 942.4777960769379 / m_AscCorrection And m_select20
                    m_dA = 20
                    Elementteilung = 2
                Case Asvorh <= 1357.1680263507906 / m_AscCorrection And m_select24
                    m_dA = 24
                    Elementteilung = 2
                Case Asvorh <= 1472.6215563702156 / m_AscCorrection And m_select25
                    m_dA = 25
                    Elementteilung = 2
                Case Else
                    If m_Anordnungsgruppe = "Sonder" And m_anord >= 100 Then Exit Sub
                    m_anord = m_anord + 1
            End Select
        End If
    End Sub

#End Region
#Region "Bem_Elementabstand"
    ''' <summary>
    ''' Bemess receives the current element count, arrangement number and lengths; callers then read
    ''' the resulting spacings from Bemess.ElemabstD and Bemess.ElemabstDaus.
    ''' </summary>
    Protected Overridable Sub Bem_Elementabstand()
        Bemess.Bem_Elementabstand(HDBArt, m_d, m_lsExisting, m_ld, m_anord, m_Elementanzahl)
    End Sub

#End Region
#Region "SetDistanceLimits"

    ''' <summary>
    ''' Spacing limits as multiples of d: 1.7·d inside and 3.5·d outside, e.g. 340 and 700 for d =
    ''' 200. Get_Typ calls this first; ElementMarginInside and ElementMarginOutside report the
    ''' values.
    ''' </summary>
    Protected Overridable Sub SetDistanceLimits()
        zulElemabst = 1.7 * m_d
        m_S_tang_Max_Outside = 3.5 * m_d
        zulElemabst_Aussen = 3.5 * m_d
    End Sub

#End Region
    ''' <summary>
    ''' Chooses the first stud rail layout whose rails fit. ls is the zone length for the inner
    ''' spacing check and depends on HDBArt; an unlisted HDBArt leaves it 0. Each candidate's
    ''' element count is the number of rails crossing the ucrit perimeter; once a diameter is found,
    ''' the largest tangential spacing at ls must not exceed zulElemabst and the one at m_lsExisting
    ''' must not exceed zulElemabst_Aussen, the latter being waived for the last candidate. When
    ''' none is accepted m_StudrailPositions stays Nothing.
    ''' </summary>
    Protected Overridable Sub Get_Typ()
        m_StudrailPositions = Nothing

        SetDistanceLimits

        Dim ls As Double
        Select Case HDBArt
            Case EnumDictionary.eHDBArt.HDB2er3er
                ' Example: m_ld = 100 gives ls = 150; for HDBcomplete the 1.5·m_ld value is used
                ' only while m_lsExisting is below 1.13·d, otherwise ls = d.
                ls = 1.5 * m_ld
            Case EnumDictionary.eHDBArt.HDBcomplete
                If m_lsExisting < 1.13 * m_d Then
                    ls = 1.5 * m_ld
                Else
                    ls = m_d
                End If
            Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                ls = m_d
            Case Else
        End Select

        m_dA = 0
        ' Get_Stud_select can raise m_nStud for split elements, so the starting count is kept to
        ' undo that when a candidate is rejected.
        Dim nStudStart = m_nStud
        ' A layout is dropped when its Name contains any string in StudrailPositionsFilter, filled
        ' in SetValues; if the filter removes every layout, the unfiltered list is used.
        Dim StudrailList As List(Of IStudrailPositions) = StudrailPosition.ListOfStudrailPositions _
                                .Where(Function(x) Not StudrailPositionsFilter.Where(Function(y) x.Name.IndexOf(y) > -1).Any).ToList
        If StudrailList.Count = 0 Then
            StudrailList = StudrailPosition.ListOfStudrailPositions
        End If

        For i As Integer = 0 To StudrailList.Count - 1
            Dim studrailPositions As IStudrailPositions = StudrailList(i)
            m_Elementanzahl = CheckRailsCutsPerimeter(studrailPositions)
            Get_Stud_select()
            If m_dA > 0.001 Then
                ' The spacings are written into Bemess, so after the loop Bemess holds those of
                ' the last candidate examined.
                Bemess.ElemabstD = StudrailPosition.GetMaxTangentialDistance(studrailPositions, ls)
                Bemess.ElemabstDaus = StudrailPosition.GetMaxTangentialDistance(studrailPositions, m_lsExisting)
                If Bemess.ElemabstD > zulElemabst Then
                    ' With IsArrangementManipulated set, m_dA and m_nStud keep the rejected
                    ' candidate's values and the loop goes on.
                    If Not (StudrailPosition.IsArrangementManipulated) Then
                        m_dA = 0
                        m_nStud = nStudStart
                    End If
                ElseIf Bemess.ElemabstDaus > zulElemabst_Aussen And Not (i = StudrailList.Count - 1) Then
                    If Not (StudrailPosition.IsArrangementManipulated) Then
                        m_dA = 0
                        m_nStud = nStudStart
                    End If
                Else
                    m_StudrailPositions = studrailPositions
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Chooses element count and arrangement number by group. With m_anord = 100, each
    ''' m_Anordnungsgruppe runs a fixed sequence of Get_Arrangement searches with its own starting
    ''' arrangement numbers and count ranges, records m_nSecCorner on success and falls back to
    ''' Check_Arrangement otherwise. With any other m_anord the current m_Elementanzahl is taken as
    ''' given and only a diameter and spacings are computed. The spacing limits are set here
    ''' directly instead of through SetDistanceLimits.
    ''' </summary>
    Protected Overridable Sub Get_Typ_ALT()
        Dim ls As Double
        Dim aPlus1, BLength As Double

        zulElemabst = 1.7 * m_d

        m_S_tang_Max_Outside = 3.5 * m_d
        zulElemabst_Aussen = 3.5 * m_d

        If m_anord = 100 Then
            Select Case m_Anordnungsgruppe
                Case "A"
                    If Not (m_aIsBladeColumn) And Not (m_bIsBladeColumn) Then
                        ' Example: m_A = 400, m_B = 300 is below 480 and starts at arrangement 1
                        ' with 8 to 20 elements in steps of 4; m_A = 600 takes the other branch
                        ' with arrangement 105 and 10 to 20 in steps of 2.
                        If m_A < 1.6 * m_B Then
                            m_anord = 1
                            If Get_Arrangement(8, 20, 4) Then
                                m_nSecCorner = 8
                                Exit Sub
                            End If
                            m_anord = 48
                            If Get_Arrangement(12, 24, 4) Then
                                m_nSecCorner = 12
                                Exit Sub
                            End If
                            Check_Arrangement(4)
                            Exit Sub
                        Else
                            m_anord = 105
                            If Get_Arrangement(10, 20, 2) Then
                                m_nSecCorner = 8
                            Else
                                m_anord = 152
                                If Get_Arrangement(14, 24, 2) Then
                                    m_nSecCorner = 12
                                Else
                                    Check_Arrangement(4)
                                End If
                            End If
                        End If
                    Else
                        ' Variable.d and Variable.b are replaced by half the clamped length of a
                        ' blade side for the spacing calculation, so the saved values are written
                        ' back on every exit of this branch.
                        Dim d_Safe As Double = Variable.d
                        Dim b_safe As Double = Variable.b

                        If m_aIsBladeColumn Then Variable.d = m_a1 / 2.0
                        If m_bIsBladeColumn Then Variable.b = m_b1 / 2.0
                        ' Exactly one blade side uses arrangements 20 and 55 with steps of 2; two
                        ' blade sides use 30 and 59 with steps of 4.
                        If (Not (m_aIsBladeColumn) And m_bIsBladeColumn) Or (m_aIsBladeColumn And Not (m_bIsBladeColumn)) Then
                            m_anord = 20
                            If Get_Arrangement(10, 16, 2) Then
                                m_nSecCorner = 8
                                Variable.d = d_Safe
                                Variable.b = b_safe
                                Exit Sub
                            End If
                            m_anord = 55
                            If Get_Arrangement(14, 20, 2) Then
                                m_nSecCorner = 12
                                Variable.d = d_Safe
                                Variable.b = b_safe
                                Exit Sub
                            End If
                            Check_Arrangement()
                        Else
                            m_anord = 30
                            If Get_Arrangement(12, 20, 4) Then
                                m_nSecCorner = 4
                                Variable.d = d_Safe
                                Variable.b = b_safe
                                Exit Sub
                            End If
                            m_anord = 59
                            If Get_Arrangement(16, 24, 4) Then
                                m_nSecCorner = 8
                                Variable.d = d_Safe
                                Variable.b = b_safe
                                Exit Sub
                            End If
                            Check_Arrangement()
                        End If
                        Variable.d = d_Safe
                        Variable.b = b_safe
                    End If
                Case "C"
                    m_anord = 11
                    ' GoTo Anord_bestimmt jumps to the label at the end of the Sub, which only
                    ' leaves it.
                    If Get_Arrangement(8, 16, 2) Then GoTo Anord_bestimmt
                    Check_Arrangement(2)
                Case "D"
                    ' Case 9 uses arrangements 40 and 62, other cases 20 and 55, with the same
                    ' count ranges.
                    If m_Fall = 9 Then
                        m_anord = 40
                        If Get_Arrangement(5, 8, 1) Then
                            m_nSecCorner = 4

                        Else
                            m_anord = 62
                            If Get_Arrangement(7, 10, 1) Then
                                m_nSecCorner = 6
                            Else
                                Check_Arrangement()

                            End If
                        End If
                    Else
                        m_anord = 20
                        If Get_Arrangement(5, 8, 1) Then
                            m_nSecCorner = 4
                        Else
                            m_anord = 55
                            If Get_Arrangement(7, 10, 1) Then
                                m_nSecCorner = 6
                            Else
                                Check_Arrangement()
                            End If
                        End If
                    End If
                Case "E"
                    m_anord = 25
                    If Get_Arrangement(5, 8, 1) Then GoTo Anord_bestimmt
                    Check_Arrangement()
                Case "F"

                    ' Case 8 uses arrangements 45 then 66, other cases 30 then 59.
                    If m_Fall = 8 Then
                        m_anord = 45
                    Else
                        m_anord = 30
                    End If

                    If Get_Arrangement(3, 5, 1) Then
                        m_nSecCorner = 1
                    Else

                        If m_Fall = 8 Then
                            m_anord = 66
                        Else
                            m_anord = 59
                        End If
                        If Get_Arrangement(4, 6, 1) Then
                            m_nSecCorner = 2
                        Else
                            Check_Arrangement()
                        End If
                    End If
                Case "G"
                    m_anord = 35
                    If Get_Arrangement(3, 5, 1) Then GoTo Anord_bestimmt
                    Check_Arrangement()
                Case "O"
                    ' ls here depends on m_HDBcompleteAs2er3er rather than on m_lsExisting as in
                    ' Get_Typ; an unlisted HDBArt leaves ls at 0.
                    Select Case HDBArt
                        Case Kernel.EnumDictionary.eHDBArt.HDB2er3er
                            ls = 1.5 * m_ld
                        Case Kernel.EnumDictionary.eHDBArt.HDBcomplete
                            If m_HDBcompleteAs2er3er Then
                                ls = 1.5 * m_ld
                            Else
                                ls = m_d
                            End If
                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                            ls = m_d
                        Case Else
                    End Select

                    aPlus1 = m_A - m_B
                    ' Formel nach dem Cosinussatz mit Alfa=45°
                    If zulElemabst >= Math.Sqrt(((m_A - m_B) / 2 - (m_B / 2 + ls) * Math.Sin(-Math.PI / 4)) ^ 2 + ((m_B / 2 + ls) * (1 - Math.Cos(-Math.PI / 4))) ^ 2) Then
                        ' When the inner limit covers that diagonal distance, arrangement 70
                        ' searches 8 to 16 elements; otherwise arrangement 80 searches counts
                        ' raised by c26.
                        m_anord = 70
                        If Get_Arrangement(8, 16, 2) Then GoTo Anord_bestimmt
                        Check_Arrangement(2)
                    Else
                        Dim c26 As Integer
                        ' c26 adds two elements per whole zulElemabst in m_A − m_B: 900 and 300
                        ' with zulElemabst = 340 give Int(1.76) = 1, so c26 = 2 and counts 12 to
                        ' 20.
                        c26 = CInt(2 * Int((aPlus1) / zulElemabst))
                        m_anord = 80
                        If Get_Arrangement(10 + c26, 18 + c26, 2) Then GoTo Anord_bestimmt
                        Check_Arrangement(2)
                    End If
                Case "U"
                    BLength = m_A - m_B / 2
                    Dim c26 As Integer
                    ' Same rule with m_A − m_B/2: 900 and 300 with zulElemabst = 340 give
                    ' Int(750/340) = 2, c26 = 4, counts 9 to 13.
                    c26 = CInt(2 * Int((BLength) / zulElemabst))
                    m_anord = 90
                    If Get_Arrangement(5 + c26, 9 + c26, 1) Then GoTo Anord_bestimmt
                    Check_Arrangement()
                Case "Sonder"
                    ' "Sonder" takes the current element count without searching.
                    Get_Stud_select()
                    Bem_Elementabstand()
                    Exit Sub
            End Select
        Else
            Get_Stud_select()
            ' m_nSecCorner is one less than the given element count.
            m_nSecCorner = m_Elementanzahl - 1
            If m_aIsBladeColumn Or m_bIsBladeColumn Then
                Dim d_Safe As Double = Variable.d
                Dim b_safe As Double = Variable.b

                If m_aIsBladeColumn Then Variable.d = m_a1 / 2.0
                If m_bIsBladeColumn Then Variable.b = m_b1 / 2.0

                Bem_Elementabstand()

                Variable.d = d_Safe
                Variable.b = b_safe
            Else
                Bem_Elementabstand()
            End If
        End If
Anord_bestimmt:
    End Sub

    ''' <summary>
    ''' Builds the type labels m_typinnen and m_typaussen and the element lengths from m_dA, m_ha,
    ''' m_ld and m_nStud. For whole elements (Elementteilung 1) m_nStud from 2 to 9 maps to an inner
    ''' element of 2 or 3 spacings of m_ld and outer elements of 2-spacing pieces; other counts
    ''' leave labels and lengths unchanged. For split elements the spacings start with 0.35·d and
    ''' two 0.325·d and continue with 0.5·d or 0.75·d, plus an end length m_lu of 75.
    ''' </summary>
    Protected Overridable Sub Get_Typ_Name()
        m_typ = "HDB-" & m_dA & "/"
        Dim Grundtyp As String = "HDB-" & m_dA & "/"
        If Elementteilung = 1 Then
            'Innen und Außenstreifen
            If m_nStud = 2 Then
                m_lel1 = 2 * m_ld
                m_lel2 = 0
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "--"
            ElseIf m_nStud = 3 Then
                m_lel1 = 3 * m_ld
                m_lel2 = 0
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "--"
            ElseIf m_nStud = 4 Then 'HDB-14/250-3/2d,2d
                ' Example: m_dA = 14, m_ha = 250, m_ld = 100 and m_nStud = 4 give m_typinnen
                ' "HDB-14/250-2/200" and the same text for m_typaussen.
                m_lel1 = 2 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = Grundtyp & m_ha & "-2/" & m_lel2
            ElseIf m_nStud = 5 Then
                m_lel1 = 2 * m_ld
                m_lel2 = 3 * m_ld
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = Grundtyp & m_ha & "-3/" & m_lel2
            ElseIf m_nStud = 6 Then 'HDB-14/250-4/2d,2d,2d
                m_lel1 = 2 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "2 x " & Grundtyp & m_ha & "-2/" & m_lel2
            ElseIf m_nStud = 7 Then
                m_lel1 = 3 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "2 x " & Grundtyp & m_ha & "-2/" & m_lel2
            ElseIf m_nStud = 8 Then
                m_lel1 = 2 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 2 * m_ld
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "3 x " & Grundtyp & m_ha & "-2/" & m_lel2
            ElseIf m_nStud = 9 Then
                m_lel1 = 3 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 2 * m_ld
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "3 x " & Grundtyp & m_ha & "-2/" & m_lel2

            End If
        ElseIf Elementteilung = 2 Then
            ' lz is used at indexes 1 to 12, so m_nStud must not exceed 12.
            Dim lz(12) As Double
            Dim k As Integer
            m_SK = False
            m_lu = 75
            If m_Small_Interval Then
                ' Example: d = 200 without m_Small_Interval gives 70 + 2·65 + (m_nStud − 3)·150;
                ' for m_nStud = 4 that is 350, plus m_lu 75 makes 425, and with m_dA = 24 and m_ha
                ' = 250 the label is "HDB-24/250-4/425 (70/65/65/1x150/75)" before "1x" is
                ' removed.
                m_lel1 = Math.Round(0.35 * m_d) + 2 * Math.Round(0.325 * m_d) + (m_nStud - 3) * Math.Round(0.5 * m_d)
            Else
                m_lel1 = Math.Round(0.35 * m_d) + 2 * Math.Round(0.325 * m_d) + (m_nStud - 3) * Math.Round(0.75 * m_d)
            End If
            m_lel1 = m_lel1 + m_lu
            lz(1) = Math.Round(0.35 * m_d)
            lz(2) = Math.Round(0.325 * m_d)
            lz(3) = lz(2)
            If m_Small_Interval Then
                For k = 4 To m_nStud
                    lz(k) = Math.Round(0.5 * m_d)
                Next
            Else
                For k = 4 To m_nStud
                    lz(k) = Math.Round(0.75 * m_d)
                Next
            End If
            m_l1 = lz(1)
            m_l2 = lz(2)
            m_l3 = lz(3)
            m_l4 = lz(4)
            m_l5 = lz(5)
            m_l6 = lz(6)
            m_l7 = lz(7)
            m_l8 = lz(8)
            m_l9 = lz(9)
            m_l10 = lz(10)
            m_l11 = lz(11)
            m_l12 = lz(12)
            m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
            If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & (m_nStud - 3) & "x" & m_l4
            m_typaussen = "--"
            m_typinnen = m_typinnen & "/" & m_lu & ")"
            ' Removing "1x" shows a single repeated spacing as its bare value.
            m_typinnen = Replace(m_typinnen, "1x", "")
            m_lel2 = 0
            m_lel3 = 0
            m_lel4 = 0
            m_l = m_lel1
        End If
        ' m_l is the total of the four element lengths; for split elements only m_lel1 is
        ' non-zero.
        m_l = m_lel1 + m_lel2 + m_lel3 + m_lel4
        ' m_SK is set by Get_Stud_ha_ld when it had to change m_ld; it appends the spacing list to
        ' labels with 2 or 3 spacings. The split branch above resets m_SK to False before this
        ' test.
        If m_SK Then
            If m_typinnen.Contains("-2/") Then
                m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")"
            End If
            If m_typinnen.Contains("-3/") Then
                m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")"
            End If
            If Elementteilung = 2 Then
                If m_typaussen.Contains("-2/") Then
                    m_typaussen = m_typaussen & "  (" & m_l1 & "/" & 2 * m_l2 & "/" & m_lu & ")"
                End If
                If m_typaussen.Contains("-3/") Then
                    m_typaussen = m_typaussen & "  (" & m_l1 & "/" & 2 * m_l2 & "/" & 2 * m_l3 & "/" & m_lu & ")"
                End If
            Else
                If m_typaussen.Contains("-2/") Then
                    m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")"
                End If
                If m_typaussen.Contains("-3/") Then
                    m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")"
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds the inner type label and total length for the product family in HDBArt. Each family
    ''' sets its own prefix and end length m_lu, and the LANLADEX families recompute m_ha from m_h,
    ''' co, cu and 15, replacing the value from Get_Stud_ha_ld. Whole elements start with two 0.5·d
    ''' spacings followed by 0.75·d; split elements start with 0.35·d and two 0.325·d followed by
    ''' 0.5·d. m_typaussen is not touched.
    ''' </summary>
    Protected Overridable Sub Get_Typ_Name_complete()
        Dim k As Integer
        Dim lz(12) As Double
        m_lu = 75
        '======================================================================
        ' Für die Typenbezeichnung
        Select Case HDBArt
            Case Kernel.EnumDictionary.eHDBArt.HDB_F
                m_typ = "HDB-F-" & m_dA & "/"
                m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            Case Kernel.EnumDictionary.eHDBArt.LANLADEX_31
                m_typ = "31"
                m_ha = CInt(m_h - co - cu - 15)
                m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
                ' m_dA values not listed keep the end length 75 set above.
                Select Case m_dA
                    Case 14
                        m_lu = 30
                    Case 20
                        m_lu = 40
                    Case 24
                        m_lu = 50
                End Select

            Case Kernel.EnumDictionary.eHDBArt.LANLADEX_RISS_31
                m_ha = CInt(m_h - co - cu - 15)
                m_typ = "D" & m_dA & "-"
                m_typinnen = m_typ & Format(m_nStud, "00") & "-" & m_ha & "-"
                Select Case m_dA
                    Case 14, 18, 20
                        m_lu = 40
                    Case 24
                        m_lu = 60

                End Select
            Case Kernel.EnumDictionary.eHDBArt.LANLADEX_32
                m_typ = "32"
                m_ha = CInt(m_h - co - cu - 15)
                m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"

                Select Case m_dA
                    Case 10
                        m_lu = 30
                    Case 14, 16
                        m_lu = 40
                    Case 20
                        m_lu = 50
                    Case 25
                        m_lu = 60

                End Select
            Case Else
                m_typ = "HDB-" & m_dA & "/"
                m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
        End Select
        If Elementteilung = 1 Then
            'Innen und Außenstreifen
            m_lel1 = 2 * Math.Round(0.5 * m_d) + (m_nStud - 2) * Math.Round(0.75 * m_d)
            ' The end length joins m_lel1 here for HDBcomplete and the LANLADEX families; HDB_F
            ' gets it only after the label is finished. Example: d = 200, m_nStud = 4 and
            ' HDBcomplete give 2·100 + 2·150 = 500, plus 75 = 575, and a label such as
            ' "HDB-14/250-4/575 (100/100/2x150/75)".
            If HDBArt = Kernel.EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_lel1 = m_lel1 + m_lu
            lz(1) = Math.Round(0.5 * m_d)
            lz(2) = lz(1)
            For k = 3 To m_nStud
                lz(k) = Math.Round(0.75 * m_d)
            Next
            ' LANLADEX_31 and LANLADEX_32 lengthen the first spacing and the element by 30,
            ' LANLADEX_RISS_31 by 20.
            If (HDBArt = Kernel.EnumDictionary.eHDBArt.LANLADEX_31) Or (HDBArt = Kernel.EnumDictionary.eHDBArt.LANLADEX_32) Then
                lz(1) = lz(1) + 30
                m_lel1 = m_lel1 + 30
            End If
            If (HDBArt = Kernel.EnumDictionary.eHDBArt.LANLADEX_RISS_31) Then
                lz(1) = lz(1) + 20
                m_lel1 = m_lel1 + 20
            End If
            m_l1 = lz(1)
            m_l2 = lz(2)
            m_l3 = lz(3)
            m_l4 = lz(4)
            m_l5 = lz(5)
            m_l6 = lz(6)
            m_l7 = lz(7)
            m_l8 = lz(8)
            m_l9 = lz(9)
            m_l10 = lz(10)
            m_l11 = lz(11)
            m_l12 = lz(12)

            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2
            If m_nStud > 2 Then m_typinnen = m_typinnen & "/" & (m_nStud - 2) & "x" & m_l3

        ElseIf Elementteilung = 2 Then                                                                                ' 3er Streifen

            m_lel1 = Math.Round(0.35 * m_d) + 2 * Math.Round(0.325 * m_d) + (m_nStud - 3) * Math.Round(0.5 * m_d)
            If HDBArt = Kernel.EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_lel1 = m_lel1 + m_lu
            lz(1) = Math.Round(0.35 * m_d)
            lz(2) = Math.Round(0.325 * m_d)
            lz(3) = lz(2)
            For k = 4 To m_nStud
                lz(k) = Math.Round(0.5 * m_d)
            Next
            If (HDBArt = Kernel.EnumDictionary.eHDBArt.LANLADEX_31) Or (HDBArt = Kernel.EnumDictionary.eHDBArt.LANLADEX_32) Then
                lz(1) = lz(1) + 30
                m_lel1 = m_lel1 + 30
            End If
            If (HDBArt = Kernel.EnumDictionary.eHDBArt.LANLADEX_RISS_31) Then
                lz(1) = lz(1) + 20
                m_lel1 = m_lel1 + 20
            End If
            m_l1 = lz(1)
            m_l2 = lz(2)
            m_l3 = lz(3)
            m_l4 = lz(4)
            m_l5 = lz(5)
            m_l6 = lz(6)
            m_l7 = lz(7)
            m_l8 = lz(8)
            m_l9 = lz(9)
            m_l10 = lz(10)
            m_l11 = lz(11)
            m_l12 = lz(12)

            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
            If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & (m_nStud - 3) & "x" & m_l4
        End If
        ' HDB_F closes the label with the bottom cover cu/10 to one decimal instead of the end
        ' length.
        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then
            m_typinnen = m_typinnen & ") cu = " & Format(cu / 10, "0.0") & " cm"
        Else
            m_typinnen = m_typinnen & "/" & m_lu & ")"
        End If

        m_typinnen = Replace(m_typinnen, "1x", "")
        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then m_lel1 = m_lel1 + m_lu
        m_l = m_lel1

    End Sub

    ''' <summary>
    ''' Sets m_Is3Stud, which makes Get_Stud_select offer split elements only. It needs d above 500,
    ''' a reference column size below 500 and m_VEd_BetaFak above 0.85·m_VRd_max_HDB. The reference
    ''' is 1.13·√(A·B) for rectangular cases, m_A for circular ones and 1.13·m_A for case 8.
    ''' Example: A = B = 400 gives 452, below 500. An unlisted case leaves ref at 0, which passes
    ''' the size test.
    ''' </summary>
    Protected Overridable Sub Get_Is3Stud()
        Dim ref As Double
        Select Case m_Fall
            Case 1, 2, 3, 4, 9, 10
                ref = 1.13 * Math.Sqrt(m_A * m_B)
            Case 5, 6, 7
                ref = m_A
            Case 8
                ref = 1.13 * Math.Sqrt(m_A * m_A)
        End Select
        If m_d > 500.0 And ref < 500.0 And m_VEd_BetaFak > 0.85 * m_VRd_max_HDB Then
            m_Is3Stud = True
        Else : m_Is3Stud = False
        End If
    End Sub

    ''' <summary>
    ''' Clamps the side lengths m_a1 and m_b1 used in perimeters and reports whether the column
    ''' counts as a blade column. The shorter side is limited to 2.8·d and the longer to the smaller
    ''' of twice the shorter side and 5.6·d minus it, neither exceeding the real side. A side cut by
    ''' more than 0.01, or 11·d − 2·(a1 + b1) below 0, makes it a blade column; the result goes to
    ''' ST, with lengths divided by 10, and to m_IsBladeColumn.
    ''' </summary>
    Public Overrides Function IsBladeColumn() As Boolean
        Dim retVal As Boolean

        Select Case m_Fall
            Case 1
                Dim b1_quad As Double
                Dim a1_quad As Double
                ' Example: m_A = 1200, m_B = 300, d = 200 give m_b1 = 300 and m_a1 = Min(600, 1120
                ' − 300) = 600, so side a is cut and the column is a blade column; 11·d − 2·900 =
                ' 400 is not negative.
                If m_A >= m_B Then
                    b1_quad = Math.Min(m_B, 2.8 * m_d)
                    m_b1 = Math.Min(b1_quad, m_B)
                    a1_quad = Math.Min(2.0 * m_B, 5.6 * m_d - m_b1)
                    m_a1 = Math.Min(a1_quad, m_A)
                Else
                    a1_quad = Math.Min(m_A, 2.8 * m_d)
                    m_a1 = Math.Min(a1_quad, m_A)
                    b1_quad = Math.Min(2.0 * m_A, 5.6 * m_d - m_a1)
                    m_b1 = Math.Min(b1_quad, m_B)
                End If
                Dim m_u1 As Double = 11 * m_d - 2.0 * (m_a1 + m_b1)
                m_aIsBladeColumn = (Math.Abs(m_A - m_a1) > 0.01)
                m_bIsBladeColumn = (Math.Abs(m_B - m_b1) > 0.01)
                ST.IsBladeColumn = (m_aIsBladeColumn Or m_bIsBladeColumn Or m_u1 < 0.0)
                ST.a1 = m_a1 / 10.0
                ST.b1 = m_b1 / 10.0
                m_IsBladeColumn = ST.IsBladeColumn
                retVal = ST.IsBladeColumn
            Case 2, 9
                Dim b1_quad As Double
                Dim a1_quad As Double
                b1_quad = Math.Min(m_B, 2.8 * m_d)
                m_b1 = Math.Min(b1_quad, m_B)
                a1_quad = Math.Min(2.0 * m_B, 5.6 * m_d - m_b1)
                m_a1 = Math.Min(a1_quad, m_A)
                Dim m_u1 As Double = 11 * m_d - 2.0 * (m_a1 + m_b1)
                ' u1 is taken with the clamped m_b1 before m_b1 is set back to the full m_B; side
                ' b is never treated as cut in cases 2 and 9.
                m_b1 = m_B
                m_aIsBladeColumn = (Math.Abs(m_A - m_a1) > 0.01)
                m_bIsBladeColumn = False
                ST.IsBladeColumn = (m_aIsBladeColumn Or m_bIsBladeColumn Or m_u1 < 0.0)
                ST.a1 = m_a1 / 10.0
                ST.b1 = m_b1 / 10.0
                m_IsBladeColumn = ST.IsBladeColumn
                retVal = ST.IsBladeColumn
            Case 3
                Dim b1_quad As Double
                Dim a1_quad As Double
                a1_quad = Math.Min(m_A, 2.8 * m_d)
                m_a1 = Math.Min(a1_quad, m_A)
                b1_quad = Math.Min(2.0 * m_A, 5.6 * m_d - m_a1)
                m_b1 = Math.Min(b1_quad, m_B)
                Dim m_u1 As Double = 11 * m_d - 2.0 * (m_a1 + m_b1)
                ' Mirror of cases 2 and 9: side a keeps its full length after the u1 test.
                m_a1 = m_A
                m_aIsBladeColumn = False
                m_bIsBladeColumn = (Math.Abs(m_B - m_b1) > 0.01)
                ST.IsBladeColumn = (m_aIsBladeColumn Or m_bIsBladeColumn Or m_u1 < 0.0)
                ST.a1 = m_a1 / 10.0
                ST.b1 = m_b1 / 10.0
                m_IsBladeColumn = ST.IsBladeColumn
                retVal = ST.IsBladeColumn
            ' m_IsBladeColumn, ST.a1 and ST.b1 are not written in this branch.
            Case Else
                m_aIsBladeColumn = False
                m_bIsBladeColumn = False
                ST.IsBladeColumn = False
                m_a1 = m_A
                m_b1 = m_B
                retVal = False
        End Select
        Return retVal
    End Function

#Region "erfls"

    ''' <summary>
    ''' Finds the stud zone length m_ls at which the outer perimeter at m_ls + 1.5·d gives
    ''' m_VRd_ct_a_HDB at least m_VEd·m_BETA_red. It first tries m_ls = d; if that fails it tries
    ''' Maxls_n_x_dm·d, and if even that fails it sets error 1020, asks the user unless data is
    ''' being written back, and returns False with m_ls at that limit. Otherwise it bisects between
    ''' d and the limit. Both successful paths merge the static result with the dynamic one through
    ''' SetGet_erflsValues.
    ''' </summary>
    Protected Overridable Function Get_erfls() As Boolean
        Dim retVal As Boolean

        retVal = True
        If Not (Get_erfls_Dyn()) Then
            retVal = False
        Else
            m_ls = m_d
            Get_ua()

            Get_VRd_ct_a()
            If (m_VEd * m_BETA_red <= m_VRd_ct_a_HDB) Then
                SetGet_erflsValues()

                Reporting.WriteLine($"kappa_a = {m_Ka}")
                Reporting.WriteLine($"Beta_red = {m_BETA_red}")
                Reporting.WriteLine($"m_d = {m_d}")
            Else
                m_ls = Maxls_n_x_dm * m_d
                Get_ua()
                Get_VRd_ct_a()
                If m_VEd * m_BETA_red > m_VRd_ct_a_HDB Then
                    retVal = False
                    m_ErrorCode = 1020
                    If Not (Me.m_IsDataWritingBack) Then OnRequesting(New ParameterRequest(Of OkRequest)("lsGreaterMaxls", OkRequest.Ok, New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)))
                    Reporting.WriteLine($"kappa_a = {m_Ka}")
                    Reporting.WriteLine($"Beta_red = {m_BETA_red}")
                    Reporting.WriteLine($"m_d = {m_d}")
                    Exit Function
                End If
                Dim upper As Double = Maxls_n_x_dm * m_d
                Dim lower As Double = m_d

                ' Example: d = 200 and Maxls_n_x_dm = 3 bracket 200 to 600 and start at 400; a
                ' passing check lowers upper to 400 and tries 300, a failing one raises lower to
                ' 400 and tries 500, until the bracket is 0.01 or narrower.
                m_ls = (upper - lower) / 2 + lower
                While Math.Abs(upper - lower) > 0.01
                    Get_ua()
                    Get_VRd_ct_a()
                    ' Get_ua and Get_VRd_ct_a are rerun at each step because κa, m_BETA_red and
                    ' the outer perimeter all depend on m_ls.
                    If m_VEd * m_BETA_red < m_VRd_ct_a_HDB Then
                        upper = m_ls
                        m_ls = m_ls - (m_ls - lower) / 2
                    Else
                        lower = m_ls
                        m_ls = (upper - m_ls) / 2 + m_ls
                    End If
                End While
                SetGet_erflsValues()
                Reporting.WriteLine($"kappa_a = {m_Ka}")
                Reporting.WriteLine($"Beta_red = {m_BETA_red}")
                Reporting.WriteLine($"m_d = {m_d}")
            End If
        End If
        Return retVal
    End Function

#End Region
    ''' <summary>
    ''' Computes the outer perimeter m_ua_HDB at m_ls + 1.5·d and keeps its opening deduction in
    ''' m_dua. m_dui is put back afterwards because Get_u overwrites it and the inner perimeter's
    ''' deduction must survive. m_TempPerimeterType is left at the outer shape, which Get_vorhua
    ''' reads.
    ''' </summary>
    Protected Overridable Sub Get_ua()

        Dim dui_vorh = m_dui

        m_ua_HDB = Get_u(m_ls + 1.5 * m_d)
        m_dua = m_dui

        m_dui = dui_vorh

    End Sub

#Region "Vorhandener ua-Rand"

    ''' <summary>
    ''' Keeps the required results in the m_erf_ fields, then evaluates the existing zone length
    ''' m_lsExisting: outer perimeter, resistance and perimeter type, returning whether
    ''' m_VEd·m_BETA_red is covered. m_ls, m_ua_HDB and m_BETA_red are left at the existing-length
    ''' values, so this follows Get_erfls. The perimeter at m_lsExisting + 1.5·d is also handed to
    ''' PerimeterCalculation.
    ''' </summary>
    Protected Overridable Function Get_vorhua() As Boolean
        Dim detok As Boolean

        m_erf_ua_HDB = m_ua_HDB
        m_erf_ls = m_ls
        m_BETA_red_erfls = m_BETA_red

        m_ls = m_lsExisting

        Get_ua()

        Get_VRd_ct_a()
        m_vorh_ua = m_ua_HDB
        m_OuterPerimeterType = m_TempPerimeterType
        detok = (m_VEd * m_BETA_red <= m_VRd_ct_a_HDB)

        PerimeterCalculationSetUiPerimeter("ua", m_lsExisting + 1.5 * m_d)
        Return detok
    End Function

    ''' <summary>
    ''' Passes a perimeter id and distance to PerimeterCalculation when one is present; m_dui and
    ''' m_dua are saved and written back around the call, so the calculation's deductions are
    ''' unchanged by it.
    ''' </summary>
    Protected Overridable Sub PerimeterCalculationSetUiPerimeter(ByVal id As String, ByVal ls As Double)
        If PerimeterCalculation IsNot Nothing Then

            Dim dui_vorh = m_dui
            Dim dua_vorh = m_dua

            PerimeterCalculation.SetUiPerimeter(id, ls)

            m_dui = dui_vorh
            m_dua = dua_vorh
        End If
    End Sub

    ''' <summary>
    ''' Computes κa, the reduced factor m_BETA_red and m_VRd_ct_a_HDB = κa·m_vRd_ct_m·m_ua_HDB, so
    ''' Get_ua must run first for the same m_ls. κa = 1/(1 + 0.1·ls/d) with a floor of 0.714: ls = d
    ''' gives 0.909 and ls = 4·d reaches the floor. Cases 1 and 5 keep m_BETAfak; the others reduce
    ''' it by a formula chosen by m_Beta_From and m_Abmin_ua, each with a lower bound. An unlisted
    ''' selection leaves m_BETA_red as it was.
    ''' </summary>
    Protected Overridable Sub Get_VRd_ct_a()
        m_Ka = Math.Max((1.0 / (1 + 0.1 * m_ls / m_d)), 0.714)
        Dim Beta_vorh = Math.Min((1 + Math.Sqrt(200 / m_d)), 2.0)
        If m_Fall = 1 Or m_Fall = 5 Then
            m_BETA_red = m_BETAfak
        Else
            Select Case m_Beta_From
                Case Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Input
                    Select Case m_Abmin_ua
                        Case Kernel.EnumDictionary.eLEF_Abmin_ua.LEF_ua_HDB
                            Select Case m_Fall
                                ' Corner cases 4 and 7 use 0.2·ls/d, others 0.15·ls/d. Example:
                                ' m_BETAfak = 1.4 and ls = d give 1.638/1.2 = 1.365 for a corner
                                ' and 1.638/1.15 ≈ 1.424 otherwise, both above the floor of 1.0.
                                Case 4, 7
                                    m_BETA_red = Math.Max((1.17 * m_BETAfak / (1 + 0.2 * m_ls / m_d)), 1.0)
                                Case Else
                                    m_BETA_red = Math.Max((1.17 * m_BETAfak / (1 + 0.15 * m_ls / m_d)), 1.0)
                            End Select
                        Case Kernel.EnumDictionary.eLEF_Abmin_ua.LEF_ua_H525
                            ' Here the floor is 1.1 and there is no 1.17 factor: 1.4 at ls = d
                            ' gives 1.4/1.1 ≈ 1.273.
                            m_BETA_red = Math.Max((m_BETAfak / (1 + 0.1 * m_ls / m_d)), 1.1)
                        Case Kernel.EnumDictionary.eLEF_Abmin_ua.LEF_ua_NONE
                            m_BETA_red = m_BETAfak
                    End Select
                Case Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL
                    Select Case m_Fall
                        Case 4, 7
                            If m_Beta_From = Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL Then
                                m_BETA_red = Math.Max((1.17 * m_BETAfak / (1 + 0.2 * m_ls / m_d)), 1.0)
                            Else
                                m_BETA_red = Math.Max((m_BETAfak / (1 + 0.2 * m_ls / m_d)), 1.0)
                            End If
                        Case Else
                            If m_Beta_From = Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL Then
                                m_BETA_red = Math.Max((1.17 * m_BETAfak / (1 + 0.15 * m_ls / m_d)), 1.0)
                            Else
                                m_BETA_red = Math.Max((m_BETAfak / (1 + 0.15 * m_ls / m_d)), 1.0)
                            End If
                    End Select
                Case Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Cal_H525
                    m_BETA_red = Math.Max((m_BETAfak / (1 + 0.1 * m_ls / m_d)), 1.1)
            End Select
        End If

        m_VRd_ct_a_HDB = m_Ka * m_vRd_ct_m * m_ua_HDB
    End Sub

    ''' <summary>
    ''' Stores the static results in m_lsSta and m_erf_ua_Sta, then sets m_ls and m_ua_HDB to the
    ''' larger of the static and dynamic values, so a governing dynamic result lengthens the zone.
    ''' </summary>
    Protected Overridable Sub SetGet_erflsValues()
        m_lsSta = m_ls
        m_erf_ua_Sta = m_ua_HDB

        m_ls = Math.Max(m_lsSta, m_lsDyn)
        m_ua_HDB = Math.Max(m_erf_ua_Sta, m_erf_ua_Dyn)

    End Sub

#End Region
    ''' <summary>
    ''' Derives the stud height m_ha from the slab depth less both covers, then the spacing m_ld
    ''' from m_ha, and fills m_l1 to m_l9 and m_lu from m_ld. Example: h = 300 with covers 25 and 25
    ''' give 250; with m_ha_aufrunden, Int(255/10)·10 + 5 = 255, without it 245. A clear height of
    ''' 245 with m_ha_aufrunden has fraction 0.5 and stays 245.
    ''' </summary>
    Protected Overridable Sub Get_Stud_ha_ld()
        Dim Test As Double
        If m_ha_aufrunden = True Then
            Test = (m_h - m_co - m_cu) / 10.0 - Int((m_h - m_co - m_cu) / 10.0)
            If Test > 0.49 And Test < 0.51 Then
                m_ha = CInt(m_h - m_co - m_cu)
            Else
                m_ha = CInt(Int((m_h - m_co - m_cu + 5) / 10.0) * 10.0 + 5)
            End If
        Else
            m_ha = CInt(Int((m_h - m_co - m_cu + 5) / 10.0) * 10.0 - 5)

        End If

        AV.Init(m_ha, Me)
        ' Example: m_ha = 245 gives Int(9.506) = 9, so m_ld = 9·2·10 = 180; the table below then
        ' replaces m_ld for six listed heights.
        If m_ha <= 435 Then
            m_ld = Int((m_ha) * 0.0388) * 2 * 10
        ElseIf m_ha <= 775 Then
            m_ld = Int((m_ha) * (0.02 - m_ha / 1000000.0)) * 4 * 10
        ElseIf m_ha <= 1195 Then
            m_ld = Int((m_ha) * (0.0137 - m_ha / 1000000.0)) * 6 * 10
        Else
            m_ld = 40.0 + Int((m_ha) * (0.01055 - m_ha / 1000000.0)) * 2 * 4 * 10
        End If
        Select Case m_ha
            Case 125
                m_ld = 100
            Case 155
                m_ld = 110
            Case 215
                m_ld = 150
            Case 235
                m_ld = 170
            Case 285
                m_ld = 210
            Case 365
                m_ld = 270
        End Select

        With m_GrenzeZoneC(1)
            ' If 1.5·m_ld exceeds the upper limit or 0.5·m_ld falls below the lower limit of the
            ' first m_GrenzeZoneC entry, m_ld is recomputed from the fourth entry, raised by 10 if
            ' still too short, with twice Int(0.367·d) as a last value if that raise overshoots;
            ' m_SK records that m_ld was changed.
            If 1.5 * m_ld > Math.Min(.ZulhmFakt * (1.0 + .MaxÜberPROZ / 100.0) * m_d, .ZulhmFakt * m_d + .MaxÜberCM * 10.0) Or 0.5 * m_ld < Math.Max(0.35 * (1.0 - .MaxUnterPROZ / 100.0) * m_d, 0.35 * m_d - .MaxUnterCM * 10.0) Then

                m_ld = Int(m_GrenzeZoneC(4).ZulhmFakt * m_d / 30.0 * 2.0) * 10
                If 0.5 * m_ld < Math.Max(0.35 * (1.0 - m_GrenzeZoneC(4).MaxUnterPROZ / 100.0) * m_d, 0.35 * m_d - m_GrenzeZoneC(4).MaxUnterCM * 10.0) Then
                    m_ld = m_ld + 10.0
                    If 1.5 * m_ld > Math.Min(m_GrenzeZoneC(4).ZulhmFakt * (1.0 + m_GrenzeZoneC(4).MaxÜberPROZ / 100.0) * m_d, m_GrenzeZoneC(4).ZulhmFakt * m_d + m_GrenzeZoneC(4).MaxÜberCM * 10.0) Then m_ld = Int(0.367 * m_d) * 2.0

                End If
                m_SK = True
            End If

        End With


        ' The first spacing and the end length are half of m_ld, the others the full m_ld.
        m_l1 = m_ld / 2
        m_l2 = m_ld
        m_l3 = m_ld
        m_l4 = m_ld
        m_l5 = m_ld
        m_l6 = m_ld
        m_l7 = m_ld
        m_l8 = m_ld
        m_l9 = m_ld
        m_lu = m_ld / 2

    End Sub


    ''' <summary>
    ''' Enables the diameters Get_Stud_select may pick; a disabled diameter is skipped even when its
    ''' area band fits.
    ''' </summary>
    Public Sub Set_select_ds(ByVal ds10 As Boolean, ByVal ds12 As Boolean, ByVal ds14 As Boolean, ByVal ds16 As Boolean, ByVal ds18 As Boolean, ByVal ds20 As Boolean, ByVal ds24 As Boolean, ByVal ds25 As Boolean)
        m_select10 = ds10
        m_select12 = ds12
        m_select14 = ds14
        m_select16 = ds16
        m_select18 = ds18
        m_select20 = ds20
        m_select24 = ds24
        m_select25 = ds25
    End Sub

    ''' <summary>
    ''' Empty here; Start calls it after the setup, and subclasses supply the actual run.
    ''' </summary>
    Protected Overrides Sub Calculation()
    End Sub

    ''' <summary>
    ''' Runs one calculation: clears the report, resets state, checks the effective depth against
    ''' the bar diameters and runs Calculation. The depth check's return value is not used here; its
    ''' answer acts through m_IsRepeated. Afterwards the 18 count is dropped when AV(18) is False,
    ''' and IsOk is True only for error code 0.
    ''' </summary>
    Public Overrides Sub Start()

        Reporting.Clear()
        Reporting.WriteLine("-------------- Calculationstart --------------")

        SetValues()
        CheckDmCorrespondingDiameter(5.0)
        Calculation()

        If ((m_nds18 > 0) And (Not AV(18))) Then m_nds18 = 0
        IsOk = m_ErrorCode = 0

        Reporting.WriteLine("-------------- Calculationend --------------")

    End Sub

    ''' <summary>
    ''' Resets the fields each run relies on, takes the arrangement number from Bemess.Anord and
    ''' fills the layout name filter read by Get_Typ. The openings are refreshed after SetValue_PL
    ''' has updated the plate and column data.
    ''' </summary>
    Private Sub SetValues()

        m_anord = Bemess.Anord
        m_ErrorCode = 0
        m_IsRepeated = False
        IsOk = True
        StudrailPositionsFilter.Clear()
        StudrailPositionsFilter.Add("A24")
        StudrailPositionsFilter.Add("A28")
        StudrailPositionsFilter.Add("B22")
        StudrailPositionsFilter.Add("B24")
        StudrailPositionsFilter.Add("B26")
        StudrailPositionsFilter.Add("B28")

        m_Acrit = 0.0
        m_Elementanzahl = 0
        m_typinnen = String.Empty
        m_typaussen = String.Empty
        ' Get_erflsDyn
        m_lsExisting = 0
        m_erf_ls = 0.0
        m_vorh_ua = 0.0
        m_erf_ua_HDB = 0.0
        ' Get_VRd_max_HDB
        m_VRd_max_HDB = 0.0
        ' Get_VRdct
        m_vRd_ct_m_crit = 0.0
        m_vRd_ct_m = 0.0
        m_VRd_ct = 0.0
        m_vEdcrit_m = 0.0
        ' Bem_erforderliche_SueStudrail
        m_kappa = 0.0
        ' Get_uot
        m_ucrit = 0.0
        ' Get_VRd_ct_a
        m_VRd_ct_a_HDB = 0.0
        m_Ka = 0.0
        m_BETA_red = 0.0

        'Get_erfls
        m_dua = 0.0

        SetValue_PL()
        For i As Integer = 1 To Öffnungen.Count
            Öffnungen(i).Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Updates the plate PL with the column case and dimensions from ST, pushes both to InRS, then
    ''' sets the rotation ST.Alfa from the case and the plate edges present and copies it to St0.
    ''' Example: "fall4" with the right and bottom edges gives 180; no matching edge leaves 0. Only
    ''' "fall11" maps a left edge to 0 and calls SetMinMax on ST and St0.
    ''' </summary>
    Private Sub SetValue_PL()

        PL.Modify(ST.Fall, ST.b, ST.d, ST.rx, ST.ry)

        InRS.SetValue(ST, PL)

        ST.Alfa = 0.0
        Select Case ST.Fall
            Case "fall2"
                If PL.Rand_Unten Then ST.Alfa = 180
            Case "fall3"
                If PL.Rand_Rechts Then ST.Alfa = 180
            Case "fall4", "fall7", "fall8"
                If PL.Rand_Links And PL.Rand_Unten Then
                    ST.Alfa = 90.0
                Else
                    If PL.Rand_Rechts And PL.Rand_Unten Then
                        ST.Alfa = 180.0
                    Else
                        If PL.Rand_Oben And PL.Rand_Rechts Then ST.Alfa = 270
                    End If
                End If
            Case "fall6"
                If PL.Rand_Links Then
                    ST.Alfa = 90.0
                Else
                    If PL.Rand_Unten Then
                        ST.Alfa = 180.0
                    Else
                        If PL.Rand_Rechts Then ST.Alfa = 270
                    End If
                End If
            Case "fall9"
                If PL.Rand_Links Then
                    ST.Alfa = 90.0
                Else
                    If PL.Rand_Unten Then
                        ST.Alfa = 180.0
                    Else
                        If PL.Rand_Rechts Then
                            ST.Alfa = 270
                        End If
                    End If
                End If
            Case "fall11"
                If PL.Rand_Links Then
                    ST.Alfa = 0
                Else
                    If PL.Rand_Unten Then
                        ST.Alfa = 90
                    Else
                        If PL.Rand_Rechts Then
                            ST.Alfa = 180
                        Else
                            If PL.Rand_Oben Then
                                ST.Alfa = 270
                            End If
                        End If
                    End If
                End If
                ST.SetMinMax()
                St0.Alfa = ST.Alfa
                St0.SetMinMax()
        End Select
        St0.Alfa = ST.Alfa
    End Sub

    Public Overridable Function GetInnerPerimeterType() As Contracts.EnumDictionary.PerimeterType Implements IValuesForCalculationOfPerimeter.GetInnerPerimeterType
        ' Recomputes the inner perimeter at m_ucrit_fac·d to read its shape; afterwards m_dui
        ' holds that perimeter's deduction.
        Get_u(m_ucrit_fac * m_d)
        m_InnerPerimeterType = CType(m_TempPerimeterType, Contracts.EnumDictionary.PerimeterType)
        Return m_InnerPerimeterType
    End Function

    Public ReadOnly Property OuterPerimeterType As Contracts.EnumDictionary.PerimeterType Implements IValuesForCalculationOfPerimeter.OuterPerimeterType
        Get
            Return m_OuterPerimeterType
        End Get
    End Property

    ''' <summary>
    ''' Offers the reinforcement ratio options with m_erf_roh as the minimum and max_roh as the
    ''' maximum. No request is made while data is written back or when m_erf_roh already exceeds
    ''' max_roh. Any answer other than "Cancel" sets m_IsRepeated and returns True.
    ''' </summary>
    Protected Overridable Function VEdGreaterVRdmaxIncreaseRohRequest() As Boolean
        Dim retVal As Boolean
        If Me.m_IsDataWritingBack Then
            retVal = False
        Else
            If m_erf_roh <= max_roh Then
                Dim owr = GetReinforcementRationOptionsRequest("VEdGreaterVRdmax", m_erf_roh, m_erf_roh, m_erf_roh, max_roh)
                OnRequesting(owr)
                If owr.Answer.ID <> "Cancel" Then
                    m_IsRepeated = True
                    retVal = True
                Else
                    retVal = False
                End If
            Else
                retVal = False
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Reads the load increase for the geometry case from the current design code; without a design
    ''' code service or code it returns 99999999. CType throws if the code is not a
    ''' Project.DesignCode.
    ''' </summary>
    Protected Function GetLoadIncrease(ByVal geometryCase As Integer) As Double
        Dim retVal As Double
        Dim ds As SellaVia.Common.IDesignCodeService = ServiceContainer.GetService(Of Contracts.IDesignCodeService)()
        If ds IsNot Nothing AndAlso ds.Code IsNot Nothing Then

            retVal = CType(ds.Code, Project.DesignCode).GetLoadIncrease(geometryCase)
        Else
            retVal = 99999999.0
        End If
        Return retVal
    End Function

    Public Overrides Sub BladeColumnRequest()

    End Sub

    ''' <summary>
    ''' 0 means no error; Get_erfls sets 1020 when the maximum stud zone length is not enough.
    ''' </summary>
    Public ReadOnly Property ErrorID As Integer Implements ICalculationErrorResult.ErrorID
        Get
            Return m_ErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Compares m_d with the mean effective depth derived from the bar diameters when neither
    ''' diameter is −1. The cover is m_co, or m_cu for bottom plates and single foundations; the
    ''' second layer also loses the first bar diameter. Example: h = 300, cover 25, both diameters
    ''' 12 give 269 and 257, mean 263, so m_d outside 258 to 268 with tolerance 5 triggers a yes/no
    ''' request. No sets m_IsRepeated and returns False; Yes and other answers return True.
    ''' </summary>
    Protected Overridable Function CheckDmCorrespondingDiameter(ByVal tolerance As Double) As Boolean
        If m_diameterX <> -1 AndAlso m_diameterY <> -1 Then
            If Me.m_IsDataWritingBack Then
                Return False
            End If
            Dim covchosen = m_co
            If SlabTyp = EnumDictionary.eSlabTyp.BottomPlate OrElse SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                covchosen = m_cu
            End If
            Dim dxy = m_h - (m_diameterX / 2) - covchosen
            Dim dyx = m_h - (m_diameterY / 2) - covchosen - m_diameterX
            Dim meandxydyx = (dxy + dyx) / 2
            If Math.Abs(m_d - meandxydyx) > tolerance Then
                Dim owr As New ParameterRequest(Of YesNoRequest)("DmCorrespondingDiameter", YesNoRequest.No)
                owr.Params.Add("approximate", meandxydyx)
                If Me.m_IsDataWritingBack Then
                    Return False
                End If
                OnRequesting(owr)
                If owr.Answer = YesNoRequest.No Then
                    m_IsRepeated = True
                    Return False
                ElseIf owr.Answer = YesNoRequest.Yes Then
                    Return True
                End If
            End If
        End If
        Return True
    End Function


#Region "IDefaultAnchorResults"

    ''' <summary>
    ''' Counts per stud diameter; Start sets the 18 count to 0 when AV(18) is False.
    ''' </summary>
    Public ReadOnly Property AnchorCount10 As Integer Implements IDefaultAnchorResults.AnchorCount10
        Get
            Return m_nds10
        End Get
    End Property

    Public ReadOnly Property AnchorCount12 As Integer Implements IDefaultAnchorResults.AnchorCount12
        Get
            Return m_nds12
        End Get
    End Property

    Public ReadOnly Property AnchorCount14 As Integer Implements IDefaultAnchorResults.AnchorCount14
        Get
            Return m_nds14
        End Get
    End Property

    Public ReadOnly Property AnchorCount16 As Integer Implements IDefaultAnchorResults.AnchorCount16
        Get
            Return m_nds16
        End Get
    End Property

    Public ReadOnly Property AnchorCount18 As Integer Implements IDefaultAnchorResults.AnchorCount18
        Get
            Return m_nds18
        End Get
    End Property

    Public ReadOnly Property AnchorCount20 As Integer Implements IDefaultAnchorResults.AnchorCount20
        Get
            Return m_nds20
        End Get
    End Property

    Public ReadOnly Property AnchorCount24 As Integer Implements IDefaultAnchorResults.AnchorCount24
        Get
            Return m_nds24
        End Get
    End Property

    Public ReadOnly Property AnchorCount25 As Integer Implements IDefaultAnchorResults.AnchorCount25
        Get
            Return m_nds25
        End Get
    End Property

    Public ReadOnly Property ha As Double Implements IDefaultAnchorResults.ha
        Get
            Return m_ha
        End Get
    End Property

    Public ReadOnly Property TypeIn As String Implements IDefaultTypeResult.TypeIn
        Get
            Return m_typinnen
        End Get
    End Property

    Public ReadOnly Property TypeOut As String Implements IDefaultTypeResult.TypeOut
        Get
            Return m_typaussen
        End Get
    End Property

    Public ReadOnly Property ElementMarginInside As Double Implements IDefaultTypeResult.ElementMarginInside
        Get
            ' The limit set by SetDistanceLimits or Get_Typ_ALT, e.g. 1.7·d inside.
            Return zulElemabst
        End Get
    End Property

    Public ReadOnly Property ElementMarginOutside As Double Implements IDefaultTypeResult.ElementMarginOutside
        Get
            Return zulElemabst_Aussen
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds the options request for a reinforcement ratio change: the name is the
    ''' provider-specific prefix plus id, the first option of the list is the default, and the whole
    ''' list is then added. A provider of another type yields Nothing.
    ''' </summary>
    Public Function GetReinforcementRationOptionsRequest(ByVal id As String, ByVal minRhoX As Double, ByVal minRhoY As Double, ByVal minRho As Double, ByVal maxRho As Double) As IOptionsRequest
        Dim owr As OptionsRequest = Nothing
        Dim owrOptions = GetReinforcementRatioRequestOptions(minRhoX, minRhoY, minRho, maxRho)
        If TypeOf m_RhoProvider Is SOLRITO.Project.rhoSimple Then
            owr = New OptionsRequest("RhoXYOptionsRequest" + id, owrOptions(0))
        ElseIf TypeOf m_RhoProvider Is SOLRITO.Project.reinfArea Then
            owr = New OptionsRequest("RhoAsxAsyOptionsRequest" + id, owrOptions(0))
        ElseIf TypeOf m_RhoProvider Is SOLRITO.Project.BarCountAndDiameter Then
            owr = New OptionsRequest("RhoNxNyOptionsRequest" + id, owrOptions(0))
        ElseIf TypeOf m_RhoProvider Is SOLRITO.Project.BarDistanceAndDiameter Then
            owr = New OptionsRequest("RhoDxDyOptionsRequest" + id, owrOptions(0))
        End If
        If owr IsNot Nothing AndAlso owrOptions IsNot Nothing Then
            For i As Integer = 0 To owrOptions.Count - 1
                owr.Options.Add(owrOptions(i))
            Next
        End If

        Return owr

    End Function

    ''' <summary>
    ''' Builds the answer options: the ratio option with the four ratios and a Cancel option, with
    ''' provider-specific options inserted in front. For bar area it adds areas from the effective
    ''' depths times the ratios times 10; for bar count or bar spacing with diameter it adds counts
    ''' or spacings for the current diameters and, when the design code has diameters large enough
    ''' in both directions, a diameter option at position 1.
    ''' </summary>
    Public Function GetReinforcementRatioRequestOptions(ByVal minRhoX As Double, ByVal minRhoY As Double, ByVal minRho As Double, ByVal maxRho As Double) As List(Of IRequestOption)
        Dim owrOptions As List(Of IRequestOption) = Nothing

        Dim owrXY As New RequestOption("RhoXYOption", True)

        Dim owrCancelOption As New RequestOption("Cancel", False)
        owrXY.Params.Add("min_rho_Mx", minRhoX)
        owrXY.Params.Add("min_rho_My", minRhoY)
        owrXY.Params.Add("min_rho_M", minRho)
        owrXY.Params.Add("max_rho_M", maxRho)

        owrOptions = New List(Of IRequestOption)
        owrOptions.Add(owrXY)
        owrOptions.Add(owrCancelOption)

        If TypeOf m_RhoProvider Is SOLRITO.Project.reinfArea Then
            Dim owrAsxAsy As New RequestOption("RhoAsxAsyOption", True)
            owrOptions.Insert(0, owrAsxAsy)
            With CType(m_RhoProvider, SOLRITO.Project.reinfArea)
                ' Example: .dm = 200 and minRhoX = 1.0 give 2000 before MathPlus.RoundUp is
                ' applied.
                owrAsxAsy.Params.Add("asx", MathPlus.RoundUp(Of Double)(.dm(Linear.mm) * minRhoX * 10, -1))
                owrAsxAsy.Params.Add("asy", MathPlus.RoundUp(Of Double)(.dmY(Linear.mm) * minRhoY * 10, -1))
            End With

        ElseIf TypeOf m_RhoProvider Is SOLRITO.Project.BarCountAndDiameter Then
            With CType(m_RhoProvider, SOLRITO.Project.BarCountAndDiameter)
                Dim roundupAsx As Double = MathPlus.RoundUp(Of Double)(.dm(Linear.mm) * minRhoX * 10, -1)
                Dim roundupAsy As Double = MathPlus.RoundUp(Of Double)(.dmY(Linear.mm) * minRhoY * 10, -1)
                ' Example: an area of 2000 with a 12 bar divides by π/4·144 ≈ 113.1, giving 17.7
                ' bars before rounding.
                Dim roundupNx As Integer = MathPlus.RoundUp(Of Integer)(roundupAsx / (Math.PI / 4 * (.DiameterX(Linear.mm) ^ 2)))
                Dim roundupNy As Integer = MathPlus.RoundUp(Of Integer)(roundupAsy / (Math.PI / 4 * (.DiameterY(Linear.mm) ^ 2)))
                Dim owrNxNy As New RequestOption("RhoNxNyOption", True)
                owrOptions.Insert(0, owrNxNy)
                owrNxNy.Params.Add("nx", roundupNx)
                owrNxNy.Params.Add("ny", roundupNy)
                ' Diameter needed for the current bar count, √(4·As/(n·π)); the first design code
                ' diameter at least that large is offered.
                Dim roundupDsx As Integer = MathPlus.RoundUp(Of Integer)(Math.Sqrt(roundupAsx * 4 / (.BarCountX * Math.PI)))
                Dim roundupDsy As Integer = MathPlus.RoundUp(Of Integer)(Math.Sqrt(roundupAsy * 4 / (.BarcountY * Math.PI)))
                Dim potentialDiametersX = CurrentDesignCode.STeelDiameter
                Dim potentialDiametersY = potentialDiametersX
                Dim roundupDiameterX As Linear = potentialDiametersX.Where(Function(fruit) fruit.Value(Linear.mm) >= roundupDsx).FirstOrDefault
                Dim roundupDiameterY As Linear = potentialDiametersY.Where(Function(fruit) fruit.Value(Linear.mm) >= roundupDsy).FirstOrDefault
                If roundupDiameterX IsNot Nothing And roundupDiameterY IsNot Nothing Then
                    Dim owrDsxDsy As New RequestOption("RhoDsxDsyOption", True)
                    owrOptions.Insert(1, owrDsxDsy)
                    owrDsxDsy.Params.Add("dsx", roundupDiameterX.Value(Linear.mm))
                    owrDsxDsy.Params.Add("dsy", roundupDiameterY.Value(Linear.mm))
                End If
            End With

        ElseIf TypeOf m_RhoProvider Is SOLRITO.Project.BarDistanceAndDiameter Then

            With CType(m_RhoProvider, SOLRITO.Project.BarDistanceAndDiameter)
                Dim roundupAsx As Double = MathPlus.RoundUp(Of Double)(.dm(Linear.mm) * minRhoX * 10, -1)
                Dim roundupAsy As Double = MathPlus.RoundUp(Of Double)(.dmY(Linear.mm) * minRhoY * 10, -1)
                ' Spacing as 1000 divided by the bar count: 2000 with a 12 bar gives 17.7 bars and
                ' 1000/17.7 ≈ 56.5 before rounding down.
                Dim roundupSx As Integer = MathPlus.RoundDown(Of Integer)(1000 / (roundupAsx / (Math.PI / 4 * (.DiameterX(Linear.mm) ^ 2))), -1)
                Dim roundupSy As Integer = MathPlus.RoundDown(Of Integer)(1000 / (roundupAsy / (Math.PI / 4 * (.DiameterY(Linear.mm) ^ 2))), -1)
                Dim owrDxDy As New RequestOption("RhoDxDyOption", True)
                owrOptions.Insert(0, owrDxDy)
                owrDxDy.Params.Add("sx", roundupSy)
                owrDxDy.Params.Add("sy", roundupSx)
                ' The bar count per 1000 comes from the current spacing, e.g. 1000/150 ≈ 6.67
                ' bars, and gives the diameter as in the bar count case.
                Dim roundupDsx As Integer = MathPlus.RoundUp(Of Integer)(Math.Sqrt(roundupAsx * 4 / ((1000 / .BarDistanceX(Linear.mm)) * Math.PI)))
                Dim roundupDsy As Integer = MathPlus.RoundUp(Of Integer)(Math.Sqrt(roundupAsy * 4 / ((1000 / .BarDistanceY(Linear.mm)) * Math.PI)))
                Dim potentialDiametersX = CurrentDesignCode.STeelDiameter
                Dim potentialDiametersY = potentialDiametersX
                Dim roundupDiameterX As Linear = potentialDiametersX.Where(Function(fruit) fruit.Value(Linear.mm) >= roundupDsx).FirstOrDefault
                Dim roundupDiameterY As Linear = potentialDiametersY.Where(Function(fruit) fruit.Value(Linear.mm) >= roundupDsy).FirstOrDefault
                If roundupDiameterX IsNot Nothing And roundupDiameterY IsNot Nothing Then
                    Dim owrDsxDsy As New RequestOption("RhoDsxDsyOption", True)
                    owrOptions.Insert(1, owrDsxDsy)
                    owrDsxDsy.Params.Add("dsx", roundupDiameterX.Value(Linear.mm))
                    owrDsxDsy.Params.Add("dsy", roundupDiameterY.Value(Linear.mm))
                End If
            End With

        End If

        Return owrOptions

    End Function

    ''' <summary>
    ''' Counts the rails of a layout that cross the ucrit perimeter; Get_Typ uses the count as the
    ''' element count. Each rail is a segment from its insert point along its normalized direction
    ''' with length m_lsExisting·10. Lines of the perimeter are tested first and arcs only when no
    ''' line is hit, so a rail counts at most once. Without a perimeter service every position
    ''' counts; without an ucrit perimeter or with no positions the result is 0.
    ''' </summary>
    Protected Function CheckRailsCutsPerimeter(ByVal studrailPositions As IStudrailPositions) As Integer
        Dim retVal As Integer
        If PerimeterService Is Nothing Then
            retVal = studrailPositions.PositionList.Count
        Else
            Dim ucrit = PerimeterService.PerimeterList.Where(Function(n) n.ID = "ucrit").FirstOrDefault
            If ucrit Is Nothing Or (studrailPositions Is Nothing OrElse studrailPositions.PositionList.Count = 0) Then
                retVal = 0
            Else
                Dim cutcounter As Integer = 0
                Dim counter As Integer = 0
                ' ucrit.Net.LineList.Count ist unbedingt größer als Null, weil ucrit.Net.ArcList --> als Kante.
                For Each strp In studrailPositions.PositionList
                    counter = counter + 1
                    Dim v As Vector2D = New Vector2D(strp.Direction.X, strp.Direction.Y)
                    v.Normalize()
                    ' With m_lsExisting = 0 the segment shrinks to the insert point itself.
                    v = v * (m_lsExisting * 10)
                    v = v + strp.InsertPoint
                    Dim intersected = False
                    For Each line In ucrit.Net.LineList
                        Dim intersection = SellaVia.Math.VectorGeo.IntersectionLineLine(strp.InsertPoint, v, New Vector2D(line.StartPoint), New Vector2D(line.EndPoint), True, True)

                        If intersection IsNot Nothing Then
                            intersected = True
                            cutcounter = cutcounter + 1
                            Exit For
                        End If
                    Next
                    If Not (intersected) Then
                        For Each arc In ucrit.Net.ArcList
                            Dim intersection = SellaVia.Math.VectorGeo.IntersectionLineArc(strp.InsertPoint, v, New Vector2D(arc.MPoint), New Vector2D(arc.StartPoint), New Vector2D(arc.EndPoint), True)
                            If intersection IsNot Nothing Then
                                intersected = True
                                cutcounter = cutcounter + 1
                                Exit For
                            End If
                        Next
                    End If
                Next
                retVal = cutcounter
            End If
        End If
        Return retVal
    End Function
End Class
