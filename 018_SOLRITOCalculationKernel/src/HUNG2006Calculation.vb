' Runs a punching-shear check for a slab at a column and reports the results as numbers and as
' formula text with inline markup tags. Calculation first derives the resistance without shear
' reinforcement at the critical perimeter. If the static or dynamic shear exceeds it, Calculation
' takes one of two routes. The stirrup route calls Get_un_DIN1045_1 once per perimeter and grows
' the per-perimeter arrays. The stud route (m_WithHDB) sizes the required area, bar counts, stud
' count and provided resistance. The read-only properties and the text builders only read fields
' that Calculation or Get_VRd_ct_a wrote, so they are meaningful only after a run.
Imports Pririra.Contracts
Imports Pririra.Contracts.Services
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.DependencyRules.Contracts
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Math

Public Class HUNG2006Calculation
    Inherits SOLRITO.Calculation.Kernel.DesignCodeMethodBase



#Region "Field"
    ''' <summary>
    ''' Set to 0 in the constructor. In both vRd_ct formulas in Calculation it is subtracted as
    ''' 0.12·SIGMA_cd before the multiplication by d, so at 0 the normal stress has no effect.
    ''' </summary>
    Private m_SIGMA_cd As Double
    ''' <summary>
    ''' Perimeter lengths indexed by perimeter number n, starting at 1. m_u is taken at distance lw
    ''' and m_ua at lw + 1.5·d. Get_un_DIN1045_1 resizes both with ReDim Preserve, so index 0 exists
    ''' but is never written.
    ''' </summary>
    Private m_u(), m_ua() As Double
    ''' <summary>
    ''' Number of perimeters the stirrup loop produced. Calculation resets it to 0 before the loop.
    ''' </summary>
    Private m_nU As Integer
    ''' <summary>
    ''' Required reinforcement area per perimeter, never below that perimeter's minimum area.
    ''' </summary>
    Private m_Asw() As Double
    ''' <summary>
    ''' True where the minimum area replaced the computed area for that perimeter.
    ''' </summary>
    Private m_IsMinAsw() As Boolean
    ''' <summary>
    ''' m_lw holds each perimeter's distance; m_du holds the value of m_dui read right after that
    ''' perimeter's Get_u call.
    ''' </summary>
    Private m_lw(), m_du() As Double
    Private m_LiveLoad As Double
    Private m_WithBondVerficationInUcrit As Boolean
    ''' <summary>
    ''' Shear per unit length at the inner (m_vEdi) and outer (m_vEdia) perimeter of each step.
    ''' m_BETA_red_DIN is written only when the reduced beta follows the LEF_Cal_H525 or LEF_ua_H525
    ''' rule.
    ''' </summary>
    Private m_vEdi(), m_vEdia(), m_BETA_red_DIN() As Double
    ''' <summary>
    ''' m_Beta_dyn is a percentage; Calculation turns it into the factor m_Beta_dynFak = 1 +
    ''' m_Beta_dyn/100.
    ''' </summary>
    Private m_Beta_dyn, m_Beta_dynFak, m_Beta_dynRed As Double
    Private m_Basis_dyn As SOLRITO.Contracts.EnumDictionary.QdynBasis
    ''' <summary>
    ''' Holds min(0.9; 0.5 + 0.45·|β·VEddynMin|/|vRd_ct_m_crit·ucrit|), the limit that the dynamic
    ''' ratio is compared against.
    ''' </summary>
    Private m_LimitDynSigmaMin_fcdflat As Double
    ''' <summary>
    ''' Holds |β·VEddynMax| / |vRd_ct_m_crit·ucrit|. Any value above 0.001 forces the reinforcement
    ''' branch in Calculation.
    ''' </summary>
    Private m_VEddynMax_Vrdct As Double
    Private m_VRd_ct_a_Dyn As Double

    ''' <summary>
    ''' The constructor defaults this to 1.35 and m_GammaQ to 1.5.
    ''' </summary>
    Private m_GammaG As Double
    Private m_GammaQ As Double
#End Region

#Region "Property"
    Public Property WithBondVerficationInUcrit As Boolean
        Get
            Return m_WithBondVerficationInUcrit
        End Get
        Set(value As Boolean)
            m_WithBondVerficationInUcrit = value
        End Set
    End Property
    Public Property GammaG As Double
        Get
            Return m_GammaG
        End Get
        Set(value As Double)
            m_GammaG = value
        End Set
    End Property
    Public Property GammaQ As Double
        Get
            Return m_GammaQ
        End Get
        Set(value As Double)
            m_GammaQ = value
        End Set
    End Property
    Public ReadOnly Property vorhAsC As Double
        Get
            Return m_vorhAsC
        End Get
    End Property
    Public ReadOnly Property nStud As Integer
        Get
            Return m_nStud
        End Get
    End Property
    Public ReadOnly Property LimitDynSigmaMin_fcdflat As Double
        Get
            Return m_LimitDynSigmaMin_fcdflat
        End Get
    End Property
    Public ReadOnly Property VEddynMax_Vrdct As Double
        Get
            Return m_VEddynMax_Vrdct
        End Get
    End Property
    Public Property maxRohLim As Byte
        Get
            Return m_maxRohLim
        End Get
        Set(value As Byte)
            m_maxRohLim = value
        End Set
    End Property
    Public ReadOnly Property Abs1052_9 As Boolean
        Get
            Return m_Abs1052_9
        End Get
    End Property
    Public ReadOnly Property CalAsInternColumn As Boolean
        Get
            Return m_CalAsInternColumn
        End Get
    End Property
    ''' <summary>
    ''' Setting this also sets m_Small_Interval to its inverse. Accepting secondary elements
    ''' therefore turns off the half-d stud recount in Calculation.
    ''' </summary>
    Public Property Accept_Secoundary As Boolean
        Get
            Return m_Accept_Secoundary
        End Get
        Set(value As Boolean)
            m_Accept_Secoundary = value
            m_Small_Interval = (Not m_Accept_Secoundary)
        End Set
    End Property
    ''' <summary>
    ''' Caps the reinforcement ratio in percent at 2.0. With fck 30 and fyk 500 it gives
    ''' 0.306·30/500·100 = 1.836. With fck 35 it gives 2.142, which the cap limits to 2.0.
    ''' </summary>
    Public Overrides ReadOnly Property max_roh As Double
        Get
            Return Math.Min(0.306 * m_fck / m_fyk * 100, 2.0)
        End Get
    End Property
    ''' <summary>
    ''' Computes 40·fcd/fyd capped at 2.0. With fcd 17, fyk 500 and γs 1.15, fyd is 434.78, giving
    ''' 1.564.
    ''' </summary>
    Public ReadOnly Property max_rohDIN As Double
        Get
            Return Math.Min(40.0 * m_fcd / (m_fyk / m_GAMMA_S), 2.0)
        End Get
    End Property
    ''' <summary>
    ''' Same as max_rohDIN with the steel stress reduced to 0.85·fyd, so the value is higher. The
    ''' numbers above give 1.840.
    ''' </summary>
    Public ReadOnly Property max_rohH525 As Double
        Get
            Return Math.Min(40.0 * m_fcd / (m_fyk / m_GAMMA_S * 0.85), 2.0)
        End Get
    End Property
    Public ReadOnly Property min_roh_M As Double
        Get
            Return m_min_roh_M
        End Get
    End Property
    Public ReadOnly Property min_roh_Mx As Double
        Get
            Return m_min_roh_Mx
        End Get
    End Property
    Public ReadOnly Property min_roh_My As Double
        Get
            Return m_min_roh_My
        End Get
    End Property
    ''' <summary>
    ''' Switches to the reduced-shear label once m_SIGMA_0 reaches 0.001.
    ''' </summary>
    Public ReadOnly Property VEd_TEXT As String
        Get
            If m_SIGMA_0 >= 0.001 Then
                Return "V</t/Ed,Red/>"
            Else
                Return "V</t/Ed/>"

            End If
        End Get
    End Property
    Public Property VEddynMax As Double
        Get
            Return m_VEddynMax
        End Get
        Set(value As Double)
            m_VEddynMax = value
        End Set
    End Property
    Public Property VEddynMin As Double
        Get
            Return m_VEddynMin
        End Get
        Set(value As Double)
            m_VEddynMin = value
        End Set
    End Property
    Public ReadOnly Property BetaDynFak As Double
        Get
            Return m_Beta_dynFak
        End Get
    End Property
    Public Property BetaDyn As Double
        Get
            Return m_Beta_dyn
        End Get
        Set(value As Double)
            m_Beta_dyn = value
        End Set
    End Property
    Public Property BasisDyn As SOLRITO.Contracts.EnumDictionary.QdynBasis
        Get
            Return m_Basis_dyn
        End Get
        Set(value As SOLRITO.Contracts.EnumDictionary.QdynBasis)
            m_Basis_dyn = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexer over m_vEdi by perimeter number. An index above the last computed perimeter
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property vEdi(Index As Byte) As Double
        Get
            Return m_vEdi(Index)
        End Get
    End Property
    Public ReadOnly Property vEdia(Index As Byte) As Double
        Get
            Return m_vEdia(Index)
        End Get
    End Property
    Public ReadOnly Property Beta_red_DIN(Index As Byte) As Double
        Get
            Return m_BETA_red_DIN(Index)
        End Get
    End Property
    Public ReadOnly Property VEd_BetaFak As Double
        Get
            Return m_VEd_BetaFak
        End Get
    End Property
    Public ReadOnly Property vRd_max_m As Double
        Get
            Return m_vRd_max_m
        End Get
    End Property
    Public ReadOnly Property VRd_sy_Text As String
        Get

            Dim sign As String
            ' Both sides are rounded to 0.1 before comparing, so the printed sign always agrees
            ' with the two printed numbers.
            Dim vorh As Double = Math.Round(m_VRd_sy, 1)
            If vorh < Math.Round(m_VEd_BetaFak / 1000, 1) Then
                sign = " < "
            ElseIf vorh > Math.Round(m_VEd_BetaFak / 1000, 1) Then
                sign = " > "
            Else
                sign = " = "
            End If
            Return "V</t/Rd,sy/> = m</sy/#215/>n</sy/#215/>A</t/A/></sy/#215/>f</t/yd/>/</sy/h/> = " & Format(m_VRd_sy, "0.0") & " kN" & sign &
                    Format(m_VEd_BetaFak / 1000, "0.0") & " kN = " & VEd_TEXT & "</sy/#215/> </sy/b/>   (</sy/h/> = " & Format(m_nue, "0.00") & ")"
        End Get
    End Property
    Public ReadOnly Property VRd_sy_Dyn_Text As String
        Get

            Dim sign As String
            ' Replaces the design steel stress fyd with the stress range 70/γs to get the fatigue
            ' resistance of the same area. With γs 1.15 the range is 60.87.
            Dim vorh As Double = m_VRd_sy / m_fyd * (70.0 / m_GAMMA_S)
            Dim vorhRound As Double = Math.Round(vorh, 1)
            ' The action side is the shear range (VEddynMax − VEddynMin) times the dynamic factor,
            ' scaled by 1/1000.
            If vorhRound < Math.Round((m_VEddynMax - m_VEddynMin) * m_Beta_dynFak / 1000, 1) Then
                sign = " < "
            ElseIf vorhRound > Math.Round((m_VEddynMax - m_VEddynMin) * m_Beta_dynFak / 1000, 1) Then
                sign = " > "
            Else
                sign = " = "
            End If
            Return "V</t/Rd,sy dyn/> = m</sy/#215/>n</sy/#215/>A</t/A/></sy/#215/></sy/Ds/></t/Rsd/>/</sy/h/> = " & Format(vorh, "0.0") & " kN" & sign &
                   Format((m_VEddynMax - m_VEddynMin) * m_Beta_dynFak / 1000, "0.0") & " kN = V</t/Ed,dyn/></sy/#215/> </sy/b/></t/dyn/>"

        End Get
    End Property
    Public ReadOnly Property DynText_ucrit As String
        Get
            Dim Text As String = "</sy/b/></sy/#215/>V</t/Ed,max/> / V</t/rd,ct,crit/> = "
            ' Recomputes from the current fields the same ratio and limit that Calculation stores
            ' in m_VEddynMax_Vrdct and m_LimitDynSigmaMin_fcdflat.
            Dim Vorh As Double = (System.Math.Abs(m_Beta_dynFak * m_VEddynMax) / System.Math.Abs(m_vRd_ct_m_crit * m_ucrit))
            Dim erf = Math.Min(0.9, (0.5 + 0.45 * System.Math.Abs(m_Beta_dynFak * m_VEddynMin) / System.Math.Abs(m_vRd_ct_m_crit * m_ucrit)))
            Dim sign As String
            ' The sign comes from the difference of the two 2-decimal rounded values. For example,
            ' a ratio of 0.7234 and a VEdmin ratio of 0.4 give a limit of 0.68, a difference of
            ' 0.04, and the sign " > ".
            Dim vorhRound As Double = Math.Round(Math.Round(Vorh, 2) - Math.Round(erf, 2), 2)
            If vorhRound < 0.0 Then
                sign = " < "
            ElseIf vorhRound > 0.0 Then
                sign = " > "
            Else
                sign = " = "
            End If
            Text += Format(Vorh, "0.00") & sign & Format(erf, "0.00")
            Text += " = </k/min/> { " & Format(0.5, "0.0") & "+" & Format(0.45, "0.00") & "</sy/b/></sy/#215/>V</t/Ed,min/> / V</t/rd,ct,crit/> ; " & Format(0.9, "0.0") & " }"
            Return Text
        End Get
    End Property
    Public ReadOnly Property DynText_ua As String
        Get
            Dim Text As String = "</sy/b/></t/dyn, red/></sy/#215/>V</t/Ed,max/> / V</t/rd,ct,a/> = "
            ' Same check as DynText_ucrit but with the reduced dynamic beta and the outer
            ' resistance m_VRd_ct_a_Dyn as the divisor.
            Dim Vorh As Double = m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn
            Dim erf = Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn)
            Dim sign As String
            Dim vorhRound As Double = Math.Round(Math.Round(Vorh, 2) - Math.Round(erf, 2), 2)
            If vorhRound < 0.0 Then
                sign = " < "
            ElseIf vorhRound > 0.0 Then
                sign = " > "
            Else
                sign = " = "
            End If
            Text += Format(Vorh, "0.00") & sign & Format(erf, "0.00")
            Text += " = </k/min/> { " & Format(0.5, "0.0") & "+" & Format(0.45, "0.00") & "</sy/#215/></sy/b/></t/dyn, red/></sy/#215/>V</t/Ed,min/> / V</t/rd,ct,a/> ; " & Format(0.9, "0.0") & " }"
            Return Text
        End Get
    End Property
    Public ReadOnly Property Beta_Formula As String
        Get
            Dim Text As String
            ' m_Fall values 1 and 5, which Calculation maps to an inner perimeter, print only the
            ' value. LEF_Cal_ZUL prints the root formula with c = 1.09 for cases 4 and 7 (corner)
            ' and 1.25 otherwise. Every other case prints the linear form.
            If m_Fall = 1 Or m_Fall = 5 Then
                Text = "</sy/b/> = " & Format(m_BETAfak, "0.00")
            ElseIf m_Beta_From = EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL Then
                Dim c As Double
                Select Case m_Fall
                    Case 4, 7
                        c = 1.09
                    Case Else
                        c = 1.25
                End Select
                Text = "</sy/b/> = </k/max/> { </sqr/5/>1+(e/(" &
                    Format(c, "0.00") & "</sy/#215/>c</t/ß/>))</h/5/></sqr/E/></sy/#215/>(c</t/x/>/c</t/y/>)</h/(" &
                    Format(0.15, "0.00") & "e/cß)/> ; " & Format(1, "0.0") & " } = " & Format(m_BETAfak, "0.000")
            Else
                Text = "</sy/b/> = </k/max/> { 1+e/c</t/ß/> ; " & Format(1.1, "0.0") & " } = " & Format(m_BETAfak, "0.000")
            End If
            Return Text
        End Get
    End Property
    Public ReadOnly Property Beta_red_Formula As String
        Get
            Dim Text As String
            ' Mirrors the branches of Get_VRd_ct_a. For input beta, m_Abmin_ua selects the rule.
            ' For LEF_Cal_ZUL, corners 4 and 7 use 0.2 and all other cases 0.15. Any unmatched
            ' combination yields an empty string.
            Select Case m_Beta_From
                Case EnumDictionary.eLEF_InputCalculation.LEF_Input
                    Select Case m_Abmin_ua
                        Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_HDB
                            Select Case m_Fall
                                Case 4, 7
                                    Text = "</sy/b/></t/red/> = </k/max/> { " & Format(1.17, "0.00") & "</sy/#215/></sy/b/>/" & _
                                             "(1+" & Format(0.2, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1, "0.0") & " } = " & Format(m_BETA_red, "0.00") & " (Z-15.1-213)"
                                Case Else
                                    Text = "</sy/b/></t/red/> = </k/max/> { " & Format(1.17, "0.00") & "</sy/#215/></sy/b/>/" & _
                                             "(1+" & Format(0.15, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1, "0.0") & " } = " & Format(m_BETA_red, "0.00") & " (Z-15.1-213)"
                            End Select
                        Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_H525
                            Text = "</sy/b/></t/red/> = </k/max/> { " & Format(m_BETAfak, "0.00") & "/" & _
                                            "(1+" & Format(0.1, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1.1, "0.0") & " } = " & Format(m_BETA_red, "0.00") & " (Heft 525)"
                        Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_NONE
                            Text = "</sy/b/></t/red/> = </sy/b/> = " & Format(m_BETAfak, "0.00")
                        Case Else
                            Text = String.Empty
                    End Select
                Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL
                    Select Case m_Fall
                        Case 4, 7
                            Text = "</sy/b/></t/red/> = </k/max/> { " & Format(1.17, "0.00") & "</sy/#215/></sy/b/>/" & _
                                             "(1+" & Format(0.2, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1, "0.0") & " } = " & Format(m_BETA_red, "0.00") & " (Z-15.1-213)"
                        Case Else
                            Text = "</sy/b/></t/red/> = </k/max/> { " & Format(1.17, "0.00") & "</sy/#215/></sy/b/>/" & _
                                             "(1+" & Format(0.15, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1, "0.0") & " } = " & Format(m_BETA_red, "0.00") & " (Z-15.1-213)"
                    End Select
                Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_H525
                    Text = "</sy/b/></t/red/> = </k/max/> { " & Format(m_BETAfak, "0.00") & "/" & _
                                            "(1+" & Format(0.1, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1.1, "0.0") & " } = " & Format(m_BETA_red, "0.00") & " (Heft 525)"
                Case Else
                    Text = String.Empty
            End Select
            Return Text
        End Get
    End Property
    Public ReadOnly Property BetaDyn_red_Formula As String
        Get
            Dim Text As String
            ' Same pattern as Beta_red_Formula, but selected by m_Basis_dyn and printing
            ' m_Beta_dynRed.
            Select Case m_Basis_dyn
                Case SOLRITO.Contracts.EnumDictionary.QdynBasis.Z_15_1_213
                    Select Case m_Fall
                        Case 4, 7
                            Text = "</sy/b/></t/dyn, red/> = </k/max/> { " & Format(1.17, "0.00") & "</sy/#215/></sy/b/></t/dyn/>/" & _
                                             "(1+" & Format(0.2, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1, "0.0") & " } = " & Format(m_Beta_dynRed, "0.00") & " (Z-15.1-213)"
                        Case Else
                            Text = "</sy/b/></t/dyn, red/> = </k/max/> { " & Format(1.17, "0.00") & "</sy/#215/></sy/b/></t/dyn/>/" & _
                                             "(1+" & Format(0.15, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1, "0.0") & " } = " & Format(m_Beta_dynRed, "0.00") & " (Z-15.1-213)"
                    End Select
                Case SOLRITO.Contracts.EnumDictionary.QdynBasis.Heft525
                    Text = "</sy/b/></t/dyn, red/> = </k/max/> { " & Format(m_BETAfak, "0.00") & "/" & _
                                            "(1+" & Format(0.1, "0.00") & "</sy/#215/> l</t/s/>/d</t/m/>) ; " & Format(1.1, "0.0") & " } = " & Format(m_Beta_dynRed, "0.00") & " (Heft 525)"
                Case SOLRITO.Contracts.EnumDictionary.QdynBasis.None
                    Text = "</sy/b/></t/dyn, red/> = </sy/b/></t/dyn/> = " & Format(m_BETAfak, "0.00")
                Case Else
                    Text = String.Empty
            End Select
            Return Text
        End Get
    End Property
    Public ReadOnly Property erf_roh As Double
        Get
            Return m_erf_roh
        End Get
    End Property
    Public ReadOnly Property ui(Index As Byte) As Double
        Get
            Return m_u(Index)
        End Get
    End Property
    Public ReadOnly Property ui_Count As Integer
        Get

            ' UBound gives the highest perimeter index, not a count of filled entries. When the
            ' loop stopped at one perimeter, the added constructive perimeter makes this 2 while
            ' m_nU stays 1.
            Return UBound(m_u)

        End Get
    End Property
    Public ReadOnly Property du As Double
        Get
            Return m_dui
        End Get
    End Property
    Public ReadOnly Property lw(Index As Byte) As Double
        Get
            Return m_lw(Index)
        End Get
    End Property
    Public ReadOnly Property lw_SOLRITO As Double
        Get
            Return m_erf_ls

        End Get
    End Property
    Public ReadOnly Property dua As Double
        Get
            Return m_dua
        End Get
    End Property
    Public ReadOnly Property Asw(Index As Byte) As Double
        Get
            Return m_Asw(Index)
        End Get
    End Property
    Public ReadOnly Property IsMinAsw(Index As Byte) As Boolean
        Get
            Return m_IsMinAsw(Index)
        End Get
    End Property
    Public Property LiveLoad As Double
        Get
            Return m_LiveLoad
        End Get
        Set(value As Double)
            m_LiveLoad = value
        End Set
    End Property
    Public ReadOnly Property nSecoundary As Integer
        Get
            Return m_nSecoundary
        End Get
    End Property
    ''' <summary>
    ''' Returns the number of bars of one diameter that Calculation derived from m_AsC. Any diameter
    ''' not in the list returns 0.
    ''' </summary>
    Public ReadOnly Property nStud_C(ds As Byte) As Integer 'Tabelle 4.7 HSK-Nachtrag 2002
        Get
            Select Case ds
                Case 10
                    Return m_nds10
                Case 12
                    Return m_nds12
                Case 14
                    Return m_nds14
                Case 16
                    Return m_nds16
                Case 18
                    Return m_nds18
                Case 20
                    Return m_nds20
                Case 25
                    Return m_nds25
                Case Else
            End Select
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Returns True without any check.
    ''' </summary>
    Protected Overrides Function Get_erfls_Dyn() As Boolean
        Return True
    End Function
    '2006-01-23
    Private Sub Get_un_DIN1045_1(ByVal n As Integer, ByVal konstruktiv As Boolean)
        ' Distance of perimeter n from the column: (0.5 + (n−1)·swfak)·d. With swfak 0.75 and d
        ' 200 this gives 100, 250 and 400 for n = 1, 2, 3.
        Dim lw As Double = (0.5 + (n - 1) * m_swfak) * m_d
        ' Grows every per-perimeter array to index n and keeps the earlier entries. Calling it
        ' with a smaller n than before would cut off the later perimeters.
        ReDim Preserve m_u(n), m_ua(n), m_du(n), m_VRd_ct_a(n), m_Asw(n), m_IsMinAsw(n), m_lw(n), m_vEdi(n), m_vEdia(n)
        m_lw(n) = lw
        m_u(n) = Get_u(lw)
        m_du(n) = m_dui
        '2012-11-02
        m_vEdi(n) = (1 + m_BETA / 100) * m_VEd / m_u(n)
        ' Only the first perimeter is checked against the critical-ratio resistance. Later
        ' perimeters use vRd_ct_m and are scaled by the spacing factor swfak.
        If n = 1 Then
            m_Asw(n) = (m_vEdi(n) - m_vRd_ct_m_crit) * m_u(n) / (m_kappaS * m_fyd)
        Else
            m_Asw(n) = (m_vEdi(n) - m_vRd_ct_m) * m_u(n) / (m_kappaS * m_fyd) * m_swfak
        End If
        Dim fctm As Double
        ' With fck 30 the first formula gives 0.3·30^(2/3) = 2.90. Concrete above 50 uses the
        ' logarithmic form.
        If m_fck <= 50 Then
            fctm = 0.3 * (m_fck) ^ (2 / 3)  'EC2 Tab3.1
        Else
            fctm = 2.12 * Math.Log(1 + (m_fck + 8) / 10)
        End If 'EC2 Gl 3.3

        Dim Asw_min As Double = m_n1 * 0.16 * fctm / m_fyk * m_swfak * m_d * m_u(n) 'EC2 Gl 17.14

        ' The minimum governs whenever the computed area is smaller, and the flag records which
        ' value was used.
        If m_Asw(n) < Asw_min Then
            m_Asw(n) = Asw_min
            m_IsMinAsw(n) = True
        Else
            m_IsMinAsw(n) = False
        End If

        Select Case m_Beta_From
            Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_H525
                ' With BETAfak 1.4, lw 250 and d 200 the divisor is 1.125, giving 1.244; the
                ' result never falls below 1.1. m_BETA_red keeps the last perimeter's value.
                m_BETA_red = Math.Max(m_BETAfak / (1 + 0.1 * lw / m_d), 1.1)  '2012-08-08: (1+0,1*..)
                ReDim Preserve m_BETA_red_DIN(n)
                m_BETA_red_DIN(n) = m_BETA_red
            Case Else
                If m_Abmin_ua = EnumDictionary.eLEF_Abmin_ua.LEF_ua_H525 Then
                    m_BETA_red = Math.Max(m_BETAfak / (1 + 0.1 * lw / m_d), 1.1)  '2012-08-08: (1+0,1*..)
                    ReDim Preserve m_BETA_red_DIN(n)
                    m_BETA_red_DIN(n) = m_BETA_red
                Else
                    m_BETA_red = m_BETAfak
                End If
        End Select
        ' The outer perimeter lies 1.5·d beyond the inner one, and the outer shear uses the
        ' reduced beta rather than the full factor.
        m_ua(n) = Get_u(lw + 1.5 * m_d)

        m_vEdia(n) = m_BETA_red * m_VEd / m_ua(n)

        ' Resistance reduction that falls linearly with distance. lw = d gives 1 − 0.29/3.5 =
        ' 0.917. At lw = 3.5·d the value would be 0.71, so it is held at 0.714.
        Dim kddin As Double = 1.0 - 0.29 * lw / (3.5 * m_d)
        If kddin < 0.714 Then
            kddin = 0.714
        End If
        m_VRd_ct_a(n) = kddin * m_vRd_ct_m
        ' A constructive perimeter always gets the minimum area, but m_IsMinAsw keeps the result
        ' of the earlier comparison.
        If konstruktiv Then
            m_Asw(n) = Asw_min
        End If


    End Sub
    Protected Overrides Sub Get_VRd_ct_a()
        ' Same linear reduction as kddin, taken at the stud length m_ls instead of a perimeter
        ' distance.
        m_Ka = Math.Max(1.0 - 0.29 * m_ls / (3.5 * m_d), 0.714)
        Dim kz As Double
        kz = Math.Min(1 + Math.Sqrt(200 / m_d), 2)
        ' For input beta with an m_Abmin_ua outside the three listed values, and for an unmatched
        ' m_Beta_From, m_BETA_red keeps whatever value it already held.
        Select Case m_Beta_From
            Case EnumDictionary.eLEF_InputCalculation.LEF_Input
                Select Case m_Abmin_ua
                    Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_HDB
                        Select Case m_Fall
                            Case 4, 7
                                m_BETA_red = Math.Max(1.17 * m_BETAfak / (1 + 0.2 * m_ls / m_d), 1.0)
                            Case Else
                                m_BETA_red = Math.Max(1.17 * m_BETAfak / (1 + 0.15 * m_ls / m_d), 1.0)
                        End Select
                    Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_H525
                        m_BETA_red = Math.Max(m_BETAfak / (1 + 0.1 * m_ls / m_d), 1.1)  '2012-08-08: (1+0,1*..)
                    Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_NONE
                        m_BETA_red = m_BETAfak
                End Select
            Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL
                '2008-03-11
                If m_Fall = 4 Or m_Fall = 7 Then
                    ' Inside the LEF_Cal_ZUL case this condition holds, so the 1.17 factor
                    ' applies, with 0.2 for corners 4 and 7 and 0.15 otherwise.
                    If m_Beta_From = EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL Then
                        m_BETA_red = Math.Max(1.17 * m_BETAfak / (1 + 0.2 * m_ls / m_d), 1.0)
                    Else
                        m_BETA_red = Math.Max(m_BETAfak / (1 + 0.2 * m_ls / m_d), 1.0)
                    End If
                Else
                    If m_Beta_From = EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL Then
                        m_BETA_red = Math.Max(1.17 * m_BETAfak / (1 + 0.15 * m_ls / m_d), 1.0)
                    Else
                        m_BETA_red = Math.Max(m_BETAfak / (1 + 0.15 * m_ls / m_d), 1.0)
                    End If
                End If
            Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_H525
                m_BETA_red = Math.Max(m_BETAfak / (1 + 0.1 * m_ls / m_d), 1.1)  '2012-08-08: (1+0,1*..)
        End Select
        ' Multiplies the reduced resistance per unit length by the outer perimeter length
        ' m_ua_HDB, which gives a force.
        m_VRd_ct_a_HDB = m_Ka * m_vRd_ct_m * m_ua_HDB
    End Sub
    Protected Overrides Sub Calculation()
        ' Used only as the match value of the Select below.
        Dim withSOLRITO As Boolean = True
        ' Without an input ratio, the general ratio falls back to the critical one before both are
        ' capped.
        If m_WithImputRoh_a = False Then
            m_roh = m_roh_crit
        End If
        ' Clears the status flags so that results from a previous run do not carry over.
        m_HDBcompleteAs2er3er = False
        m_ErrorCode = 0
        m_Is_As_necessary = True


        ' Any m_Fall outside 1 to 9 leaves the previous perimeter type in place.
        Select Case m_Fall
            Case 1, 5
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.Inner
            Case 2, 3, 6
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.Outer
            Case 4, 7
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.Corner
            Case 8
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.OuterRecess
            Case 9
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.CornerInner
        End Select

        Call IsBladeColumn()

        '2007-10-16
        m_kappa = 1 + Math.Sqrt(200 / m_d)
        If kappa > 2 Then
            m_kappa = 2.0
        End If

        ' With fyk 500 and γs 1.15 this is 434.78.
        m_fyd = m_fyk / m_GAMMA_S
        m_roh_crit = Math.Min(max_roh, m_roh_crit)  'DIN: >0,02 annehmen
        m_roh = Math.Min(max_roh, m_roh)


        ' Resistance per unit length without shear reinforcement. With kappa 2, roh·fck 30,
        ' SIGMA_cd 0 and d 200: 0.14·2·3.107·200 ≈ 174.
        m_vRd_ct_m_crit = (0.14 * m_n1 * kappa * (m_roh_crit * m_fck) ^ (1 / 3) - 0.12 * m_SIGMA_cd) * m_d  '12 2010-05-25
        m_vRd_ct_m = (0.14 * m_n1 * kappa * (m_roh * m_fck) ^ (1 / 3) - 0.12 * m_SIGMA_cd) * m_d '12 2010-05-25

        Call Get_VRdct()

        ' The stirrup limit is 1.5 times the critical resistance per length. The stud limit
        ' 1.9·vRd_ct_m_crit·ucrit is a force, compared later with m_VEd_BetaFak.
        m_vRd_max_m = 1.5 * m_vRd_ct_m_crit
        m_VRd_max_HDB = 1.9 * m_vRd_ct_m_crit * m_ucrit   '^2011-09-16

        '2006-07-21
        m_Beta_dynFak = 1 + m_Beta_dyn / 100.0#

        '2016-04-11
        m_VEddynMax_Vrdct = (System.Math.Abs(m_Beta_dynFak * m_VEddynMax) / System.Math.Abs(m_vRd_ct_m_crit * m_ucrit))
        m_LimitDynSigmaMin_fcdflat = Math.Min(0.9, (0.5 + 0.45 * System.Math.Abs(m_Beta_dynFak * m_VEddynMin) / System.Math.Abs(m_vRd_ct_m_crit * m_ucrit)))

        ' Reinforcement is sized only when the static shear exceeds the critical resistance or a
        ' dynamic ratio above 0.001 exists. Otherwise the run ends with m_Is_As_necessary False.
        If m_vEdcrit_m > m_vRd_ct_m_crit Or VEddynMax_Vrdct > 1.0E-03 Then
            Select Case m_WithHDB
                ' The local withSOLRITO is always True, so this Select acts as an If/Else on
                ' m_WithHDB.
                Case withSOLRITO
                    If m_VEd_BetaFak > m_VRd_max_HDB Then
                        m_ErrorCode = ErrorCode.VRd_max_Error
                        ' 0.266 is 1.9·0.14, so this solves the stud limit for the ratio, rounded
                        ' up to 2 decimals. Within max_roh only a warning is raised; either way
                        ' the run stops.
                        m_erf_roh = MathPlus.RoundUp((m_VEd_BetaFak / (0.266 * kappa * m_ucrit * m_d)) ^ 3 / m_fck, 2)
                        If m_erf_roh <= max_roh Then
                            Call OnWaringMsg(WaringCode.W_roh_ausrund)
                        Else
                            Call OnErrorMsg(m_ErrorCode)
                        End If
                        Exit Sub
                    End If
                Case Else
                    ' Below 200 height the stirrup route stops with an error.
                    If m_h < 200 Then 'ohne Bügel
                        m_ErrorCode = ErrorCode.OhneDruckVerfahren
                        Call OnErrorMsg(m_ErrorCode)
                        Exit Sub
                    End If

                    ' This is the vRd_ct formula solved for the ratio, with n1 = 1 and no SIGMA_cd
                    ' term, rounded up to 2 decimals.
                    m_erf_roh = MathPlus.RoundUp((m_vEdcrit_m / (0.14 * kappa * m_d)) ^ 3 / m_fck, 2)
                    If m_vEdcrit_m > m_vRd_max_m Then
                        '2016-02-16  
                        m_ErrorCode = ErrorCode.VRd_max_Error
                        ' Each path first sets m_ErrorCode and then raises a message. The run goes
                        ' on only if m_ErrorCode is back at 0 after the warning call.
                        If m_VEd_BetaFak > m_VRd_max_HDB Then
                            Call OnErrorMsg(m_ErrorCode)
                            Exit Sub
                        ElseIf m_erf_roh > max_rohH525 Then
                            Call OnWaringMsg(WaringCode.W5_roh_ausrund)
                            Exit Sub
                        Else
                            Call OnWaringMsg(WaringCode.Vrd_max_SigmaC)
                            If m_ErrorCode <> 0 Then Exit Sub
                        End If
                    Else '2008-02-02
                        '2016-06-04
                        m_ErrorCode = ErrorCode.ohneSchubverstärkungGemäH525
                        Call OnWaringMsg(WaringCode.Vrd_max_SigmaC)
                        If m_ErrorCode <> 0 Then Exit Sub
                    End If
            End Select

            '2013-04-12
            '2012-04-18
            m_kappaS = 0.7 + 0.3 * (m_d - 400) / 400
            ' Clamped to the range 0.7 to 1.0. d 400 or less gives 0.7, d 600 gives 0.85, and d
            ' 800 or more gives 1.0.
            If m_kappaS < 0.7 Then m_kappaS = 0.7
            If m_kappaS > 1.0 Then m_kappaS = 1.0

            '2006-01-23
            '2015-12-29
            m_nU = 0
            If Not m_WithHDB Then
                ' Adds perimeters one at a time until the outer shear no longer exceeds the outer
                ' resistance of that step.
                Do
                    m_nU += +1
                    Call Get_un_DIN1045_1(m_nU, False)
                Loop Until m_vEdia(m_nU) <= m_VRd_ct_a(m_nU)
                m_OuterPerimeterType = m_TempPerimeterType
                ' A single perimeter is followed by a second one with minimum reinforcement.
                If m_nU = 1 Then
                    Call Get_un_DIN1045_1(2, True)
                End If
            Else
                '2016-01-19
                If m_vEdcrit_m <= m_vRd_ct_m_crit And m_VEddynMax > 1.0E-03 And VEddynMax_Vrdct <= LimitDynSigmaMin_fcdflat Then
                    m_ErrorCode = ErrorCode.BemessungVRdA
                    Call OnWaringMsg(WaringCode.BemessungVRdA)
                    If m_ErrorCode <> 0 Then
                        Exit Sub
                    End If
                End If
                If Not Get_erfls() Then
                    IsOk = False
                    Exit Sub
                End If

                If PLUS.active And PLUS.DIN1045_1.EtaAuto = False Then
                    m_nue = PLUS.DIN1045_1.EtaValue
                Else
                    ' Without an override, d 200 or less gives 1.0, d 500 gives 1.3, and d 800 or
                    ' more gives 1.6.
                    If m_d <= 200.0# Then
                        m_nue = 1.0#
                    ElseIf m_d <= 800.0# Then
                        m_nue = 1.0# + 0.6 * (m_d - 200.0#) / 600.0#
                    Else
                        m_nue = 1.6
                    End If
                End If

                ' Takes the largest of three required areas: static design shear, dynamic maximum
                ' shear, and dynamic shear range over the stress range 70/γs, each scaled by nue.
                m_AsC = Math.Max((m_VEd_BetaFak * m_nue / m_fyd), Math.Max((m_Beta_dynFak * m_VEddynMax * m_nue / m_fyd), m_Beta_dynFak * (m_VEddynMax - m_VEddynMin) / (70.0 / m_GAMMA_S) * m_nue))

                '2012-06-11
                m_max_nStud = 8
                m_ThreeStudC_accept = False


                ' Bar count per diameter, rounded up. For AsC = 1000 mm² and ds 12, 1000/113.1 =
                ' 8.84, which becomes 9.
                m_nds10 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (10 / 2) ^ 2))
                m_nds12 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (12 / 2) ^ 2))
                m_nds14 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (14 / 2) ^ 2))
                m_nds16 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (16 / 2) ^ 2))
                m_nds18 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (18 / 2) ^ 2))
                m_nds20 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (20 / 2) ^ 2))
                m_nds25 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (25 / 2) ^ 2))


                Call Get_Stud_ha_ld()
                ' A lookup error from Get_Stud_ha_ld ends the run as an unknown error.
                If AV.ErrorNr > 0 Then
                    m_ErrorCode = ErrorCode.Unknown_Error
                    Exit Sub
                End If
                Select Case m_HDBArt
                    Case EnumDictionary.eHDBArt.HDB2er3er
                        ' 2er3er counts from the stud spacing ld. The other types use spacing
                        ' 0.75·d after the first d; for example ls 600 and d 200 give (3−1)/0.75 +
                        ' 2 = 4.67, which becomes 5.
                        m_nStud = MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 0.5)
                    Case EnumDictionary.eHDBArt.HDBcomplete
                        ' A complete element needing at most three studs is treated as 2er3er and
                        ' flagged, unless the PLUS option forbids it.
                        If MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 0.5) <= 3 Then
                            If PLUS.active And PLUS.HDBcompleteAs2er3er = False Then
                                m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                            Else
                                m_nStud = MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 0.5)
                                m_HDBcompleteAs2er3er = True
                            End If
                        Else
                            m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                        End If
                    Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                        m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                End Select

                ' Enforces at least two studs; Get_Is3Stud may then add a third row.
                If m_nStud < 2 Then m_nStud = 2
                Call Get_Is3Stud()
                If m_Is3Stud = True Then
                    m_nStud += +1
                End If
                ' The 2er3er treatment holds only up to three studs.
                If m_nStud > 3 And m_HDBcompleteAs2er3er = True Then
                    m_HDBcompleteAs2er3er = False
                End If

                ' Too many studs or too long a length. For 2er3er within the length limit this is
                ' a warning and the run stops. Otherwise an error is reported and the calculation
                ' continues.
                If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_d Then
                    m_ErrorCode = ErrorCode.Lange_Stud
                    If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er And m_ls <= Maxls_n_x_dm * m_d Then
                        Call OnWaringMsg(WaringCode.n_x_dm_zu_gross)
                        Exit Sub
                    Else
                        Call OnErrorMsg(m_ErrorCode)
                    End If
                End If

                ' Inverts the count formulas to give the length actually covered; with the extra
                ' stud the count is reduced by one first. For a complete element with 5 studs:
                ' ((5−2)·0.75 + 1)·d = 3.25·d.
                If m_Is3Stud = False Then
                    Select Case m_HDBArt
                        Case EnumDictionary.eHDBArt.HDB2er3er
                            m_lsExisting = (0.5 + m_nStud - 1) * m_ld
                        Case EnumDictionary.eHDBArt.HDBcomplete
                            If m_HDBcompleteAs2er3er = True Then
                                m_lsExisting = (0.5 + m_nStud - 1) * m_ld
                            Else
                                m_lsExisting = ((m_nStud - 2) * 0.75 + 1) * m_d
                            End If
                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                            m_lsExisting = ((m_nStud - 2) * 0.75 + 1) * m_d
                    End Select
                Else
                    Select Case m_HDBArt
                        Case EnumDictionary.eHDBArt.HDB2er3er
                            m_lsExisting = (0.5 + m_nStud - 2) * m_ld
                        Case EnumDictionary.eHDBArt.HDBcomplete
                            If m_HDBcompleteAs2er3er = True Then
                                m_lsExisting = (0.5 + m_nStud - 2) * m_ld
                            Else
                                m_lsExisting = ((m_nStud - 3) * 0.75 + 1) * m_d
                            End If
                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                            m_lsExisting = ((m_nStud - 3) * 0.75 + 1) * m_d
                    End Select
                End If

                ' Get_Typ can change m_anord, so the saved arrangement is restored before retrying
                ' with three-stud C elements when no diameter was found (m_dA < 1).
                Dim t_anord = m_anord
                Call Get_Typ()
                If m_dA < 1 Then
                    m_ThreeStudC_accept = True
                    m_anord = t_anord
                    Call Get_Typ()
                End If

                If m_Small_Interval = True And Elementteilung = 2 Then
                    ' Recount at half-d spacing. With ls 600 and d 200: 400/100 = 4, plus 3 gives
                    ' 7, so lsExisting = (1 + 4·0.5)·200 = 600. Without the extra stud the count
                    ' drops by one.
                    m_nStud = Math.Max(MathPlus.RoundUp((m_ls - m_d) / (0.5 * m_d)) + 3, 3)
                    m_lsExisting = (1 + (m_nStud - 3) * 0.5) * m_d
                    m_anord = t_anord

                    Call Get_Typ()
                    If Not m_Is3Stud Then
                        m_nStud = m_nStud - 1
                    End If
                End If


                If Elementteilung = 1 Then
                    ' π/2·dA² is the area of two bars of diameter dA and 3π/4·dA² the area of
                    ' three. Each is multiplied by the element count, and the resistance is also
                    ' multiplied by fyd and divided by nue.
                    m_VRd_sy = (Math.PI / 2) * m_dA ^ 2 * m_fyd * Elementanzahl / m_nue   '2009-02-05: Abminderungsfaktor nue hinzugefügt
                    m_vorhAsC = (Math.PI / 2) * m_dA ^ 2 * Elementanzahl
                Else
                    m_VRd_sy = ((3 * Math.PI) / 4) * m_dA ^ 2 * m_fyd * Elementanzahl / m_nue
                    m_vorhAsC = ((3 * Math.PI) / 4) * m_dA ^ 2 * Elementanzahl
                End If

                '2020-09-16
                'Wegen Redmine #24131
                If m_dA < 1 Then
                    m_ErrorCode = ErrorCode.n_x_dm_zu_gross
                    Call OnErrorMsg(m_ErrorCode)
                    Exit Sub
                End If

                If Bemess.ElemabstD > zulElemabst Then
                    m_ErrorCode = ErrorCode.So_Kleine_Dm
                    Call OnErrorMsg(m_ErrorCode)
                    Exit Sub
                End If

                '2016-07-06
                If Bemess.ElemabstDaus > zulElemabst_Aussen Then
                    m_ErrorCode = ErrorCode.So_Kleine_Dm_Aussen
                    Call OnWaringMsg(m_ErrorCode)
                    If m_ErrorCode > 0 Then
                        Exit Sub
                    End If
                End If


                If AV.IsSpecialHa(m_dA) Then
                    m_SK = True
                End If

                ' The naming routine follows the same choice between the 2er3er and complete
                ' formulas used for the stud count.
                Select Case m_HDBArt
                    Case EnumDictionary.eHDBArt.HDB2er3er
                        Call Get_Typ_Name()
                    Case EnumDictionary.eHDBArt.HDBcomplete
                        If m_HDBcompleteAs2er3er = True Then
                            Call Get_Typ_Name()
                        Else
                            Call Get_Typ_Name_complete()
                        End If
                    Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                        Call Get_Typ_Name_complete()
                End Select

                ' Secondary elements apply only with two-row elements and more than three studs.
                ' For cases 1–4, 8 and 9 with 12 elements and m_nSecCorner 2: 0.5·12/2 = 3. Any
                ' other m_Fall value leaves the previous count.
                If m_Accept_Secoundary And Elementteilung = 2 And m_nStud > 3 Then
                    Select Case m_Fall
                        Case 1, 2, 3, 4, 8, 9
                            m_nSecoundary = MathPlus.RoundUp(Of Integer)(0.5 * Elementanzahl / m_nSecCorner)
                        Case 5
                            m_nSecoundary = 1
                        Case 6, 7
                            m_nSecoundary = 1
                    End Select
                Else
                    m_nSecoundary = 0
                End If

                Get_vorhua()
            End If


        Else
            m_Is_As_necessary = False
        End If



    End Sub
    ''' <summary>
    ''' Sets the defaults before any run: n1 1, steel 500 with γs 1.15, concrete γc 1.5, and spacing
    ''' factor 0.75. Accept_Secoundary is set through its property, so m_Small_Interval starts True.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)

        m_ucrit_fac = 1.5
        m_n1 = 1
        m_Alfa = 0.85
        m_GAMMA_C = 1.5
        m_SIGMA_cd = 0

        m_swfak = 0.75

        m_GammaG = 1.35
        m_GammaQ = 1.5

        m_fyk = 500

        m_GAMMA_S = 1.15

        Accept_Secoundary = False


        WithImputRoh_a = False

        m_WithBondVerficationInUcrit = True

    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Overrides the base request with an empty body, so calling it has no effect here.
    ''' </summary>
    Public Overrides Sub BladeColumnRequest()
    End Sub
#End Region

End Class
