' Turns a calculation kernel's result into a serializable result object whose properties report
' the kernel's numbers in the application's configured units. The kernel gives plain numbers in
' fixed base units. The EC2CalculationResult constructor reads every value once and wraps each in
' a unit-tagged measurement: newtons, millimetres, square millimetres or kilonewtons per metre. It
' also builds child objects for the inner perimeter, outer perimeter, load increase and bond proof
' entries. The getters then convert the stored quantity on each read instead of keeping converted
' numbers. InnerPerimeterResultEC2 follows the same copy-then-convert pattern for a single
' perimeter.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.EnumDictionary
Imports System.IO

''' <summary>
''' All fields are filled in the constructor from the kernel. The public surface is read-only, apart
''' from the bond proof list object, which is handed out as it is.
''' </summary>
<Serializable>
Public Class EC2CalculationResult
    Inherits CalculationDefaultResultBase
    Implements IEC2Result(Of PerimeterType)

    Private m_innerPerimeterResult As InnerPerimeterResultEC2 = Nothing
    Private m_outerPerimeterResult As OuterPerimeterResultEC2 = Nothing
    Private m_perimeterType As PerimeterType = Nothing
    Private m_loadIncreaseResult As LoadIncreaseResultEC2 = Nothing
    Private m_visibleLEF As Boolean = False
    Private m_vRdC11 As Pointload = Nothing
    Private m_vEdBetaFactorA0 As Pointload = Nothing
    Private m_VEd_BetaFak_VRdsy As Pointload = Nothing
    ''' <summary>
    ''' Held as a plain Double, unlike the measurements around it, so it is returned exactly as the
    ''' kernel gave it, with no unit conversion.
    ''' </summary>
    Private m_VRdMaxPreFactor As Double
    Private m_A0 As Surface = Nothing

    ''' <summary>
    ''' The 0 cm start values are replaced in the constructor through the private dui and dua
    ''' setters, which re-create them in millimetres.
    ''' </summary>
    Private m_dui As Linear = Linear.Create(0, Linear.cm)
    Private m_dua As Linear = Linear.Create(0, Linear.cm)

    Private m_BoundProofIsSuccess As Boolean
    Private m_boundProofList As List(Of IBondProofValues)


    Public Sub New(serviceContainer As IApplicationService, kernel As IEC2Result(Of PerimeterType))
        ' The same kernel object fills all three kernel parameters of the base constructor, so it
        ' must implement each interface those parameters require.
        MyBase.New(serviceContainer, kernel, kernel, kernel)
        ' m_ErrorID is declared by the base class, not here.
        m_ErrorID = kernel.ErrorID
        ' If the kernel has no inner perimeter, the InnerPerimeterResultEC2 constructor throws
        ' ArgumentNullException, and this object is never created.
        m_innerPerimeterResult = New InnerPerimeterResultEC2(serviceContainer, kernel.InnerPerimeter)
        m_outerPerimeterResult = New OuterPerimeterResultEC2(serviceContainer, kernel.OuterPerimeter)
        m_perimeterType = kernel.PerimeterType
        m_loadIncreaseResult = New LoadIncreaseResultEC2(serviceContainer)
        m_visibleLEF = kernel.IsLEFVisible
        ' These three fields are declared by the base class; this constructor fills them directly
        ' from the kernel.
        m_minRhoMoments = kernel.MinRhoMoments
        m_minRhoMomentsX = kernel.MinRhoMomentsX
        m_minRhoMomentsY = kernel.MinRhoMomentsY

        ' Kernel forces arrive as bare numbers in newtons. Tagging them with Pointload.N lets the
        ' getters convert later, e.g. 12500 N reads back as 12.5 when PointloadUnit is
        ' kilonewtons.
        m_vRdC11 = Pointload.Create(kernel.VRdC11, Pointload.N)
        m_vEdBetaFactorA0 = Pointload.Create(kernel.VEdBetaFactorA0, Pointload.N)
        m_VEd_BetaFak_VRdsy = Pointload.Create(kernel.VEd_BetaFak_VRdsy, Pointload.N)
        m_VRdMaxPreFactor = kernel.VRdMaxPreFactor
        ' The kernel area is in square millimetres, e.g. 40000 mm² is reported as 400 when
        ' AsSurfaceUnit is square centimetres.
        m_A0 = Surface.Create(kernel.A0, Surface.mm2)
        ' Assigned through the private setters rather than the fields, so the kernel's millimetre
        ' values are wrapped the same way as every later write.
        Me.dui = kernel.dui
        Me.dua = kernel.dua

        m_BoundProofIsSuccess = kernel.BoundProofIsSuccess
        ' A new list is built, so the kernel's own list object is not kept. Each kernel entry is
        ' wrapped in a HDBDIN10451BondProofCalculationResult, keeping the kernel's order. An empty
        ' kernel list gives an empty list; a kernel list of Nothing makes For Each throw
        ' NullReferenceException.
        m_boundProofList = New List(Of IBondProofValues)
        For Each result As IBondProofValues In kernel.BoundProofList
            m_boundProofList.Add(New HDBDIN10451BondProofCalculationResult(serviceContainer, result))
        Next

    End Sub

    Public ReadOnly Property InnerPerimeter As IInnerPerimeterResultEC2(Of PerimeterType) Implements IPerimeterResultBase(Of PerimeterType, IInnerPerimeterResultEC2(Of PerimeterType), IOuterPerimeterResultEC2(Of PerimeterType)).InnerPerimeter
        Get
            Return m_innerPerimeterResult
        End Get
    End Property

    Public ReadOnly Property OuterPerimeter As IOuterPerimeterResultEC2(Of PerimeterType) Implements IPerimeterResultBase(Of PerimeterType, IInnerPerimeterResultEC2(Of PerimeterType), IOuterPerimeterResultEC2(Of PerimeterType)).OuterPerimeter
        Get
            Return m_outerPerimeterResult
        End Get
    End Property
    Public ReadOnly Property PerimeterType As PerimeterType Implements IPerimeterResultBase(Of PerimeterType, IInnerPerimeterResultEC2(Of PerimeterType), IOuterPerimeterResultEC2(Of PerimeterType)).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    Public ReadOnly Property LoadIncreaseResults As IEC2LoadIncreaseResults Implements IEC2Result(Of PerimeterType).LoadIncreaseResults
        Get
            Return m_loadIncreaseResult
        End Get
    End Property

    Public ReadOnly Property IsLEFVisible As Boolean Implements IEC2Result(Of PerimeterType).IsLEFVisible
        Get
            Return m_visibleLEF
        End Get
    End Property

    Public ReadOnly Property VRdC11 As Double Implements IEC2Result(Of PerimeterType).VRdC11
        Get
            ' Converts the stored newton quantity to PointloadUnit on every read, so the returned
            ' number always follows that unit rather than the kernel's.
            Return m_vRdC11.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VEdBetaFactorA0 As Double Implements IEC2Result(Of PerimeterType).VEdBetaFactorA0
        Get
            Return m_vEdBetaFactorA0.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VEd_BetaFak_VRdsy As Double Implements IEC2Result(Of PerimeterType).VEd_BetaFak_VRdsy
        Get
            Return m_VEd_BetaFak_VRdsy.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdMaxPreFactor As Double Implements IEC2Result(Of PerimeterType).VRdMaxPreFactor
        Get
            Return m_VRdMaxPreFactor
        End Get
    End Property

    Public ReadOnly Property A0 As Double Implements IEC2Result(Of PerimeterType).A0
        Get
            Return m_A0.Value(AsSurfaceUnit)
        End Get
    End Property

    ''' <summary>
    ''' The value is interpreted as millimetres on write and returned in MainLinearUnit on read. For
    ''' example, writing 250 stores 250 mm, which reads back as 25 if MainLinearUnit is centimetres.
    ''' </summary>
    Public Property dui As Double Implements IOpeningResult.dui
        Get
            Return m_dui.Value(MainLinearUnit)
        End Get
        Private Set(value As Double)
            m_dui = Linear.Create(value, Linear.mm)
        End Set
    End Property

    Public Property dua As Double Implements IOpeningResult.dua
        Get
            Return m_dua.Value(MainLinearUnit)
        End Get
        Private Set(value As Double)
            m_dua = Linear.Create(value, Linear.mm)
        End Set
    End Property

    Public ReadOnly Property BoundProofIsSuccess As Boolean Implements IBondProofResults.BoundProofIsSuccess
        Get
            Return m_BoundProofIsSuccess
        End Get
    End Property

    ''' <summary>
    ''' Returns the held list object itself, so changes made through it show up in later reads of
    ''' this property.
    ''' </summary>
    Public ReadOnly Property BoundProofList As IList(Of IBondProofValues) Implements IBondProofResults.BoundProofList
        Get
            Return m_boundProofList
        End Get
    End Property
End Class

''' <summary>
''' Holds one inner perimeter's lengths, area and line loads in millimetres, square millimetres and
''' kN/m, and converts them to the configured units on read.
''' </summary>
<Serializable>
Public Class InnerPerimeterResultEC2
    Inherits CalculationResultBase
    Implements IInnerPerimeterResultEC2(Of PerimeterType)

    Private m_uCrit As Linear = Nothing
    Private m_ls_aCrit As Linear = Nothing
    Private m_ucrit_ls_aCrit As Linear = Nothing
    Private m_aCrit As Surface = Nothing
    Private m_vEdM As Lineload = Nothing
    Private m_vRdCtM As Lineload = Nothing
    Private m_vRdCtMaxM As Lineload = Nothing
    Private m_perimeterType As PerimeterType
    Private m_u0 As Linear = Nothing

    ''' <summary>
    ''' The ByRef parameter is only read, never reassigned. The null check runs before any field is
    ''' set.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As IInnerPerimeterResultEC2(Of PerimeterType))
        MyBase.New(serviceContainer)

        If (Object.ReferenceEquals(perimeter, Nothing)) Then
            Throw New ArgumentNullException("perimeter")
        End If

        m_uCrit = Linear.Create(perimeter.UCrit, Linear.mm)
        m_ls_aCrit = Linear.Create(perimeter.ls_ACrit, Linear.mm)
        m_ucrit_ls_aCrit = Linear.Create(perimeter.ucrit_ls_ACrit, Linear.mm)
        m_aCrit = Surface.Create(perimeter.ACrit, Surface.mm2)
        ' Line loads arrive in kN/m; 85 kN/m equals 85 N/mm, so the value stays numerically the
        ' same if LineloadUnit is N/mm.
        m_vEdM = Lineload.Create(perimeter.VEdM, Lineload.kN_m)
        m_vRdCtM = Lineload.Create(perimeter.VRdCtM, Lineload.kN_m)
        ' The kernel's VRdMaxM is kept in m_vRdCtMaxM, and the VRdMaxM property reads it back from
        ' there.
        m_vRdCtMaxM = Lineload.Create(perimeter.VRdMaxM, Lineload.kN_m)
        m_perimeterType = perimeter.PerimeterType
        m_u0 = Linear.Create(perimeter.U0, Linear.mm)

    End Sub

    Public ReadOnly Property UCrit As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).UCrit
        Get
            Return m_uCrit.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property VEdM As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).VEdM
        Get
            Return m_vEdM.Value(LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdCtM As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).VRdCtM
        Get
            Return m_vRdCtM.Value(LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdMaxM As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).VRdMaxM
        Get
            Return m_vRdCtMaxM.Value(LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property PerimeterType As PerimeterType Implements IInnerPerimeterResultEC2(Of PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    Public ReadOnly Property U0 As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).U0
        Get
            Return m_u0.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property ACrit As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).ACrit
        Get
            Return m_aCrit.Value(AsSurfaceUnit)
        End Get
    End Property

    Public ReadOnly Property ls_ACrit As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).ls_ACrit
        Get
            Return m_ls_aCrit.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property ucrit_ls_ACrit As Double Implements IInnerPerimeterResultEC2(Of PerimeterType).ucrit_ls_ACrit
        Get
            Return m_ucrit_ls_aCrit.Value(MainLinearUnit)
        End Get
    End Property

End Class
