' Computes a factor beta from loads, eccentricity and geometry, choosing the formula by
' InputCalculation, the Stütze object's Fall string and the Platte object's norm. Set_lc scales
' and arranges two sizes into lcx, lcy and lc, then runs Cal_Value. The Vd, mX, mY and E setters
' also rerun Cal_Value, which derives the eccentricity and then beta. The span setters lX1 to lY2
' instead run Cal_Value_lxy12, a span-ratio rule that also overwrites beta, so beta reflects
' whichever path ran last. Save and Restore snapshot and roll back beta, the moments and the
' spans.
Imports System.Runtime.CompilerServices
Imports SOLRITO.Contracts

Public Class clsHDB_LEF
    Private _ST As clsSOLRITO_Stütze
    Private _PL As clsSOLRITO_Platte
    ''' <summary>
    ''' Result of the last calculation; it is -1 after a caught error and is also written directly
    ''' by the beta setter.
    ''' </summary>
    Private m_BETA As Double
    Private m_E As Double
    Private m_Vd As Double
    Private m_Mx As Double
    Private m_My As Double
    ''' <summary>
    ''' Sizes after Set_lc has divided the inputs by 100 and arranged them per Fall; m_lc is the
    ''' divisor for the eccentricity in the formulas.
    ''' </summary>
    Private m_lcx As Double
    Private m_lcy As Double
    Private m_lc As Double
    Private m_InputCalculation As EnumDictionary.eLEF_InputCalculation
    ''' <summary>
    ''' Set to 0 at the start of each calculation and to 10 when an error handler ran.
    ''' </summary>
    Private m_ErrorCode As Integer
    Private m_Abmin_ua As EnumDictionary.eLEF_Abmin_ua
    Private m_lx1 As Double
    Private m_ly1 As Double
    Private m_lx2 As Double
    Private m_ly2 As Double

    Private m_locked As Boolean

    ''' <summary>
    ''' Raised after each successful Cal_Value or Cal_Value_lxy12 pass (not in LEF_Input mode and
    ''' not on error) and by Restore.
    ''' </summary>
    Public Event Change()
    ''' <summary>
    ''' Snapshot written by Save and read back by Restore; only beta, the two moments and the four
    ''' spans are captured.
    ''' </summary>
    Private m_BETA_Old As Double
    Private m_Mx_Old As Double
    Private m_My_Old As Double

    Private m_lx1_Old As Double
    Private m_ly1_Old As Double
    Private m_lx2_Old As Double
    Private m_ly2_Old As Double

    Private m_InputValue As EnumDictionary.eLEF_InputValue

    Private m_serviceContainer As IApplicationService
    Private m_calculationKernelService As CalculationKernelServices

    ''' <summary>
    ''' Spans default to 600 each, so a first span-ratio pass for Fall 1 or 5 gives beta 1. Beta
    ''' itself stays 0 until something computes or sets it, and LEF_Input mode runs no formula.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
        m_Mx = 0
        m_My = 0
        m_E = 0  'Lastexzentrizität
        m_lx1 = 600
        m_ly1 = 600
        m_lx2 = 600
        m_ly2 = 600

        m_locked = False

        m_InputCalculation = EnumDictionary.eLEF_InputCalculation.LEF_Input
        m_Abmin_ua = EnumDictionary.eLEF_Abmin_ua.LEF_ua_NONE
        m_InputValue = EnumDictionary.eLEF_InputValue.LEF_Moments

    End Sub
    '''der get_Property darf nicht im Konstruktor der Klasse geholt werden, da sonst Kreisbezug
    Public ReadOnly Property PL As clsSOLRITO_Platte
        Get
            ' The first access resolves the instance and caches it; later reads reuse the cached
            ' object.
            If _PL Is Nothing Then _PL = m_calculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            Return _PL
        End Get
    End Property
    Protected ReadOnly Property ST As clsSOLRITO_Stütze
        Get
            If _ST Is Nothing Then _ST = m_calculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            Return _ST
        End Get
    End Property
    Public Property Abmin_ua() As EnumDictionary.eLEF_Abmin_ua
        Get
            Return m_Abmin_ua
        End Get
        Set(ByVal Value As EnumDictionary.eLEF_Abmin_ua)
            m_Abmin_ua = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared Default, so callers can index the object itself with an eLEF_Abmin_ua value to get
    ''' its German label; unknown values get the fallback text.
    ''' </summary>
    Default Public ReadOnly Property Abmin_uaString(ByVal abmin_uaValue As EnumDictionary.eLEF_Abmin_ua) As String
        Get
            Select Case abmin_uaValue
                Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_NONE
                    Abmin_uaString = "keine Abminderung"
                Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_H525
                    Abmin_uaString = "Abminderung nach Heft 525"
                Case EnumDictionary.eLEF_Abmin_ua.LEF_ua_HDB
                    Abmin_uaString = "Abminderung nach HDB-Zulassung"
                Case Else
                    Abmin_uaString = "unbekannt!?"
            End Select
        End Get
    End Property
    Public Property lX1() As Double
        Get
            Return m_lx1
        End Get
        Set(value As Double)
            ' Every span setter reruns the span-ratio rule, which replaces any beta from Cal_Value
            ' in every calculation mode except LEF_Input.
            m_lx1 = value
            Cal_Value_lxy12()
        End Set
    End Property
    Public Property lY1() As Double
        Get
            Return m_ly1
        End Get
        Set(value As Double)
            m_ly1 = value
            Cal_Value_lxy12()
        End Set
    End Property
    Public Property lX2() As Double
        Get
            Return m_lx2
        End Get
        Set(value As Double)
            m_lx2 = value
            Cal_Value_lxy12()
        End Set
    End Property
    Public Property lY2() As Double
        Get
            Return m_ly2
        End Get
        Set(value As Double)
            m_ly2 = value
            Cal_Value_lxy12()
        End Set
    End Property
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return m_ErrorCode
        End Get
    End Property
    Public Property InputCalculation() As EnumDictionary.eLEF_InputCalculation
        Get
            Return m_InputCalculation
        End Get
        Set(ByVal Value As EnumDictionary.eLEF_InputCalculation)
            m_InputCalculation = Value
        End Set
    End Property
    Public Property InputValue() As EnumDictionary.eLEF_InputValue
        Get
            Return m_InputValue
        End Get
        Set(ByVal Value As EnumDictionary.eLEF_InputValue)
            m_InputValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Label lookup only; it neither reads nor changes the current InputCalculation.
    ''' </summary>
    Public ReadOnly Property BetaInputString(ByVal betaValue As EnumDictionary.eLEF_InputCalculation) As String
        Get
            Select Case betaValue
                Case EnumDictionary.eLEF_InputCalculation.LEF_Input
                    BetaInputString = "Eingabe"
                Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_H525
                    BetaInputString = "Heft 525"
                Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL
                    BetaInputString = "Zulassung"
                Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_Ölxly
                    BetaInputString = "ÖNORM lx1,lx2 und ly1,ly2"
                Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_ke
                    BetaInputString = "SIA-Berechnung mit ke-Formel"
                Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_43627
                    BetaInputString = "reduzierte Rundschnittführung n. SIA 4.3.6.2.7"
                Case Else
                    BetaInputString = "unbekannt!?"
            End Select
        End Get
    End Property
    Public Property Vd() As Double
        Get
            Dim temp As Double
            temp = m_Vd
            Vd = temp
        End Get
        Set(ByVal Value As Double)
            ' Changing the force reruns Cal_Value; in LEF_Moments mode the eccentricity is
            ' recomputed as the resultant moment divided by Vd.
            m_Vd = Value
            Cal_Value()
        End Set
    End Property
    Public Property mX() As Double
        Get
            Dim temp As Double
            temp = m_Mx
            mX = temp
        End Get
        Set(ByVal Value As Double)
            m_Mx = Value
            Cal_Value()
        End Set
    End Property
    Public Property mY() As Double
        Get
            Dim temp As Double
            temp = m_My
            mY = temp
        End Get
        Set(ByVal Value As Double)
            m_My = Value
            Cal_Value()
        End Set
    End Property
    Public ReadOnly Property M() As Double
        Get
            Dim temp As Double
            ' Resultant of both moments, e.g. mX 30 and mY 40 give 50; Cal_Value derives m_E from
            ' the same sum.
            temp = Math.Sqrt(Math.Pow(m_Mx, 2) + Math.Pow(m_My, 2))
            M = temp
        End Get
    End Property
    Public ReadOnly Property lcx() As Double
        Get
            Dim temp As Double
            temp = m_lcx
            lcx = temp
        End Get
    End Property
    Public ReadOnly Property lcy() As Double
        Get
            Dim temp As Double
            temp = m_lcy
            lcy = temp
        End Get
    End Property
    Public ReadOnly Property lc() As Double
        Get
            Dim temp As Double
            temp = m_lc
            lc = temp
        End Get
    End Property
    Public Property E() As Double
        Get
            E = m_E
        End Get
        Set(ByVal Value As Double)
            ' In LEF_Moments mode the following Cal_Value overwrites this value from the moments,
            ' so a set eccentricity only holds in LEF_Eccentricity or LEF_Input mode.
            m_E = Value
            Cal_Value()
        End Set
    End Property
    Public Property beta() As Double
        Get
            Dim temp As Double
            temp = m_BETA
            beta = temp
        End Get
        Set(ByVal Value As Double)
            ' No recalculation here: a typed beta stays until the next Cal_Value or span-setter
            ' pass replaces it.
            m_BETA = Value
        End Set
    End Property
    Public ReadOnly Property Value() As String
        Get
            ' DIN norms show beta itself, e.g. 1.150. All other norms show the percentage above 1,
            ' so 1.15 shows as 15.0 and an SIA reciprocal of 0.87 shows as -13.0, with the current
            ' culture's decimal separator.
            Select Case PL.norm
                Case EnumDictionary.eNorm.DIN_1045_1, EnumDictionary.eNorm.ZUL_DIN1045_1
                    Value = Format(m_BETA, "0.000")
                Case Else
                    Value = Format((m_BETA - 1) * 100, "0.0")
            End Select

        End Get
    End Property

    Public Property Locked() As Boolean
        Get
            Dim temp As Boolean
            temp = m_locked
            Locked = temp
        End Get
        Set(ByVal Value As Boolean)
            m_locked = Value
        End Set
    End Property

    ''' <summary>
    ''' Save must run before Restore, otherwise Restore copies the zero defaults of the snapshot
    ''' fields; Vd, E, lcx, lcy and lc are not captured.
    ''' </summary>
    Public Sub [Save]()
        m_BETA_Old = m_BETA
        m_Mx_Old = m_Mx
        m_My_Old = m_My
        m_lx1_Old = m_lx1
        m_ly1_Old = m_ly1
        m_lx2_Old = m_lx2
        m_ly2_Old = m_ly2
    End Sub

    Public Sub Restore()
        m_BETA = m_BETA_Old
        m_Mx = m_Mx_Old
        m_My = m_My_Old
        m_lx1 = m_lx1_Old
        m_ly1 = m_ly1_Old
        m_lx2 = m_lx2_Old
        m_ly2 = m_ly2_Old

        ' Change is raised without recalculating, so listeners see the saved beta as is, not a
        ' value recomputed from the restored moments.
        RaiseEvent Change()
    End Sub

    ''' <summary>
    ''' Reruns Cal_Value after changes to the mode, the input kind or the norm, since those setters
    ''' do not recalculate.
    ''' </summary>
    Public Sub Update()
        Cal_Value()
    End Sub
    Private Function ConvL_M_T_BM(ByVal value As Double) As Double
        ' Passes the value through unchanged, so Set_lc only divides each input by 100.
        ConvL_M_T_BM = value
    End Function

    ''' <summary>
    ''' Reads ST.Fall and PL.norm, so both services must resolve before the first call.
    ''' </summary>
    Public Sub Set_lc(ByVal lcx As Double, ByVal lcy As Double)
        ' einheitliche Eingabe der Werte für lcx und  lcy unabhängig vom Lastfall
        ' Umrechnungen dann im weiteren Programm

        Select Case ST.Fall
            ' Example for fall1: lcx 30 and lcy 40 are swapped so the larger comes first, giving
            ' 0.40 and 0.30 and lc = √((0.16+0.09)·0.5) ≈ 0.354.
            Case "fall1", "fall4", "fall10"
                ' bei 1 Feld lcx,lcy beliebig
                If lcx >= lcy Then
                    m_lcx = ConvL_M_T_BM(lcx) / 100
                    m_lcy = ConvL_M_T_BM(lcy) / 100
                Else
                    m_lcx = ConvL_M_T_BM(lcy) / 100
                    m_lcy = ConvL_M_T_BM(lcx) / 100
                End If
                m_lc = Math.Sqrt((m_lcx ^ 2 + m_lcy ^ 2) * 0.5)
            ' The inputs swap places, and lc takes the value that came from lcy.
            Case "fall2"
                m_lcx = ConvL_M_T_BM(lcy) / 100
                m_lcy = ConvL_M_T_BM(lcx) / 100
                m_lc = m_lcx
            Case "fall3"
                m_lcx = ConvL_M_T_BM(lcx) / 100     'Length
                m_lcy = ConvL_M_T_BM(lcy) / 100     'Breite
                m_lc = m_lcx
            ' Only lcy is used, so lcx, lcy and lc all become lcy / 100.
            Case "fall5", "fall6", "fall7"
                m_lcx = ConvL_M_T_BM(lcy) / 100
                m_lcy = m_lcx
                m_lc = m_lcx
            Case "fall8"
                m_lcx = ConvL_M_T_BM(lcx) / 100
                m_lcy = ConvL_M_T_BM(lcy) / 100
                ' lcx is capped at twice lcy: inputs 80 and 30 give 0.8, capped to 0.6, and then
                ' lcy and lc also become 0.6.
                If m_lcx > (2 * m_lcy) Then
                    m_lcx = (2 * m_lcy)
                End If
                m_lcy = m_lcx
                m_lc = m_lcx
            Case "fall9"
                m_lcx = ConvL_M_T_BM(lcx) / 100
                m_lcy = ConvL_M_T_BM(lcy) / 100
                ' Same cap as fall8, but lcy keeps its own value.
                If (m_lcx > (2 * m_lcy)) Then
                    m_lcx = (2 * m_lcy)
                End If
                m_lc = m_lcx
            ' An unknown Fall string leaves the previous lcx, lcy and lc untouched.
            Case Else

        End Select

        Select Case PL.norm
            ' For these norms, the lc of fall5 to fall7 is cut by 10 percent, e.g. 0.40 to 0.36.
            ' Repeated calls do not compound the cut, because lc was rebuilt from the inputs
            ' above.
            Case EnumDictionary.eNorm.ZUL_DIN1045_1, EnumDictionary.eNorm.PL_2005, EnumDictionary.eNorm.ZUL_HUNG2006, EnumDictionary.eNorm.CZ_ZUL, EnumDictionary.eNorm.DAU_ZUL, EnumDictionary.eNorm.BEL_ZUL, EnumDictionary.eNorm.EC2_FRA, EnumDictionary.eNorm.EC2_GER, EnumDictionary.eNorm.EC2_ITA, EnumDictionary.eNorm.EC2_A, EnumDictionary.eNorm.EC2_SWE, EnumDictionary.eNorm.ETA, EnumDictionary.eNorm.SIA_262_2013, EnumDictionary.eNorm.SIA_262_2013_03
                '' abgeminderten lc beim Innenfall ansetzen :eahlen in einer Reihe nach wie vor 1
                Select Case ST.Fall
                    Case "fall5", "fall6", "fall7"
                        m_lc = 0.9 * m_lc
                End Select


            Case EnumDictionary.eNorm.SIA_262, EnumDictionary.eNorm.SIA_262_ZUL
                ' Under SIA_262 the cut applies only in LEF_Cal_ZUL mode and only to fall6 and
                ' fall7, so InputCalculation must be set before Set_lc.
                If m_InputCalculation = EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL Then
                    Select Case ST.Fall
                        Case "fall6", "fall7"
                            m_lc = 0.9 * m_lc
                    End Select
                End If
            Case Else
        End Select

        ' Beta is recomputed at once from the new geometry.
        Cal_Value()

    End Sub

    ''' <summary>
    ''' Derives the eccentricity, applies the formula selected by InputCalculation, then raises
    ''' Change; any exception jumps to the handler at the end.
    ''' </summary>
    Private Sub Cal_Value()
        Dim lc1 As Double
        Dim lc2 As Double

        Dim lc As Double

        On Error GoTo err_Cal_Value
        ' Cleared first, so a 10 left by an earlier failure does not survive a successful run.
        m_ErrorCode = 0

        ' In LEF_Input mode beta is left as typed and no Change is raised.
        If m_InputCalculation = EnumDictionary.eLEF_InputCalculation.LEF_Input Then Exit Sub

        Select Case m_InputValue
            Case EnumDictionary.eLEF_InputValue.LEF_Moments
                lc = Math.Sqrt(Math.Pow(m_Mx, 2) + Math.Pow(m_My, 2))
                ' The local lc holds the resultant moment here, not a length; dividing it by a Vd
                ' of 0 gives infinity or NaN, not an exception.
                m_E = lc / m_Vd

            ' Eccentricity mode keeps m_E as set through E.
            Case EnumDictionary.eLEF_InputValue.LEF_Eccentricity

        End Select

        Select Case m_InputCalculation
            Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_H525
                ' e 0.05 with lc 0.40 gives 1.125; e 0.02 gives 1.05, which is raised to the floor
                ' of 1.1.
                m_BETA = 1 + (m_E / m_lc)
                If m_BETA < 1.1 Then
                    m_BETA = 1.1
                End If

            Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_ke
                Select Case ST.Fall
                    Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9"
                        ' These Falls replace lc by the diameter of a circle with area lcx·lcy,
                        ' e.g. 0.4 by 0.4 gives ≈ 0.451. This overwrites the lc from Set_lc until
                        ' Set_lc runs again.
                        m_lc = Math.Sqrt(4 * m_lcx * m_lcy / Math.PI)
                    Case "fall10"
                        ' Equivalent diameter for the area of a circle of diameter lcy plus an
                        ' (lcx − lcy) by lcy rectangle.
                        m_lc = Math.Sqrt(4 / Math.PI * ((Math.PI / 4 * m_lcy ^ 2) + (m_lcx - m_lcy) * m_lcy))
                    Case Else
                End Select
                ' Reciprocal form, so beta falls below 1: lc 0.451 with e 0.1 gives 1/(1+0.222) ≈
                ' 0.819.
                m_BETA = 1 / (1 + (m_E / m_lc))

            Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_43627 'Reduzierte Rundschnittführung nach SIA Art. 4.3.6.2.7
                'ke:Abminderungsbeiwert; e_col: row/column details wäre eine direkte Angabe der ke-Werte die bessere Wahl

                m_BETA = 1 'preview value =1  Rechteckig with  r, a1, a2, b1, b2 
                'Eingabe lx1 ly1 lx2 ly2

            Case EnumDictionary.eLEF_InputCalculation.LEF_Cal_ZUL
                ' Mid from position 5 strips "fall", so "fall10" yields "10", which is compared
                ' with the numeric Case values.
                Select Case Mid(ST.Fall, 5)
                    Case 4, 7, 10
                        ' Falls 4, 7 and 10 use the smaller 1.09 in the first factor; all others
                        ' use 1.25.
                        lc1 = 1.09

                        Select Case PL.norm
                            Case EnumDictionary.eNorm.DIN_1045_1, EnumDictionary.eNorm.ZUL_DIN1045_1, EnumDictionary.eNorm.SIA_262_ZUL, EnumDictionary.eNorm.SIA_262, EnumDictionary.eNorm.PL_2005, EnumDictionary.eNorm.ZUL_HUNG2006, EnumDictionary.eNorm.CZ_ZUL, EnumDictionary.eNorm.DAU_ZUL, EnumDictionary.eNorm.BEL_ZUL, EnumDictionary.eNorm.EC2_FRA, EnumDictionary.eNorm.EC2_GER, EnumDictionary.eNorm.EC2_ITA, EnumDictionary.eNorm.EC2_A, EnumDictionary.eNorm.EC2_SWE, EnumDictionary.eNorm.ETA, EnumDictionary.eNorm.SIA_262_2013_03, EnumDictionary.eNorm.SIA_262_2013
                                'SIA lcy : smaller side of the rectangle lc2 abminderung in one direction, lc3 Abminderung in anderer Richtung
                                lc2 = 1
                            Case Else
                                lc2 = 1
                        End Select
                    Case Else
                        lc1 = 1.25
                        Select Case PL.norm
                            Case EnumDictionary.eNorm.DIN_1045_1, EnumDictionary.eNorm.ZUL_DIN1045_1, EnumDictionary.eNorm.SIA_262_ZUL, EnumDictionary.eNorm.SIA_262, EnumDictionary.eNorm.PL_2005, EnumDictionary.eNorm.ZUL_HUNG2006, EnumDictionary.eNorm.CZ_ZUL, EnumDictionary.eNorm.DAU_ZUL, EnumDictionary.eNorm.BEL_ZUL, EnumDictionary.eNorm.EC2_FRA, EnumDictionary.eNorm.EC2_GER, EnumDictionary.eNorm.EC2_ITA, EnumDictionary.eNorm.EC2_A, EnumDictionary.eNorm.EC2_SWE, EnumDictionary.eNorm.ETA, EnumDictionary.eNorm.SIA_262_2013_03, EnumDictionary.eNorm.SIA_262_2013
                                'SIA-Vorgabe
                                lc2 = 1
                            Case Else
                                ' lc2 is 1 everywhere except for Falls other than 4, 7 and 10
                                ' under norms not listed, where it is 1.1.
                                lc2 = 1.1
                        End Select
                End Select

                ' e 0.5, lc 0.4, lc1 1.25 and lcx = lcy give (1+1^5)^0.2 ≈ 1.149 times 1; a longer
                ' lcx raises the second factor as the eccentricity grows.
                m_BETA = ((1 + ((m_E / (lc1 * m_lc)) ^ 5)) ^ 0.2) * ((m_lcx / m_lcy) ^ (0.15 * m_E / m_lc))     'Lcx Länge , lcY Breite, m_lc hält das grössere Lcx

                '' bei Entscheidung zum BEZ Innen Fall die ganze ZUL Formel anwenden
                If m_BETA < 1 Then m_BETA = 1

                ' lc2 is applied after the floor of 1, so before any SIA inversion the result is
                ' at least lc2.
                m_BETA = m_BETA * lc2

                If PL.norm = EnumDictionary.eNorm.SIA_262 Or PL.norm = EnumDictionary.eNorm.SIA_262_ZUL Then
                    ' With the example above, 1.149 becomes ≈ 0.870.
                    m_BETA = 1 / m_BETA 'Kehrwert des Wertes aus der Zulassung 
                End If

            ' Modes not listed leave beta unchanged but still raise Change.
            Case Else

        End Select
        RaiseEvent Change()
        Exit Sub
err_Cal_Value:
        ' Failure sets beta to -1 and ErrorCode to 10 and returns without raising Change, so only
        ' ErrorCode reveals it.
        m_BETA = -1
        m_ErrorCode = 10
        Return
        Resume Next

    End Sub

    ''' <summary>
    ''' Span-ratio rule: reads the four spans, ST.Fall and the ST sizes, writes beta directly (never
    ''' below 1) and raises Change; it ignores Vd, the moments and lc.
    ''' </summary>
    Public Sub Cal_Value_lxy12()
        Dim beta As Double
        Dim RechValue As Double
        Dim lxy As Double
        Dim Ø As Double
        Dim lxlyMin As Double
        Dim lxlyMax As Double

        On Error GoTo err_Cal_lxy12
        m_ErrorCode = 0

        If m_InputCalculation = EnumDictionary.eLEF_InputCalculation.LEF_Input Then Exit Sub
        beta = 1
        ' The minimum and maximum over all four spans drive the test for Falls 1 and 5.
        lxlyMin = Math.Min(m_lx1, m_lx2)
        lxlyMin = Math.Min(lxlyMin, m_ly1)
        lxlyMin = Math.Min(lxlyMin, m_ly2)
        lxlyMax = Math.Max(m_lx1, m_lx2)
        lxlyMax = Math.Max(lxlyMax, m_ly1)
        lxlyMax = Math.Max(lxlyMax, m_ly2)
        Select Case Mid(ST.Fall, 5)

            Case 1, 5
                ' Both tests must pass, so the binding limit is max/min ≤ 1.4: spans of 600 and
                ' 430 give 1.395 and beta 1.
                If (lxlyMin / lxlyMax) >= 0.7 And (lxlyMax / lxlyMin) <= 1.4 Then
                    beta = 1
                Else
                    ' Otherwise, equal spans in each direction (within 0.001) still give 1; lx
                    ' 600/600 with ly 600/400 gives 1.15.
                    If Math.Abs(m_lx1 - m_lx2) < 0.001 And Math.Abs(m_ly1 - m_ly2) < 0.001 Then
                        beta = 1
                    Else
                        beta = 1.15
                    End If
                End If

            Case 2, 6
                ' ly2 is left out of the largest span here. Example with lxy 600, b 30 and ry 40:
                ' 1.4 − 0.4·(40 + 600/285)/300 ≈ 1.344.
                lxy = Math.Max(m_lx1, m_lx2)
                lxy = Math.Max(lxy, m_ly1)
                beta = 1.4 - 0.4 * (ST.ry + (ST.b / 2 * ST.ry) / (0.5 * lxy - ST.b / 2)) / (0.5 * lxy)
            Case 3, 7
                ' Mirror of the previous case, leaving out lx1 and using rx and d in place of ry
                ' and b.
                lxy = Math.Max(m_ly1, m_ly2)
                lxy = Math.Max(lxy, m_lx2)
                beta = 1.4 - 0.4 * (ST.rx + (ST.d / 2 * ST.rx) / (0.5 * lxy - ST.d / 2)) / (0.5 * lxy)
            Case 4, 10

                ' Only ly1 and lx2 set the span. Both directions use this one lxy in a 1.5/0.5
                ' form of the formula, and the larger result wins.
                lxy = Math.Max(m_ly1, m_lx2)
                RechValue = 1.5 - 0.5 * (ST.ry + (ST.b / 2 * ST.ry) / (0.5 * lxy - ST.b / 2)) / (0.5 * lxy)
                Ø = 1.5 - 0.5 * (ST.rx + (ST.d / 2 * ST.rx) / (0.5 * lxy - ST.d / 2)) / (0.5 * lxy)

                beta = Math.Max(RechValue, Ø)
            Case 8
                ' Falls 8 and 9 use fixed values; any other Fall keeps the starting value of 1.
                beta = 1.5
            Case 9
                beta = 1.4

        End Select

        ' The floor of 1 applies to every branch.
        m_BETA = Math.Max(beta, 1)
        RaiseEvent Change()
        Exit Sub

err_Cal_lxy12:
        ' Same failure marking as in Cal_Value; Change is not raised.
        m_BETA = -1
        m_ErrorCode = 10
        Return
        Resume Next

    End Sub

End Class
