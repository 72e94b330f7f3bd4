' Computes element spacings for a column and turns a chosen combination label into an element
' count and an arrangement code. Bem_Anzahl_Elemente reads the combination label from a UIMock
' service and the group held in _Anordnungsgruppe, then stores the count in _Elementanzahl and the
' code in _anord, which Anord exposes. Bem_Elementabstand takes a code, lengths and a count, reads
' the dimensions and the group from VARIABLE and the case string Fall from the column object, and
' writes the four public spacing fields. The column and arrangement objects are fetched from the
' calculation kernel service on first use and kept. When the arrangement reports IsModified, both
' methods take its settings instead of their own tables.
Imports ASFrame.Extensions

''' <summary>
''' One instance keeps state between calls: the last count, code and group string, the dst value and
''' the four results. A later call can therefore see values left by an earlier one.
''' </summary>
Public Class clsBemess

    ''' <summary>
    ''' Results of Bem_Elementabstand. The D and B values are built from lq and the ...aus values
    ''' from ls. B values use m, or h for some codes. At the end each D value is raised to its B
    ''' partner, so ElemabstD and ElemabstDaus finish as the larger of each pair.
    ''' </summary>
    Public ElemabstD, ElemabstB, ElemabstDaus, ElemabstBaus As Double

    Private _St As clsSOLRITO_Stütze = Nothing
    Private _Anordnung As clsHDB_Anordnung = Nothing
    ''' <summary>
    ''' Set from outside and read by Bem_Anzahl_Elemente, which can also rewrite it: IsModified
    ''' forces Sonder, and blade columns can switch D, F or U to another letter.
    ''' </summary>
    Private _Anordnungsgruppe As String
    ''' <summary>
    ''' Arrangement code from the last Bem_Anzahl_Elemente call. It is 0 for Sonder and 100 when the
    ''' combination label is not in the group's table.
    ''' </summary>
    Private _anord As Integer
    ''' <summary>
    ''' Element count from the last Bem_Anzahl_Elemente call. A group letter with no table, or an
    ''' IsModified arrangement, leaves it unchanged.
    ''' </summary>
    Private _Elementanzahl As Integer
    ''' <summary>
    ''' Set at the start of Bem_Elementabstand to ST.b*10 for fall5 to fall7 and to 0 otherwise.
    ''' Only the sine codes read it. It is divided by 10 before the method returns, so after a fall5
    ''' to fall7 call it holds ST.b.
    ''' </summary>
    Private dst As Double

    Private m_serviceContainer As SOLRITO.Contracts.IApplicationService
    Private m_calculationKernelService As CalculationKernelServices
    ''' <summary>
    ''' May be Nothing; Bem_Anzahl_Elemente checks for that before its size warning.
    ''' </summary>
    Private m_ViewController As SOLRITO.Contracts.IViewController

    ''' <summary>
    ''' Only the view controller is resolved here. The column and arrangement objects are resolved
    ''' later, on first use, through the calculation kernel service.
    ''' </summary>
    Public Sub New(serviceContainer As SOLRITO.Contracts.IApplicationService, calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
        m_ViewController = serviceContainer.GetService(Of SOLRITO.Contracts.IViewController)

    End Sub

    ''' <summary>
    ''' The value returned matches the case labels of Bem_Elementabstand, for example 31 for "F 4".
    ''' The fallback 100 for an unknown label falls into that method's Case Else.
    ''' </summary>
    ReadOnly Property Anord As Integer
        Get
            Return _anord
        End Get
    End Property

    Public Property Anordnungsgruppe As String
        Get
            Return _Anordnungsgruppe
        End Get
        Set(ByVal value As String)
            _Anordnungsgruppe = value
        End Set
    End Property

    ''' <summary>
    ''' Fetched from the calculation kernel service on first access and returned from the field
    ''' afterwards. Both methods read Fall from it; b and IsBladeColumn are also read.
    ''' </summary>
    Private ReadOnly Property ST As clsSOLRITO_Stütze
        Get
            If _St Is Nothing Then
                _St = m_calculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            End If

            Return _St
        End Get
    End Property

    ''' <summary>
    ''' Same lazy lookup as ST. IsModified overrides the combination tables in both methods.
    ''' Bem_Elementabstand also reads Str_Anord and the two Distance values from it.
    ''' </summary>
    Private ReadOnly Property Anordnung As clsHDB_Anordnung
        Get
            If _Anordnung Is Nothing Then
                _Anordnung = m_calculationKernelService.GetService(Of clsHDB_Anordnung)(GetType(clsHDB_Anordnung))
            End If

            Return _Anordnung
        End Get
    End Property


    ''' <summary>
    ''' Fills the four spacing fields for one arrangement code. The inner length lq is chosen from
    ''' HDBArt, while the outer length ls is used as given. On the fixed branch, anord selects one
    ''' closed-form formula. On the Sonder branch, an angle from an even split over Elementanzahl
    ''' elements is used instead. Elementanzahl is read only on the Sonder branch. The branch is
    ''' chosen by VARIABLE.Anordnungsgruppe, not by this object's Anordnungsgruppe property.
    ''' </summary>
    Public Sub Bem_Elementabstand(HDBArt As EnumDictionary.eHDBArt, hm As Double, ls As Double, ld As Double, anord As Integer, Elementanzahl As Integer)

        Dim lq As Double
        ' h and m are local copies of VARIABLE.D and VARIABLE.B, so the fall3 swap below does not
        ' change VARIABLE.
        Dim h As Double = VARIABLE.D
        Dim m As Double = VARIABLE.B
        Dim sinz As Double
        Dim delta As Double
        Dim dSonder As Double
        Dim Sr As Double

        ' Any run-time error shows a message box, and Resume Next continues with the statement
        ' after the failing one. The fields can therefore end up partly computed.
        On Error GoTo Err_
        'Querschleifer Stütze speichern
        'Querschlpfeiler er ermitteln
        Select Case ST.Fall
            ' Only these three cases feed dst. The value is scaled by 10 here and scaled back at
            ' the end of the method.
            Case "fall5", "fall6", "fall7"
                dst = dst * 10
                dst = ST.b * 10
            ' Every other case leaves dst at 0, so the sine codes then rest on 2*lq and 2*ls
            ' alone.
            Case Else
                dst = 0
        End Select

        ' lq is the inner length. With HDBD and ld=80, lq becomes 120. An HDBArt not listed leaves
        ' lq at its default 0, and every inner value then depends only on h, m or dst.
        Select Case HDBArt
            Case EnumDictionary.eHDBArt.HDBD
                lq = 1.5 * ld
            Case EnumDictionary.eHDBArt.HDBM, EnumDictionary.eHDBArt.HDBKD, EnumDictionary.eHDBArt.HDBKK, EnumDictionary.eHDBArt.HDBsDA, EnumDictionary.eHDBArt.HDBDM
                lq = hm
        End Select
        ' For fall3 the two dimensions are swapped through Sr, so every formula below that reads h
        ' gets VARIABLE.B, and the reverse.
        If ST.Fall = "fall3" Then
            Sr = m
            m = h
            h = Sr
        End If
        ' Cleared first. Codes that set only the D values (the sine codes and Case Else) therefore
        ' leave the B values at 0, and the final max step keeps D.
        ElemabstD = 0
        ElemabstB = 0
        ElemabstDaus = 0
        ElemabstBaus = 0
        ' Fixed-code branch: the formula is chosen by anord alone, and Elementanzahl is ignored.
        If VARIABLE.Anordnungsgruppe <> "Sonder" Then

            Select Case anord

                Case 1
                    ' Each formula in this family is sqrt((0.2929*L)^2 + (dim/n + L/sqrt(2))^2). L
                    ' is lq for the inner value and ls for the outer. dim is h for D and m for B,
                    ' and n is 2 here. With h=400 and lq=100: sqrt(29.29^2 + (200+70.71)^2) ≈
                    ' 272.3.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 2
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ' From n=4 on, the inner values get a floor of twice the divided dimension.
                    ' With h=400 and lq=100 the formula gives sqrt(29.29^2 + 170.71^2) ≈ 173.2,
                    ' which is below h/2 = 200, so ElemabstD becomes 200. The outer ...aus values
                    ' never get a floor.
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 3
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 6) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ' Same pattern with n=6 and a floor of a third. Code 4 below uses n=8 and a
                    ' floor of a quarter.
                    If h / 3 > ElemabstD Then ElemabstD = h / 3
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 6) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 3 > ElemabstB Then ElemabstB = m / 3
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 6) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 6) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 4
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 8) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 4 > ElemabstD Then ElemabstD = h / 4
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 8) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 4 > ElemabstB Then ElemabstB = m / 4
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 8) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 8) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)

                Case 48
                    ' Second family: the factor is 0.134 and the length enters as L/2 instead of
                    ' L/sqrt(2). With h=400 and lq=100: sqrt(13.4^2 + (200+50)^2) ≈ 250.4. Codes
                    ' 49 to 51 step n through 4, 6 and 8 with the same floors as codes 2 to 4.
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 49
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 50
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 6) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 3 > ElemabstD Then ElemabstD = h / 3
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 6) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 3 > ElemabstB Then ElemabstB = m / 3
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 6) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 6) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 51
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 8) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 4 > ElemabstD Then ElemabstD = h / 4
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 8) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 4 > ElemabstB Then ElemabstB = m / 4
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 8) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 8) + (ls / 2)) ^ 2) ^ (1 / 2)

                Case 5, 105
                    ' Mixed codes divide the two directions differently. Here D uses h/4 with a
                    ' floor of h/2, while B uses m/2 with no floor.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 106
                    ' D uses sixths with a floor of h/3, while B keeps halves.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 6) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 3 > ElemabstD Then ElemabstD = h / 3
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 6) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 6, 107
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 6) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 3 > ElemabstD Then ElemabstD = h / 3
                    ' D uses h/6 with a floor of h/3; B uses m/4 with a floor of m/2.
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 6) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 108
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 8) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 4 > ElemabstD Then ElemabstD = h / 4
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 8) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 7, 109
                    ' D uses eighths with a floor of h/4; B uses sixths with a floor of m/3.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 8) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 4 > ElemabstD Then ElemabstD = h / 4
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 6) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 3 > ElemabstB Then ElemabstB = m / 3
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 8) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 6) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 110
                    ' D uses tenths with a floor of h/5, the finest split in this family; B uses
                    ' sixths.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 10) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 5 > ElemabstD Then ElemabstD = h / 5
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 6) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 3 > ElemabstB Then ElemabstB = m / 3
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 10) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 6) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)

                Case 52, 152
                    ' Codes 52 to 157 repeat the divisor and floor pairs of codes 5 to 110 in the
                    ' 0.134 family.
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 153
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 6) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 3 > ElemabstD Then ElemabstD = h / 3
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 6) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 53, 154
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 6) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 3 > ElemabstD Then ElemabstD = h / 3
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 6) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 155
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 8) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 4 > ElemabstD Then ElemabstD = h / 4
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 8) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 54, 156
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 8) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 4 > ElemabstD Then ElemabstD = h / 4
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 6) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 3 > ElemabstB Then ElemabstB = m / 3
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 8) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 6) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 157
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 10) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 5 > ElemabstD Then ElemabstD = h / 5
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 6) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 3 > ElemabstB Then ElemabstB = m / 3
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 10) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 6) + (ls / 2)) ^ 2) ^ (1 / 2)

                Case 10
                    ' Sine codes set only D and Daus, as (dst + 2L) * sin(delta), and leave the B
                    ' values at 0. With dst=0, lq=100 and 30°: 200 * 0.5 = 100. Codes 10 to 15 use
                    ' 30, 22.5, 18, 15, 12.857… and 11.25 degrees.
                    delta = 30
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 11
                    delta = 22.5
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 12
                    delta = 18
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 13
                    delta = 15
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 14
                    delta = 12.857142857142858
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 15
                    delta = 11.25
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz

                Case 20
                    ' Codes 20 to 23 reuse the first family with n of 2 or 4 per direction. Code
                    ' 20 uses halves for both, 21 quarters for D, 22 quarters for B, and 23
                    ' quarters for both, each quarter with its half floor.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 21
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 22
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 23
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)

                Case 55
                    ' Codes 55 to 58 give the same four combinations in the 0.134 family.
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 56
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 57
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 58
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)

                Case 40
                    ' Codes 40 to 43 match codes 20 to 23 term for term.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 41
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 42
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 43
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)

                Case 62
                    ' Codes 62 to 65 match codes 55 to 58 term for term.
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 63
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 64
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 65
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)

                Case 25
                    ' Codes 25 to 28 use the same sine rule and the same angles as codes 11 to 14.
                    delta = 22.5
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 26
                    delta = 18
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 27
                    delta = 15
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 28
                    delta = 12.857142857142858
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz

                Case 30
                    ' Codes 30, 31 and 32 repeat the formulas of codes 20, 21 and 23.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 31
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 32
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((m / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)

                Case 59
                    ' Codes 59, 60 and 61 repeat the formulas of codes 55, 56 and 58.
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 60
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 61
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((m / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((m / 4) + (ls / 2)) ^ 2) ^ (1 / 2)

                Case 45
                    ' Here the B values are built from h instead of m. For code 45 each B value
                    ' therefore equals its D partner.
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 46
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((h / 2) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((h / 2) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                Case 47
                    ElemabstD = (((0.2929 * lq) ^ 2) + ((h / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.2929 * lq) ^ 2) + ((m / 4) + (lq / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    If m / 2 > ElemabstB Then ElemabstB = m / 2
                    ElemabstDaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.2929 * ls) ^ 2) + ((h / 4) + (ls / ((2) ^ 0.5))) ^ 2) ^ (1 / 2)

                Case 66
                    ' Codes 66 to 68 are the 0.134 counterparts and also build every value from h.
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstB = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 67
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((h / 2) + (lq / 2)) ^ 2) ^ (1 / 2)
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((h / 2) + (ls / 2)) ^ 2) ^ (1 / 2)
                Case 68
                    ElemabstD = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstD Then ElemabstD = h / 2
                    ElemabstB = (((0.134 * lq) ^ 2) + ((h / 4) + (lq / 2)) ^ 2) ^ (1 / 2)
                    If h / 2 > ElemabstB Then ElemabstB = h / 2
                    ElemabstDaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)
                    ElemabstBaus = (((0.134 * ls) ^ 2) + ((h / 4) + (ls / 2)) ^ 2) ^ (1 / 2)

                Case 35
                    ' Codes 35 to 37 use 22.5, 15 and 11.25 degrees with the same sine rule.
                    delta = 22.5
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 36
                    delta = 15
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz
                Case 37
                    delta = 11.25
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dst + (2 * lq)) * sinz
                    ElemabstDaus = (dst + (2 * ls)) * sinz

                Case 70 To 74
                    ' Choose is 1-based, so code 70 picks 45 and code 74 picks 22.5. The result is
                    ' sqrt(((h-m)/2 - (m/2+L)*sinz)^2 + ((m/2+L)*(1-cos delta))^2). sinz is
                    ' negative because the sine is taken of -delta. With h=m=300, lq=100 and 45°:
                    ' sqrt(176.8^2 + 73.2^2) ≈ 191.3.
                    delta = CDbl(Choose(anord - 69, 45.0, 36.0, 30.0, 25.714285714285715, 22.5))
                    sinz = Math.Sin(-delta * Math.PI / 180)
                    ElemabstD = (((((h - m) / 2) - (((m / 2) + (lq)) * sinz)) ^ 2) + (((m / 2) + (lq)) * (1 - Math.Cos(-delta * Math.PI / 180))) ^ 2) ^ 0.5
                    ElemabstDaus = (((((h - m) / 2) - (((m / 2) + (ls)) * sinz)) ^ 2) + (((m / 2) + (ls)) * (1 - Math.Cos(-delta * Math.PI / 180))) ^ 2) ^ 0.5

                Case 80 To 84
                    delta = CDbl(Choose(anord - 79, 45.0, 36.0, 30.0, 25.714285714285715, 22.5))
                    ' Dividing by 360 instead of 180 halves the angle. Code 80 uses sin(22.5°) ≈
                    ' 0.3827, so m=300 and lq=100 give 500 * 0.3827 ≈ 191.3.
                    sinz = Math.Sin(delta * Math.PI / 360)
                    ElemabstD = (m + (2 * lq)) * sinz
                    ElemabstDaus = (m + (2 * ls)) * sinz
                Case 90 To 94
                    ' Codes 90 to 94 use the same angles and formula as codes 80 to 84.
                    delta = CDbl(Choose(anord - 89, 45.0, 36.0, 30.0, 25.714285714285715, 22.5))
                    sinz = Math.Sin(delta * Math.PI / 360)
                    ElemabstD = (m + (2 * lq)) * sinz
                    ElemabstDaus = (m + (2 * ls)) * sinz

                Case Else
                    ' Any other code, including 100 from the fallback in Bem_Anzahl_Elemente, gets
                    ' this very large D value and B values of 0.
                    ElemabstD = 999999999
                    ElemabstDaus = 999999999

            End Select

        ElseIf VARIABLE.Anordnungsgruppe = "Sonder" Then
            ' An arrangement marked IsModified supplies both distances directly. Otherwise, an
            ' empty Str_Anord leads to the even-split calculation, and a non-empty one leaves all
            ' four values at 0.
            If Not (Anordnung.IsModified) Then
                If Anordnung.Str_Anord = "" Then

                    anord = 0
                    'Winkelbestimmung für gleichmäßige Verteilung
                    Select Case ST.Fall
                        ' Angle per element: 180/n for fall1, fall5 and fall10; 90/(n-1) for
                        ' fall2, fall3, fall6 and fall9; 45/(n-1) for fall4, fall7 and fall8. For
                        ' example, fall1 with 8 elements gives 22.5. The / operator yields a
                        ' Double, so n=0, or n=1 in the n-1 cases, gives an infinite angle and NaN
                        ' distances without raising an error. A Fall not listed leaves delta at 0.
                        Case "fall1", "fall5", "fall10"
                            'Anordnungswinkel
                            delta = (180) / (Elementanzahl)
                        Case "fall2", "fall3", "fall6", "fall9"
                            'Anordnungswinkel
                            delta = (90) / (Elementanzahl - 1)
                        Case "fall4", "fall7", "fall8"
                            'Anordnungswinkel
                            delta = (45) / (Elementanzahl - 1)
                    End Select


                    ' dSonder is the base dimension: 1.13*sqrt(m*h) for fall1 to fall4, m for
                    ' fall5 to fall7, and 1.13*m for fall8 and fall9. fall10 matches none and
                    ' keeps 0. Example for fall1 with m=300 and h=400: 1.13 * 346.4 ≈ 391.4.
                    Select Case ST.Fall
                        Case "fall1", "fall2", "fall3", "fall4"
                            dSonder = 1.13 * ((m * h) ^ 0.5)
                        Case "fall5", "fall6", "fall7"
                            dSonder = m
                        Case "fall8", "fall9"
                            dSonder = 1.13 * m
                    End Select
                    ' Same sine rule as the fixed codes, with dSonder in place of dst. Continuing
                    ' the example with 22.5° and lq=100: (391.4 + 200) * 0.3827 ≈ 226.3.
                    sinz = Math.Sin(delta * Math.PI / 180)
                    ElemabstD = (dSonder + (2 * lq)) * sinz
                    ElemabstDaus = (dSonder + (2 * ls)) * sinz
                    If ElemabstB > ElemabstD Then
                        ElemabstD = ElemabstB
                    End If
                    If ElemabstBaus > ElemabstDaus Then
                        ElemabstDaus = ElemabstBaus
                    End If
                Else

                    ElemabstD = 0
                    ElemabstB = 0
                    ElemabstDaus = 0
                    ElemabstBaus = 0
                End If
            Else
                ' The stored distances are used as they are. The B values stay 0 from the reset,
                ' so the max step below keeps them.
                ElemabstD = Anordnung.Distance_InSide
                ElemabstDaus = Anordnung.Distance_OutSide

            End If
        End If

        ' Final rule on every path: each D value becomes the larger of itself and its B partner.
        If ElemabstB > ElemabstD Then ElemabstD = ElemabstB
        If ElemabstBaus > ElemabstDaus Then ElemabstDaus = ElemabstBaus
        ' Undoes the scaling from the start of the method; after a fall5 to fall7 call, dst equals
        ' ST.b again.
        dst = dst / 10
        ' Keeps normal flow out of the error handler below.
        Exit Sub
Err_:
        ' After the message, Resume Next continues after the failing statement, so the method
        ' keeps going past a failed step.
        MsgBox(" Fehler in der Prozedur Bem_Elementabstand", vbOKOnly)
        Resume Next
    End Sub

    ''' <summary>
    ''' Translates the combination label from the UIMock service into an element count and an
    ''' arrangement code for the current group. Each group has its own label table. A label not in
    ''' the table gives a per-group default count and code 100. For fall9 and fall8 the D and F
    ''' groups use separate code ranges. Blade columns multiply the count and change the group
    ''' letter but keep the code. A count above 50 triggers a warning, and a count of zero or below
    ''' leads to an error message.
    ''' </summary>
    Public Sub Bem_Anzahl_Elemente()

        ' Any run-time error, such as a failing service lookup, jumps to the message at the end
        ' and leaves the method.
        On Error GoTo Elementanzahl_Fehler

        Dim UI As UIMock = m_calculationKernelService.GetService(Of UIMock)(GetType(UIMock))

        ' A modified arrangement overrides the user's choice: the group becomes Sonder with code
        ' 0, the UI is not consulted, and the count is left untouched.
        If Anordnung.IsModified Then
            _Anordnungsgruppe = "Sonder"
            _anord = 0

            Exit Sub
        End If

        ' A group string with no Case here leaves _Elementanzahl and _anord as the previous call
        ' set them.
        Select Case _Anordnungsgruppe
            Case "Sonder"
                ' Sonder takes the count entered by the user and code 0.
                _Elementanzahl = UI.ManualElenemtCount
                _anord = 0
            Case "A"
                Select Case UI.Combination
                    ' A labels map to codes 1 to 4, and B labels, also handled under group A, map
                    ' to the mixed codes 5 to 7 and 106 to 110. For example, "B 14" gives 14
                    ' elements and code 6.
                    Case "A 8"
                        _Elementanzahl = 8
                        _anord = 1
                    Case "A 12"
                        _Elementanzahl = 12
                        _anord = 2
                    Case "A 16"
                        _Elementanzahl = 16
                        _anord = 3
                    Case "A 20"
                        _Elementanzahl = 20
                        _anord = 4
                    Case "B 10"
                        _Elementanzahl = 10
                        _anord = 5
                    Case "B 12"
                        _Elementanzahl = 12
                        _anord = 106
                    Case "B 14"
                        _Elementanzahl = 14
                        _anord = 6
                    Case "B 16"
                        _Elementanzahl = 16
                        _anord = 108
                    Case "B 18"
                        _Elementanzahl = 18
                        _anord = 7
                    Case "B 20"
                        _Elementanzahl = 20
                        _anord = 110
                    ' Unknown label: 8 elements and code 100, which Bem_Elementabstand handles in
                    ' its Case Else.
                    Case Else
                        _Elementanzahl = 8
                        _anord = 100
                End Select

            Case "C"
                Select Case UI.Combination
                    ' C labels map to the sine codes 10 to 15; "C 6" gives 6 elements and code 10.
                    Case "C 6"
                        _Elementanzahl = 6
                        _anord = 10
                    Case "C 8"
                        _Elementanzahl = 8
                        _anord = 11
                    Case "C 10"
                        _Elementanzahl = 10
                        _anord = 12
                    Case "C 12"
                        _Elementanzahl = 12
                        _anord = 13
                    Case "C 14"
                        _Elementanzahl = 14
                        _anord = 14
                    Case "C 16"
                        _Elementanzahl = 16
                        _anord = 15
                    Case Else
                        _Elementanzahl = 8
                        _anord = 100
                End Select
            Case "D"
                ' For fall9 the D labels map to codes 40 to 43. Exit Select then leaves the group
                ' case at once, which skips the second table and the blade check.
                If ST.Fall = "fall9" Then
                    Select Case UI.Combination
                        Case "D 5"
                            _Elementanzahl = 5
                            _anord = 40
                        Case "D 6"
                            _Elementanzahl = 6
                            _anord = 41
                        Case "D 7"
                            _Elementanzahl = 7
                            _anord = 42
                        Case "D 8"
                            _Elementanzahl = 8
                            _anord = 43
                        Case Else
                            _Elementanzahl = 6
                            _anord = 100
                    End Select
                    Exit Select
                End If
                ' Every other Fall uses codes 20 to 23 for the same labels.
                Select Case UI.Combination
                    Case "D 5"
                        _Elementanzahl = 5
                        _anord = 20
                    Case "D 6"
                        _Elementanzahl = 6
                        _anord = 21
                    Case "D 7"
                        _Elementanzahl = 7
                        _anord = 22
                    Case "D 8"
                        _Elementanzahl = 8
                        _anord = 23
                    Case Else
                        _Elementanzahl = 6
                        _anord = 100
                End Select
                ' A fall1 blade column doubles the count and relabels the group A while keeping
                ' the D code. "D 6" thus ends as 12 elements, group A, code 21.
                If ST.Fall = "fall1" And ST.IsBladeColumn = True Then
                    _Elementanzahl = 2 * _Elementanzahl
                    _Anordnungsgruppe = "A"

                End If

            Case "E"
                Select Case UI.Combination
                    ' E labels map to the sine codes 25 to 28; the default count here is 5.
                    Case "E 5"
                        _Elementanzahl = 5
                        _anord = 25
                    Case "E 6"
                        _Elementanzahl = 6
                        _anord = 26
                    Case "E 7"
                        _Elementanzahl = 7
                        _anord = 27
                    Case "E 8"
                        _Elementanzahl = 8
                        _anord = 28
                    Case Else
                        _Elementanzahl = 5
                        _anord = 100
                End Select
            Case "F"
                ' fall8 maps F labels to codes 45 to 47 and exits early, like the fall9 branch of
                ' group D.
                If ST.Fall = "fall8" Then
                    Select Case UI.Combination
                        Case "F 3"
                            _Elementanzahl = 3
                            _anord = 45
                        Case "F 4"
                            _Elementanzahl = 4
                            _anord = 46
                        Case "F 5"
                            _Elementanzahl = 5
                            _anord = 47
                        Case Else
                            _Elementanzahl = 3
                            _anord = 100
                    End Select
                    Exit Select
                End If
                ' Every other Fall uses codes 30 to 32.
                Select Case UI.Combination
                    Case "F 3"
                        _Elementanzahl = 3
                        _anord = 30
                    Case "F 4"
                        _Elementanzahl = 4
                        _anord = 31
                    Case "F 5"
                        _Elementanzahl = 5
                        _anord = 32
                    Case Else
                        _Elementanzahl = 3
                        _anord = 100
                End Select
                ' Blade columns rescale: fall1 quadruples the count and switches to group A, while
                ' fall2, fall3 and fall9 double it and switch to D. The code stays in 30 to 32.
                ' Example: "F 4" on a fall1 blade column gives 16 elements, group A, code 31.
                If ST.IsBladeColumn = True Then
                    Select Case ST.Fall
                        Case "fall1"
                            _Elementanzahl = 4 * _Elementanzahl
                            _Anordnungsgruppe = "A"
                        Case "fall2", "fall3", "fall9"
                            _Elementanzahl = 2 * _Elementanzahl
                            _Anordnungsgruppe = "D"
                    End Select
                End If
            Case "G"
                ' G labels map to the sine codes 35 to 37; the default count here is 3.
                Select Case UI.Combination
                    Case "G 3"
                        _Elementanzahl = 3
                        _anord = 35
                    Case "G 4"
                        _Elementanzahl = 4
                        _anord = 36
                    Case "G 5"
                        _Elementanzahl = 5
                        _anord = 37
                    Case Else
                        _Elementanzahl = 3
                        _anord = 100
                End Select

            Case "O"
                ' Group O covers two label sets: O labels give codes 70 to 74 and Q labels give 80
                ' to 84. These match the Choose ranges in Bem_Elementabstand, so "O 8" and "Q 10"
                ' both select the 45 degree entry.
                Select Case UI.Combination
                    Case "O 8"
                        _Elementanzahl = 8
                        _anord = 70
                    Case "O 10"
                        _Elementanzahl = 10
                        _anord = 71
                    Case "O 12"
                        _Elementanzahl = 12
                        _anord = 72
                    Case "O 14"
                        _Elementanzahl = 14
                        _anord = 73
                    Case "O 16"
                        _Elementanzahl = 16
                        _anord = 74
                    Case "Q 10"
                        _Elementanzahl = 10
                        _anord = 80
                    Case "Q 12"
                        _Elementanzahl = 12
                        _anord = 81
                    Case "Q 14"
                        _Elementanzahl = 14
                        _anord = 82
                    Case "Q 16"
                        _Elementanzahl = 16
                        _anord = 83
                    Case "Q 18"
                        _Elementanzahl = 18
                        _anord = 84
                    Case Else
                        _Elementanzahl = 8
                        _anord = 100
                End Select
            Case "U"
                ' U labels map to codes 90 to 94, which use the same formula as 80 to 84.
                Select Case UI.Combination
                    Case "U 5"
                        _Elementanzahl = 5
                        _anord = 90
                    Case "U 6"
                        _Elementanzahl = 6
                        _anord = 91
                    Case "U 7"
                        _Elementanzahl = 7
                        _anord = 92
                    Case "U 8"
                        _Elementanzahl = 8
                        _anord = 93
                    Case "U 9"
                        _Elementanzahl = 9
                        _anord = 94
                    Case Else
                        _Elementanzahl = 8
                        _anord = 100
                End Select

                ' Only a fall10 blade column changes anything: the count doubles and the group
                ' becomes O, with the code left at 90 to 94.
                If ST.IsBladeColumn Then
                    Select Case ST.Fall
                        Case "fall10"
                            _Elementanzahl = 2 * _Elementanzahl
                            _Anordnungsgruppe = "O"
                    End Select
                End If

        End Select
        ' Counts above 50 only raise a warning, and only when a view controller exists and data is
        ' not being written back. The values are kept either way.
        If (Not m_ViewController Is Nothing) AndAlso (Not m_ViewController.IsDataWritingBack) And _Elementanzahl > 50 Then
            MsgBox(My.Resources.IsTheNumberOfCombinationsMeantToBeSoBig, vbOKOnly, My.Resources.Checking)
        End If
        ' A count of zero or below, outside write-back, falls through into the error message
        ' below. Any other count returns here.
        If _Elementanzahl <= 0 AndAlso (Not m_ViewController.IsDataWritingBack) Then


        Else
            Exit Sub
        End If


' Reached by a run-time error or by the count check above. The message asks for a new combination
' or element count, and the method then ends without undoing the values already set.
Elementanzahl_Fehler:
        MsgBox(My.Resources.NoValidCombinationNumberSelectedOrTheNumbe _
              , vbOKOnly, My.Resources.SelectANewCombinationNumberOrANewNumberOfE _
              )
        Exit Sub
        Resume Next

    End Sub

End Class
