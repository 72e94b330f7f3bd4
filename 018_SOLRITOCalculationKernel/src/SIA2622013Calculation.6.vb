' Selects the stud diameter and stud count for a punching shear design, decides when three studs
' per element are needed, and computes critical areas, blade-column side limits, perimeter types,
' the effective depth dv and material cost. Get_Typ drives the layout: it sets the spacing limits,
' filters the candidate rail arrangements, gets an element count for each, calls Get_Stud_select
' and keeps the first arrangement whose tangential spacing fits. Get_Is3Stud must run before
' Get_Stud_select, because m_Is3Stud and m_nc decide which branch is searched and how many studs
' each element holds. Set_dv supplies m_dv and m_d, which most other methods use, often as 0.5 *
' m_dv for the control perimeter distance. The perimeter methods build perimeters through
' PerimeterCalculation, which stores them in PerimeterService under a perimeter ID; the methods
' then read their lengths back.
Imports System.Globalization
Imports System.Math
Imports SOLRITO.Calculation.Kernel.Shearhead
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement
Imports SellaVia.Measurement.Linear

Partial Public Class SIA2622013Calculation : Inherits DesignCodeMethodBase : Implements ISIA2622013Result(Of PerimeterType), IAnchorDistanceZoneC, IInnerPerimeterResultSIA2622013(Of PerimeterType), IOuterPerimeterResultSIA2622013(Of PerimeterType)

#Region "Mengen und Elementpositionierung"

    ''' <summary>
    ''' Searches the diameters in ascending order and keeps the first allowed one whose capacity,
    ''' m_nc studs of area PI/4*d², covers the required area per element. Select Case True takes the
    ''' first true case, so the smallest fitting diameter wins. Example: m_nc = 2 and d = 10 give 2
    ''' * 78.54 = 157.08 mm²; if m_reqAs_10 / m_Elementanzahl is 150 and m_select10 is set, m_dA
    ''' becomes 10.
    ''' </summary>
    Protected Overrides Sub Get_Stud_select()
        ' Resetting m_dA to 0 lets Get_Typ detect a failed search through its m_dA > 0.001 test.
        Elementteilung = 1
        m_dA = 0
        If Not m_Is3Stud Then
            'Checking of 2 Stud(3 Stud only in Superloop)
            Select Case True
                Case m_reqAs_10 / m_Elementanzahl <= m_nc * PI / 4 * (10 ^ 2) And m_select10
                    m_dA = 10
                Case m_reqAs_12 / m_Elementanzahl <= m_nc * PI / 4 * (12 ^ 2) And m_select12
                    m_dA = 12
                Case m_reqAs_14 / m_Elementanzahl <= m_nc * PI / 4 * (14 ^ 2) And m_select14
                    m_dA = 14
                Case m_reqAs_16 / m_Elementanzahl <= m_nc * PI / 4 * (16 ^ 2) And m_select16
                    m_dA = 16
                Case m_reqAs_18 / m_Elementanzahl <= m_nc * PI / 4 * (18 ^ 2) And m_select18
                    m_dA = 18
                Case m_reqAs_20 / m_Elementanzahl <= m_nc * PI / 4 * (20 ^ 2) And m_select20
                    m_dA = 20
                Case m_reqAs_24 / m_Elementanzahl <= m_nc * PI / 4 * (24 ^ 2) And m_select24
                    m_dA = 24
                ' Reached when two studs of 24 are too small but three would fit after dividing by
                ' m_AscCorrection. If three studs are accepted and m_nStud is below m_max_nStud,
                ' one stud is added and the method exits. At the maximum, m_dA stays 0 and m_anord
                ' is left unchanged.
                Case m_reqAs_24 / m_Elementanzahl <= 3 * PI / 4 * (24 ^ 2) / m_AscCorrection And m_select24
                    If m_ThreeStudC_accept Then
                        If m_nStud < m_max_nStud Then
                            m_nStud += 1
                            m_dA = 24
                            Elementteilung = 2
                            Exit Sub
                        End If
                    Else
                        ' m_anord is capped at 100 only for the "Sonder" group; every other group
                        ' always advances.
                        If (m_Anordnungsgruppe <> "Sonder") Or (m_anord < 100) Then m_anord += 1
                    End If

                ' Diameter 25 is tried only after both checks for 24 have failed or 24 is not
                ' selected.
                Case m_reqAs_25 / m_Elementanzahl <= m_nc * PI / 4 * (25 ^ 2) And m_select25
                    m_dA = 25
                Case (m_reqAs_25 / m_Elementanzahl <= 3 * PI / 4 * (25 ^ 2) / m_AscCorrection) And m_select25
                    If m_ThreeStudC_accept Then
                        If m_nStud < m_max_nStud Then
                            m_nStud += 1
                            m_dA = 25
                            Elementteilung = 2
                            Exit Sub
                        End If
                    Else
                        If (m_Anordnungsgruppe <> "Sonder") Or (m_anord < 100) Then m_anord += 1
                    End If
                ' No diameter fits, so m_dA stays 0 and the arrangement counter m_anord is
                ' advanced under the same cap.
                Case Else
                    If (m_Anordnungsgruppe <> "Sonder") Or (m_anord < 100) Then m_anord += 1
            End Select

        Else
            ' Three-stud branch: the same ascending search, but every hit sets Elementteilung to
            ' 2, and from diameter 20 upward the capacity is divided by m_AscCorrection.
            Select Case True
                Case m_reqAs_10 / m_Elementanzahl <= m_nc * PI / 4 * (10 ^ 2) And m_select10
                    m_dA = 10
                    Elementteilung = 2
                Case m_reqAs_12 / m_Elementanzahl <= m_nc * PI / 4 * (12 ^ 2) And m_select12
                    m_dA = 12
                    Elementteilung = 2
                Case m_reqAs_14 / m_Elementanzahl <= m_nc * PI / 4 * (14 ^ 2) And m_select14
                    m_dA = 14
                    Elementteilung = 2
                Case m_reqAs_16 / m_Elementanzahl <= m_nc * PI / 4 * (16 ^ 2) And m_select16
                    m_dA = 16
                    Elementteilung = 2
                Case m_reqAs_18 / m_Elementanzahl <= m_nc * PI / 4 * (18 ^ 2) And m_select18
                    m_dA = 18
                    Elementteilung = 2
                Case m_reqAs_20 / m_Elementanzahl <= m_nc * PI / 4 * (20 ^ 2) / m_AscCorrection And m_select20
                    m_dA = 20
                    Elementteilung = 2
                Case m_reqAs_24 / m_Elementanzahl <= m_nc * PI / 4 * (24 ^ 2) / m_AscCorrection And m_select24
                    m_dA = 24
                    Elementteilung = 2
                Case m_reqAs_25 / m_Elementanzahl <= m_nc * PI / 4 * (25 ^ 2) / m_AscCorrection And m_select25
                    m_dA = 25
                    Elementteilung = 2
                Case Else
                    If (m_Anordnungsgruppe <> "Sonder") Or (m_anord < 100) Then m_anord += 1
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Three studs per element are chosen for deep slabs (dv &gt; 500) with a small equivalent
    ''' column size ueb (&lt; 500) and a high load (VEd &gt; 0.85 * VRdc(1)). Example: A = B = 400
    ''' gives ueb = 1.13 * 400 = 452, which passes. A m_Fall outside the listed cases leaves ueb at
    ''' 0, which also passes the size test.
    ''' </summary>
    Protected Overrides Sub Get_Is3Stud()

        Dim ueb As Double
        'Checking for 3 Stud arrangement
        Select Case m_Fall
            Case 1, 2, 3, 4, 9, 10
                ueb = 1.13 * Math.Sqrt(m_A * m_B) 'ql to u in the bladed zone
            Case 5, 6, 7
                ueb = m_A ' ql to u in the bladed zone
            Case 8
                ueb = 1.13 * Math.Sqrt(m_A * m_A)
        End Select

        If m_dv > 500 And ueb < 500 And m_VEd > 0.85 * m_VRdc(1) Then
            m_Is3Stud = True
        Else
            m_Is3Stud = False
        End If

        ' Foundations and bottom plates never use the three-stud arrangement, whatever the test
        ' above gave.
        If (m_SlabTyp = eSlabTyp.BottomPlate) Or (m_SlabTyp = eSlabTyp.SingleFoundation) Then
            m_Is3Stud = False
        End If

        ' Raises the studs per element to at least 3, so the capacity checks in Get_Stud_select
        ' use three studs.
        If m_Is3Stud Then m_nc = Math.Max(m_nc, 3)
    End Sub

    ''' <summary>
    ''' Perimeter length at the control distance 0.5 * m_dv.
    ''' </summary>
    Private Function GetU() As Double

        Return Me.Get_u(0.5 * m_dv)

    End Function

    ''' <summary>
    ''' Computes m_dui, the reduction of the perimeter at distance lp caused by openings, in mm. The
    ''' value -1 marks that the perimeter service could not supply it, which triggers the fallback.
    ''' The fallback passes lp / 10 and multiplies each opening's dui by 10, so the opening
    ''' functions work in cm. Openings are indexed from 1.
    ''' </summary>
    Protected Overrides Sub Get_du_holes(lp As Double, Optional affin As Boolean = True)

        'Prerequisite: Calculation of u
        m_dui = 0

        ' Without openings, m_dui stays 0.
        If Öffnungen.Count > 0 Then
            m_dui = -1
            If PerimeterCalculation IsNot Nothing Then
                PerimeterCalculation.SetUiPerimeter(m_PerimeterID, lp, affin)
                Dim perim As IPerimeter = PerimeterService(m_PerimeterID)
                m_dui = perim.deltaU(mm)
            End If

            'If not possible to calculation
            If m_dui < 0 Then

                m_dui = 0

                'Normal case:
                CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_delta_ui(lp / 10, affin)
                For i = 1 To Öffnungen.Count
                    m_dui += Öffnungen(i).dui * 10
                Next i
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores the critical area at 0.5 * m_dv; CalAcrit returns the same value without storing it.
    ''' </summary>
    Private Sub Get_Acrit()

        m_Acrit = Me.GetAcrit(0.5 * m_dv)

    End Sub
    Public Function CalAcrit() As Double
        Return Me.GetAcrit(0.5 * m_dv)

    End Function

    ''' <summary>
    ''' Area enclosed by the critical perimeter at distance lw_crit, by support case m_Fall. Where
    ''' two variants exist, the smaller area is taken. Example for case 1: A = B = 300 and lw = 100
    ''' give 90000 + 120000 + 31415.9 = 241415.9 mm². A m_Fall outside 1..10 returns the Double
    ''' default 0.
    ''' </summary>
    Protected Overrides Function GetAcrit(lw_crit As Double) As Double

        Dim AC1 As Double
        Dim AC2 As Double

        Select Case m_Fall
            Case 1
                'A * B + 2 * lw * (A + B) + Pi*lw² 'ql innerer Rand
                GetAcrit = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
            Case 2
                AC1 = m_A * m_B + lw_crit * (m_A + 2 * m_B) + m_E * (m_A + 2 * lw_crit) + PI * lw_crit ^ 2 / 2
                AC2 = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                GetAcrit = AC1
                If AC2 < AC1 Then GetAcrit = AC2
            Case 3
                'A * B + lw * (2*A + B) + bl * (B + 2 * lw) + Pi*lw²/2 'ql innerer Rand
                'A * B + 2 * lw * (A + B) + Pi*lw² 'ql außenrand
                AC1 = m_A * m_B + lw_crit * (2 * m_A + m_B) + m_c * (m_B + 2 * lw_crit) + PI * lw_crit ^ 2 / 2
                AC2 = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                GetAcrit = AC1
                If AC2 < AC1 Then GetAcrit = AC2

            Case 4
                AC1 = m_A * m_B + lw_crit * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + PI * lw_crit ^ 2 / 4
                AC2 = m_A * m_B + 2 * lw_crit * (m_A + m_B) + PI * lw_crit ^ 2
                GetAcrit = AC1
                If AC2 < AC1 Then GetAcrit = AC2
            Case 5
                GetAcrit = PI * (m_A / 2 + lw_crit) ^ 2
            Case 6
                'Pi * (A/2 + lw)²/2 + (A + 2 * lw) * (A/2 + E) 'ql ohne Rand
                AC1 = PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
                AC2 = PI * (m_A / 2 + lw_crit) ^ 2
                GetAcrit = AC1
                If AC2 < AC1 Then GetAcrit = AC2
            Case 7
                AC1 = PI * (m_A / 2 + lw_crit) ^ 2 / 4 + (lw_crit + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
                AC2 = PI * (m_A / 2 + lw_crit) ^ 2
                GetAcrit = AC1
                If AC2 < AC1 Then GetAcrit = AC2
            Case 8
                AC1 = m_B * (2 * m_A - m_B) + 2 * m_A * lw_crit + PI * lw_crit ^ 2 / 4
                GetAcrit = AC1
            Case 9
                ' m_Fall9Twisted swaps which side gets the doubled lw_crit term.
                If Not m_Fall9Twisted Then
                    GetAcrit = m_A * m_B + lw_crit * (m_A + 2 * m_B) + PI * lw_crit ^ 2 / 2
                Else
                    GetAcrit = m_A * m_B + lw_crit * (2 * m_A + m_B) + PI * lw_crit ^ 2 / 2
                End If
            Case 10
                ' The shorter side forms the round ends, and the length difference is added as a
                ' straight strip of width side + 2 * lw_crit.
                If m_A >= m_B Then
                    GetAcrit = PI * (m_B / 2 + lw_crit) ^ 2 + (m_A - m_B) * (m_B + 2 * lw_crit)
                Else
                    GetAcrit = PI * (m_A / 2 + lw_crit) ^ 2 + (m_B - m_A) * (m_A + 2 * lw_crit)
                End If
        End Select

    End Function

    ''' <summary>
    ''' Caps the effective side lengths a1 and b1 at 3 * dv; for the interior case the longer side
    ''' is also capped at 4 times the shorter side. A column counts as a blade column when a side is
    ''' cut by more than 0.01, or when 12 * dv - 2 * (a1 + b1) is negative. Example: A = 800, B =
    ''' 200, dv = 250 give b1 = 200, a1 = 750, length = 1100, and a blade column because 800 - 750
    ''' &gt; 0.01. a1 and b1 are passed to ST divided by 10.
    ''' </summary>
    Public Overrides Function IsBladeColumn() As Boolean

        Select Case m_Fall
            Case 1 'Intern
                If m_A >= m_B Then
                    m_b1 = Math.Min(Math.Min(m_B, 3 * m_dv), m_B)
                    m_a1 = Math.Min(Math.Min(4 * m_B, 3 * m_dv), m_A)
                Else
                    m_a1 = Math.Min(Math.Min(m_A, 3 * m_dv), m_A)
                    m_b1 = Math.Min(Math.Min(4 * m_A, 3 * m_dv), m_B)
                End If

                Dim length As Double = 12 * m_dv - 2 * (m_a1 + m_b1)

                m_aIsBladeColumn = (Math.Abs(m_A - m_a1) > 0.01)
                m_bIsBladeColumn = (Math.Abs(m_B - m_b1) > 0.01)

                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or (length < 0)
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10

                m_IsBladeColumn = ST.IsBladeColumn
                Return ST.IsBladeColumn

            Case 2, 9 'Rand
                m_b1 = Math.Min(Math.Min(m_B, 3 * m_dv), m_B)
                m_a1 = Math.Min(3 * m_dv, m_A)

                Dim length As Double = (12 * m_dv - 2 * (m_a1 + m_b1))

                ' length is computed from the capped b1 before b1 is reset to the full side B, so
                ' the edge side never marks a blade.
                m_b1 = m_B

                m_aIsBladeColumn = (Math.Abs(m_A - m_a1) > 0.01)
                m_bIsBladeColumn = False

                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or (length < 0)
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10

                m_IsBladeColumn = ST.IsBladeColumn
                Return ST.IsBladeColumn

            Case 3 'Ecke
                m_a1 = Math.Min(Math.Min(m_A, 3 * m_dv), m_A)
                m_b1 = Math.Min(3 * m_dv, m_B)

                Dim length As Double = 12 * m_dv - 2 * (m_a1 + m_b1)

                ' For the corner case the roles are swapped: a1 is taken in full and only b1 can
                ' mark a blade.
                m_a1 = m_A

                m_aIsBladeColumn = False
                m_bIsBladeColumn = (Math.Abs(m_B - m_b1) > 0.01)

                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or (length < 0)
                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10

                m_IsBladeColumn = ST.IsBladeColumn
                Return ST.IsBladeColumn

            Case 10 '2-fach Rand
                Dim length As Double
                If m_A >= m_B Then
                    m_b1 = m_B
                    m_a1 = Math.Min(Math.Min(4 * m_B, 3 * m_dv), m_A)
                    If m_a1 < m_B Then m_a1 = m_B
                    ' Rounded column: the perimeter is b1 * PI + 2 * (a1 - b1). a1 is raised to at
                    ' least b1, so the straight part is never negative.
                    length = 12 * m_dv - (m_b1 * PI + 2 * (m_a1 - m_b1))
                Else
                    m_a1 = m_A
                    m_b1 = Math.Min(Math.Min(4 * m_A, 3 * m_dv), m_B)
                    If m_b1 < m_A Then m_b1 = m_A
                    length = 12 * m_dv - (m_a1 * PI + 2 * (m_b1 - m_a1))
                End If

                m_aIsBladeColumn = (Math.Abs(m_A - m_a1) > 0.01)
                m_bIsBladeColumn = (Math.Abs(m_B - m_b1) > 0.01)
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or (length < 0)

                ST.a1 = m_a1 / 10
                ST.b1 = m_b1 / 10

                m_IsBladeColumn = ST.IsBladeColumn
                Return ST.IsBladeColumn

            ' Any other support case is never a blade column and uses the full sides.
            Case Else

                m_aIsBladeColumn = False
                m_bIsBladeColumn = False

                ST.IsBladeColumn = False
                m_IsBladeColumn = False
                m_a1 = m_A
                m_b1 = m_B

                Return False
        End Select

    End Function

    ''' <summary>
    ''' Checks for openings which are inside the stud
    ''' </summary>
    Private Sub CheckOpenings()

        ' ST.d and ST.b are temporarily set to the shear head size in cm, so the collision check
        ' tests openings against the shear head. They are then restored to the column size in cm.
        ' The first overlapping opening sets error code 1300 and ends the check.
        If m_WithSteelShearHead And Öffnungen.Count > 0 And Not m_SteelShearHead Is Nothing Then
            ST.d = m_SteelShearHead.A.Value(cm)
            ST.b = m_SteelShearHead.A.Value(cm)
            CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_Check_Kollision()
            ST.d = m_A / 10
            ST.b = m_B / 10
            For i = 1 To Öffnungen.Count
                If Öffnungen(i).Überschneidung_Stütze Then
                    m_ErrorCode = 1300
                    Exit Sub
                End If
            Next i
        End If
    End Sub
    Public Overrides Sub Refresh()
        If PerimeterCalculation IsNot Nothing Then
            PerimeterCalculation.SetUcritPerimeter(0.5 * m_dv)
        End If
    End Sub
    ''' <summary>
    ''' Unlike Refresh, clears every stored perimeter first and, when allowed, also rebuilds the
    ''' outer perimeter through Get_vorhua.
    ''' </summary>
    Public Sub RefreshPerimeters()
        If PerimeterCalculation IsNot Nothing Then
            PerimeterService.Clear()
            PerimeterCalculation.SetUcritPerimeter(0.5 * m_dv)
            If m_allowRefreshPerimeterUa Then Get_vorhua()
        End If
    End Sub

    ''' <summary>
    ''' The spacing limits scale with dv. Example with dv = 250: without m_IsArt03 they are 375
    ''' (inner) and 750 (outer). With m_IsArt03 in a foundation they are min(425, 375) = 375 and
    ''' min(875, 500) = 500.
    ''' </summary>
    Protected Overrides Sub SetDistanceLimits()
        If m_IsArt03 Then
            zulElemabst = 1.7 * m_dv
            m_S_tang_Max_Outside = 3.5 * m_dv
            zulElemabst_Aussen = m_S_tang_Max_Outside
            If m_SlabTyp = eSlabTyp.SingleFoundation Or m_SlabTyp = eSlabTyp.BottomPlate Then
                zulElemabst = Math.Min(zulElemabst, 1.5 * m_dv)
                m_S_tang_Max_Outside = Math.Min(m_S_tang_Max_Outside, 2 * m_dv)
                zulElemabst_Aussen = Math.Min(zulElemabst_Aussen, 2 * m_dv)
            End If
        Else
            zulElemabst = 1.5 * m_dv
            m_S_tang_Max_Outside = 3 * m_dv
            zulElemabst_Aussen = m_S_tang_Max_Outside
        End If
    End Sub

    ''' <summary>
    ''' Finds the governing perimeter variant. It builds each candidate variant for the support
    ''' case, reads its net length and keeps the shortest. Ties go to the later variant because the
    ''' comparisons are strict. PerimeterService keeps the variant built last under perimeterID.
    ''' </summary>
    Public Overrides Function GetInnerPerimeterType() As PerimeterType
        Dim perimeterID As String = m_PerimeterID
        Dim lp As Double = m_ucrit_fac * m_d
        ' The outer perimeter "ua" lies at m_ls plus half of m_dm_red, and also half the
        ' penetration depth when there is no steel shear head.
        If perimeterID = "ua" Then
            If m_WithSteelShearHead Then
                lp = m_ls + 0.5 * m_dm_red
            Else
                lp = m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth)
            End If
        End If
        Select Case m_Fall
            Case 1, 5, 10 'normal and call 10
                m_TempPerimeterType = PerimeterType.umin
            Case 2
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 1)
                Dim l1 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 2)
                Dim l2 As Double = PerimeterService(perimeterID).Net.length(mm)
                If l1 < l2 Then
                    m_TempPerimeterType = PerimeterType.uiminRand
                Else
                    m_TempPerimeterType = PerimeterType.uiminRand2fach
                End If
            Case 3
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 1)
                Dim l1 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 3)
                Dim l3 As Double = PerimeterService(perimeterID).Net.length(mm)
                If l1 < l3 Then
                    m_TempPerimeterType = PerimeterType.uiminEcke
                Else
                    m_TempPerimeterType = PerimeterType.uiminEckeRand
                End If
            Case 4
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 1)
                Dim l1 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 2)
                Dim l2 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 3)
                Dim l3 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 4)
                Dim l4 As Double = PerimeterService(perimeterID).Net.length(mm)

                ' A variant wins only if it is strictly shorter than every later one; otherwise
                ' the test moves on to the next.
                If l1 < l2 And l1 < l3 And l1 < l4 Then
                    m_TempPerimeterType = PerimeterType.uiminRand
                ElseIf l2 < l3 And l2 < l4 Then
                    m_TempPerimeterType = PerimeterType.uiminRandFlügel
                ElseIf l3 < l4 Then
                    m_TempPerimeterType = PerimeterType.uiminRand3Flügel
                Else
                    m_TempPerimeterType = PerimeterType.uiminInnen
                End If
                'Rand-Perimeter für rechteckige Perimeter
            Case 6
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 5)
                Dim l5 As Double = PerimeterService(perimeterID).Net.length(mm)
                ' Variant 62 is used when the plate has a top or bottom edge, otherwise variant
                ' 63; both lengths end up in l62.
                If PL.Rand_Oben Or PL.Rand_Unten Then
                    PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 62)
                Else
                    PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 63)
                End If
                Dim l62 As Double = PerimeterService(perimeterID).Net.length(mm)

                If l5 < l62 Then
                    m_TempPerimeterType = PerimeterType.uiminRand
                Else
                    m_TempPerimeterType = PerimeterType.uiminRand2fach
                End If
            Case 7
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 5)
                Dim l5 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 62)
                Dim l62 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 63)
                Dim l63 As Double = PerimeterService(perimeterID).Net.length(mm)
                PerimeterCalculation.SetUiPerimeter(perimeterID, lp, 7)
                Dim l7 As Double = PerimeterService(perimeterID).Net.length(mm)

                If l5 < l62 And l5 < l63 And l5 < l7 Then
                    m_TempPerimeterType = PerimeterType.uiminRand
                ElseIf l62 < l63 And l62 < l7 Then
                    m_TempPerimeterType = PerimeterType.uiminRandFlügel
                ElseIf l63 < l7 Then
                    m_TempPerimeterType = PerimeterType.uiminRand3Flügel
                Else
                    m_TempPerimeterType = PerimeterType.uiminInnen
                End If

                    'Vorbereitung der Berechnung der Randperimeter
            Case 8
                'L-Shape
                m_TempPerimeterType = PerimeterType.ueb
            Case 9
                m_TempPerimeterType = PerimeterType.ubw

        End Select

        ' The result is stored as the outer type for "ua" and as the inner type for any other ID.
        If perimeterID = "ua" Then
            m_OuterPerimeterType = m_TempPerimeterType
        Else
            m_InnerPerimeterType = m_TempPerimeterType
        End If

        Return m_TempPerimeterType

    End Function


#End Region 'Perimeter

#Region "Bemessung"

    ''' <summary>
    ''' Weights the depths by reinforcement ratio times depth: (ρx*dx² + ρy*dy²) / (ρx*dx + ρy*dy).
    ''' Example: ρ = 0.01 in both directions, dx = 220 and dy = 200 give (484 + 400) / 4.2 = 210.48.
    ''' With zero ratios or m_ApproximationLevel = 1, the plain mean is used. The final m_dv is the
    ''' input depth minus the penetration depth.
    ''' </summary>
    Private Sub Set_dv()

        Dim x As Double
        Dim y As Double

        'Calculation of dv in calculation direction x and y under consideration of the reinforcement ratios
        If (m_roh_x + m_roh_y > 0) And m_ApproximationLevel <> 1 Then
            x = (m_roh_x * m_dm_x)
            y = (m_roh_y * m_dm_y)
            m_dv = (x * m_dm_x + y * m_dm_y) / (x + y) '.Nenner

            x = (m_roh_x * m_dm_x_Input)
            y = (m_roh_y * m_dm_y_Input)
            m_dv_Input = (x * m_dm_x_Input + y * m_dm_y_Input) / (x + y) '.Nenner
        Else

            'Calculation of dv in the two calculation directions and building of the geometrical average (if roh = 0)
            m_dv = (m_dm_x + m_dm_y) / 2
            m_dv_Input = (m_dm_x_Input + m_dm_y_Input) / 2
        End If

        'Also dv nochmals mit dv_Input reduzieren
        m_d = m_dv_Input
        m_dv = m_dv_Input - m_hA_PenetrationDepth

        ' m_dv_red subtracts m_co for foundations and bottom plates and m_cu for all other slab
        ' types.
        Select Case m_SlabTyp
            Case eSlabTyp.SingleFoundation, eSlabTyp.BottomPlate
                'Calculation of d@ in both directions
                m_dv_red = m_dv_Input - m_co
            Case Else
                'Calculation of d@ in both directions
                m_dv_red = m_dv_Input - m_cu
        End Select

    End Sub

#End Region 'Bemessung

#Region "Kostenoptimierung"


    ''' <summary>
    ''' Rail cost, linear in the stud count and the height above 200: cr / 100 * 0.7056 * (nStud *
    ''' (j + k1*(ha - 200) + k2 + Ap*Az) + l*k*ml + lpro). Diameters other than 14, 18, 20 and 24
    ''' leave the coefficients at 0, so only the lpro term remains.
    ''' </summary>
    Private Function Get_CostLanladexRiss31() As Double

        Dim cr As Double = 219.8 'Stahlpreis in CHF pro 100 kg    March 2018: 198 bis 241 CHF
        Dim j As Double
        Dim k1 As Double
        Dim k2 As Double
        Dim k As Double
        Dim Ap As Double = 75 'Auflagerplatte in mm² => fertige Dübelschieneneinheiten allerdings mit Platte, die unter die Dübel ragt
        Dim Az As Double
        Dim l As Double = m_l
        Dim lpro As Double = 3 'Längen grösser 3 genau berechnen, kleiner 3 aufrunden max. 3 laufende Meter benötigt.
        Dim ml As Double = 1.1 ' Faktor für Gewindestummel , Mutter und Unterlagsscheibe
        ' Gewindeschieneninhalt teurer

        Select Case m_dA
            Case 14
                j = 0.558
                k1 = 0.00133
                k2 = 0.17
                k = 0.00471
                Az = 0.025
            Case 18
                j = 0.761
                k1 = 0.0022
                k2 = 0.19
                k = 0.00471
                Az = 0.025
            Case 20
                j = 0.904
                k1 = 0.00271
                k2 = 0.2125
                k = 0.00471
                Az = 0.0333
            Case 24
                j = 1.22
                k1 = 0.00391
                k2 = 0.2125
                k = 0.00707
                Az = 0.0333
        End Select

        Get_CostLanladexRiss31 = 0.7056000000000001 * cr / 100 * (m_nStud * (j + k1 * (m_ha - 200) + k2 + Ap * Az) + l * k * ml + lpro)

    End Function

    ''' <summary>
    ''' Rebuilds m_Cost from zero: the shear head price, plus stud cost only when reinforcement is
    ''' needed.
    ''' </summary>
    Private Sub Get_Cost()

        m_Cost = 0
        Dim SinglecCost As Double = 0

        If m_WithSteelShearHead Then
            m_Cost += m_SteelShearHead.PF
        End If

        If m_Is_As_necessary Then
            Select Case m_HDBArt
                Case eHDBArt.HDB2er3er, eHDBArt.HDBcomplete, eHDBArt.HDB_F
                    ' Per-stud price rises linearly per 10 units of m_ha above 135. Example: d =
                    ' 12 and m_ha = 235 give 3.80; with 3 studs and 8 elements the stud cost is
                    ' 91.2. Diameters not listed add nothing.
                    Select Case m_dA
                        Case 10
                            SinglecCost = 3.18 + 0.053 * (m_ha - 135) / 10
                        Case 12
                            SinglecCost = 3.18 + 0.062 * (m_ha - 135) / 10
                        Case 14
                            SinglecCost = 3.92 + 0.081 * (m_ha - 135) / 10
                        Case 16
                            SinglecCost = 4.61 + 0.112 * (m_ha - 135) / 10
                        Case 20
                            SinglecCost = 5.43 + 0.084 * (m_ha - 135) / 10
                        Case 25
                            SinglecCost = 8.51 + 0.14 * (m_ha - 135) / 10
                        Case 11, 13, 15
                    End Select
                    m_Cost += SinglecCost * m_nStud * m_Elementanzahl

                Case eHDBArt.LANLADEX_RISS_31
                    m_Cost += Get_CostLanladexRiss31() * m_Elementanzahl
                Case Else
                    'Nothing to do.

            End Select

        End If
    End Sub


#End Region 'Kostenoptimierung

#Region "Typen der Elemente bestimmen"

    ''' <summary>
    ''' Sets the spacing limits and then chooses the rail arrangement. Each candidate gets an
    ''' element count and a diameter search. The first candidate with a diameter and acceptable
    ''' tangential spacing is stored in m_StudrailPositions and ends the method. If none passes,
    ''' m_StudrailPositions stays Nothing.
    ''' </summary>
    Protected Overrides Sub Get_Typ()

        Dim uCrit As Double
        m_StudrailPositions = Nothing
        Call SetDistanceLimits()

        Select Case HDBArt
            Case eHDBArt.HDB2er3er
                uCrit = 1.5 * m_ld
            Case eHDBArt.HDB_F, eHDBArt.LANLADEX_RISS_31
                uCrit = m_d
            Case eHDBArt.HDBcomplete
                If m_lsExisting < 1.13 * m_d Then
                    uCrit = 1.5 * m_ld
                Else
                    uCrit = m_d
                End If
            Case eHDBArt.LANLADEX_31, eHDBArt.LANLADEX_32
                uCrit = m_d
        End Select

        If (m_SlabTyp = eSlabTyp.SingleFoundation) Or (m_SlabTyp = eSlabTyp.BottomPlate) Then
            ' Foundations and bottom plates override the rail-type distance with m_zcf * m_dv.
            uCrit = m_zcf * m_dv
        End If

        m_dA = 0
        ' Saves m_nStud, because Get_Stud_select may add a stud for a candidate that is later
        ' rejected.
        Dim m_nStudMerker As Integer = m_nStud
        ' Drops candidates whose type full name appears in StudrailPositionsFilter; if that
        ' removes all of them, the unfiltered list is used.
        Dim StudrailPositions As List(Of IStudrailPositions) = StudrailPosition.ListOfStudrailPositions.Where(Function(Bl) (Not StudrailPositionsFilter.Where(Function(path) bl.GetType().FullName.ToString(CultureInfo.InvariantCulture) = path).Any)).ToList
        If StudrailPositions.Count = 0 Then StudrailPositions = StudrailPosition.ListOfStudrailPositions  'if ListOfStudrailPositions is empty because blade column is too small
        For i = 0 To StudrailPositions.Count - 1
            Dim bl As IStudrailPositions = StudrailPositions(i)
            m_Elementanzahl = CheckRailsCutsPerimeter(bl)
            Call Get_Stud_select()
            If m_dA > 0.001 Then
                ' The inner spacing is measured at the smaller of the existing rail length and
                ' uCrit; the outer spacing is measured at the full existing length.
                Bemess.ElemabstD = StudrailPosition.GetMaxTangentialDistance(bl, Math.Min(m_lsExisting, uCrit))
                Bemess.ElemabstDaus = StudrailPosition.GetMaxTangentialDistance(bl, m_lsExisting)

                ' When the arrangement is manipulated, a spacing failure keeps m_dA and m_nStud,
                ' but the candidate is still not stored and the loop continues.
                If Bemess.ElemabstD > zulElemabst Then
                    If Not StudrailPosition.IsArrangementManipulated Then
                        m_dA = 0
                        m_nStud = m_nStudMerker
                    End If
                ElseIf Bemess.ElemabstDaus > zulElemabst_Aussen And i <> StudrailPositions.Count - 1 Then
                    If Not StudrailPosition.IsArrangementManipulated Then
                        m_dA = 0
                        m_nStud = m_nStudMerker
                    End If
                Else
                    m_StudrailPositions = bl
                    Exit Sub
                End If
            End If
        Next i

    End Sub

#End Region 'Typen der Elemente bestimmen

End Class
