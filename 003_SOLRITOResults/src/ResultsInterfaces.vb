' Wraps values from calculation kernel results in result objects that the rest of the application
' reads. DIN10451CalculationResult copies every value it needs from a kernel result once, in its
' constructor. Lengths and loads are stored as unit-tagged quantities, and each getter converts
' them to the application's current unit. Per-perimeter results and bond proof values are wrapped
' one by one into child lists, and the Count and Item members expose the perimeter list. The two
' ETA classes add no members of their own: they pass their kernel on to the EC2 base constructors,
' which do the work.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' Marked serializable, so when a .NET formatter serializes an instance it also serializes every
''' field, including the unit quantities and the two child lists.
''' </summary>
<Serializable>
Public Class DIN10451CalculationResult
    Inherits CalculationResultBase
    Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType)

#Region "Fields"

    ''' <summary>
    ''' Setting a value-type field to Nothing in Visual Basic gives its default value, so these
    ''' start as 0 or False until the constructor overwrites them.
    ''' </summary>
    Private m_innerPerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType = Nothing
    Private m_outerPerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType = Nothing
    Private m_loadIncreaseResult As LoadIncreaseResultDIN10451 = Nothing
    Private m_perimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType = Nothing
    Private m_visibleLEF As Boolean = Nothing
    Private m_perimeterList As List(Of MultiPerimeterResultDIN10451) = Nothing
    Private m_betaFactor As Double = Nothing
    Private m_isDIN10529 As Boolean = Nothing
    Private m_isReinforcementRequired As Boolean = Nothing
    Private m_maxRho As Double = Nothing
    Private m_Rho As Double = Nothing
    ''' <summary>
    ''' Has no initializer, but it starts at 0 like the fields above and is set in the constructor.
    ''' </summary>
    Private m_minRhoMoments As Double
    Private m_minRhoMomentsX As Double = Nothing
    Private m_minRhoMomentsY As Double = Nothing
    ''' <summary>
    ''' These fields hold quantities with units rather than raw doubles, so the public getters can
    ''' give values in whatever unit the application currently uses.
    ''' </summary>
    Private m_uCrit As Linear = Nothing
    Private m_vEdCrit As Lineload = Nothing
    Private m_vRdCtCrit As Lineload = Nothing
    Private m_vRdCt As Pointload = Nothing
    Private m_vRdMax As Lineload = Nothing
    Private m_vRdMaxCrit As Pointload = Nothing
    Private m_kappa As Double = Nothing
    Private m_BoundProofIsSuccess As Boolean
    Private m_boundProofList As List(Of Contracts.IBondProofValues)
#End Region

    ''' <summary>
    ''' Takes a one-time snapshot of the kernel and does not keep the kernel in a field, so later
    ''' changes to the kernel's scalar values are not seen through this object. Child results are
    ''' wrapped as separate objects.
    ''' </summary>
    Public Sub New(serviceContainer As Contracts.IApplicationService, kernel As Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType))
        MyBase.New(serviceContainer)

        ' m_ErrorID is declared in CalculationResultBase, so the error state goes through the base
        ' class.
        m_ErrorID = kernel.ErrorID

        m_innerPerimeterType = kernel.InnerPerimeterType
        m_outerPerimeterType = kernel.OuterPerimeterType

        ' Built from the service container alone; no kernel value is passed in.
        m_loadIncreaseResult = New LoadIncreaseResultDIN10451(serviceContainer)
        m_perimeterType = kernel.PerimeterType
        m_visibleLEF = kernel.IsLEFVisible

        m_betaFactor = kernel.BetaFactor
        m_isDIN10529 = kernel.IsDIN10529
        m_isReinforcementRequired = kernel.IsReinforcementRequired
        m_Rho = kernel.Rho
        m_maxRho = kernel.MaxRho
        m_minRhoMoments = kernel.MinRhoMoments
        m_minRhoMomentsX = kernel.MinRhoMomentsX
        m_minRhoMomentsY = kernel.MinRhoMomentsY
        ' Each raw kernel number is tagged with the unit the kernel uses: mm for UCrit, kN/m for
        ' the line loads and N for the point loads. If a unit here does not match the kernel's,
        ' every getter will convert from the wrong base.
        m_uCrit = Linear.Create(kernel.UCrit, Linear.mm)
        m_vEdCrit = Lineload.Create(kernel.VEdCritM, Lineload.kN_m)
        m_vRdCtCrit = Lineload.Create(kernel.VRdCtCrit, Lineload.kN_m)
        ' VRdCt and VRdMaxCrit are point loads in N. VEdCrit, VRdCtCrit and VRdMax are line loads
        ' in kN/m, so they are read back through different application units.
        m_vRdCt = Pointload.Create(kernel.VRdCt, Pointload.N)
        m_vRdMax = Lineload.Create(kernel.VRdMax, Lineload.kN_m)
        m_vRdMaxCrit = Pointload.Create(kernel.VRdMaxCrit, Pointload.N)
        m_kappa = kernel.Kappa

        m_perimeterList = New List(Of MultiPerimeterResultDIN10451)

        ' Reads the kernel's perimeters with indices 1 to Count and stores them in a zero-based
        ' list. When the kernel's Count is 0 the loop does not run and the list stays empty.
        For i As Integer = 1 To kernel.Count
            m_perimeterList.Add(New MultiPerimeterResultDIN10451(serviceContainer, kernel.Item(i)))
        Next

        m_BoundProofIsSuccess = kernel.BoundProofIsSuccess

        ' #913 
        m_boundProofList = New List(Of IBondProofValues)
        ' Wraps each kernel bond proof entry as its own result object, in the kernel's order. For
        ' Each throws NullReferenceException if the kernel's BoundProofList is Nothing.
        For Each _value In kernel.BoundProofList
            m_boundProofList.Add(New HDBDIN10451BondProofCalculationResult(serviceContainer, _value))
        Next
    End Sub


    ''' <summary>
    ''' Counts the wrapped list built in the constructor, which has one entry per kernel perimeter.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements Contracts.Calculation.Perimeter.IMultiPerimeterResultListBase(Of Contracts.Calculation.Perimeter.IMultiPerimeterResultDIN10451).Count
        Get
            Return Me.m_perimeterList.Count
        End Get
    End Property

    ''' <summary>
    ''' Passes the index straight to List(Of T), so valid indices are 0 to Count - 1. An index
    ''' outside that range throws ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer) As Contracts.Calculation.Perimeter.IMultiPerimeterResultDIN10451 Implements Contracts.Calculation.Perimeter.IMultiPerimeterResultListBase(Of Contracts.Calculation.Perimeter.IMultiPerimeterResultDIN10451).Item
        Get
            Return m_perimeterList(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets type of innerPerimeter.
    ''' </summary>
    Public ReadOnly Property InnerPerimeterType As Contracts.EnumDictionary.PerimeterType Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).InnerPerimeterType
        Get
            Return m_innerPerimeterType
        End Get
    End Property

    Public ReadOnly Property Kappa As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).Kappa
        Get
            Return m_kappa
        End Get
    End Property

    ''' <summary>
    ''' Gets type of outerPerimeter.
    ''' </summary>
    Public ReadOnly Property OuterPerimeterType As Contracts.EnumDictionary.PerimeterType Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).OuterPerimeterType
        Get
            Return m_outerPerimeterType
        End Get
    End Property

    ''' <summary>
    ''' Gets type of perimeter.
    ''' </summary>
    Public ReadOnly Property PerimeterType As Contracts.EnumDictionary.PerimeterType Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    ''' <summary>
    ''' Converts the stored millimetre value into AppSOLRITO.MainLinearUnit on every read, so the
    ''' result follows that setting when it changes. For example, a kernel value of 1500 read with a
    ''' metre main unit comes out as 1.5, assuming Value converts between the two units.
    ''' </summary>
    Public ReadOnly Property UCrit As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).UCrit
        Get
            Return m_uCrit.Value(AppSOLRITO.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Lineload at ucrit in kN/m
    ''' </summary>
    ''' <value>VEdCrit in kN/m</value>
    Public ReadOnly Property VEdCritM As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).VEdCritM
        Get
            ' Converts from the kN/m stored at construction into AppSOLRITO.LineloadUnit on every
            ' read.
            Return m_vEdCrit.Value(AppSOLRITO.LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdCtCrit As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).VRdCtCrit
        Get
            Return m_vRdCtCrit.Value(AppSOLRITO.LineloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Lineload at ucrit in kN/m
    ''' </summary>
    ''' <value>VRdMax in kN/m</value>
    Public ReadOnly Property VRdMax As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).VRdMax
        Get
            Return m_vRdMax.Value(AppSOLRITO.LineloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Pointload at ucrit in N
    ''' </summary>
    ''' <value>VRdMaxCrit in N</value>
    Public ReadOnly Property VRdMaxCrit As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).VRdMaxCrit
        Get
            ' Converts from the N stored at construction into AppSOLRITO.PointloadUnit, the same
            ' unit VRdCt uses.
            Return m_vRdMaxCrit.Value(AppSOLRITO.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Prüflast Eingabe
    ''' </summary>
    ''' <value>VRdCt in N</value>
    Public ReadOnly Property VRdCt As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).VRdCt
        Get
            Return m_vRdCt.Value(AppSOLRITO.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Checks if lef calculation is required or not.
    ''' </summary>
    Public ReadOnly Property IsLEFVisible As Boolean Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).IsLEFVisible
        Get
            Return m_visibleLEF
        End Get
    End Property

    ''' <summary>
    ''' Gets loadincreaseresults.
    ''' </summary>
    Public ReadOnly Property LoadIncreaseResults As Contracts.Calculation.IDIN10451LoadIncreaseResults Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).LoadIncreaseResults
        Get
            ' Returns the object that was created in the constructor, so every call gives back the
            ' same instance.
            Return m_loadIncreaseResult
        End Get
    End Property

    ''' <summary>
    ''' Gets beta factor.
    ''' </summary>
    Public ReadOnly Property BetaFactor As Double Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).BetaFactor
        Get
            Return m_betaFactor
        End Get
    End Property

    ''' <summary>
    ''' Gets if current calculated result is din 10529.
    ''' </summary>
    Public ReadOnly Property IsDIN10529 As Boolean Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).IsDIN10529
        Get
            Return m_isDIN10529
        End Get
    End Property

    ''' <summary>
    ''' Gets if reinforcement result is required or not.
    ''' </summary>
    Public ReadOnly Property IsReinforcementRequired As Boolean Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).IsReinforcementRequired
        Get
            Return m_isReinforcementRequired
        End Get
    End Property

    ''' <summary>
    ''' #913 Gets the ibondproofvalues. If bndproof is calculated then Db > 0 else zero.
    ''' </summary>
    Public ReadOnly Property BoundProofList As IList(Of IBondProofValues) Implements Contracts.Calculation.IDIN10451Result(Of Contracts.EnumDictionary.PerimeterType).BoundProofList
        Get
            ' Returns the list instance built in the constructor, not a copy, so changes a caller
            ' makes to it are seen by every later caller.
            Return m_boundProofList
        End Get
    End Property

    '#911
    ''' <summary>
    ''' Gets the Rho min Moments
    ''' </summary>
    Public ReadOnly Property MinRhoMoments As Double Implements Contracts.IReinforcementRatioResult.MinRhoMoments
        Get
            ' The reinforcement ratio members implement IReinforcementRatioResult and return the
            ' kernel values unchanged, without any unit conversion.
            Return m_minRhoMoments
        End Get
    End Property


    ''' <summary>
    ''' Gets the Rho min MomentsX
    ''' </summary>
    Public ReadOnly Property MinRhoMomentsX As Double Implements Contracts.IReinforcementRatioResult.MinRhoMomentsX
        Get
            Return m_minRhoMomentsX
        End Get
    End Property

    ''' <summary>
    ''' Gets the Rho min MomentsY
    ''' </summary>
    Public ReadOnly Property MinRhoMomentsY As Double Implements Contracts.IReinforcementRatioResult.MinRhoMomentsY
        Get
            Return m_minRhoMomentsY
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum Reinforcement ratio
    ''' </summary>
    Public ReadOnly Property MaxRho As Double Implements Contracts.IReinforcementRatioResult.MaxRho
        Get
            Return m_maxRho
        End Get
    End Property

    ''' <summary>
    ''' Gets the Reinforcement ratio
    ''' </summary>
    Public ReadOnly Property Rho As Double Implements Contracts.IReinforcementRatioResult.Rho
        Get
            Return m_Rho
        End Get
    End Property

    ''' <summary>
    ''' #962
    ''' Gets if bond proof criteria of FE01 is successful or not
    ''' </summary>
    Public ReadOnly Property BoundProofIsSuccess As Boolean Implements IBondProofResults.BoundProofIsSuccess
        Get
            ' Implements IBondProofResults and returns the kernel's overall bond proof result as
            ' it was copied in the constructor.
            Return m_BoundProofIsSuccess
        End Get
    End Property
End Class

''' <summary>
''' Has no members of its own. All its values come from EC2CalculationResultHDBS, which receives
''' this kernel as its constructor argument.
''' </summary>
Public Class ETACalculationResultHDBS
    Inherits EC2CalculationResultHDBS
    Implements Contracts.IETAResultHDBS

    Public Sub New(serviceContainer As Contracts.IApplicationService, kernel As Contracts.IETAResultHDBS)
        MyBase.New(serviceContainer, kernel)

    End Sub
End Class

Public Class ETACalculationResultHDBSValues
    Inherits EC2CalculationResultHDBSValues
    Implements Contracts.IETAResultHDBSValues

    Public Sub New(serviceContainer As Contracts.IApplicationService, kernel As Contracts.IETAResultHDBSValues)
        ' DirectCast needs the kernel object to implement IEC2ResultHDBSValues. If it does not,
        ' the call throws InvalidCastException before the base class reads anything.
        MyBase.New(serviceContainer, DirectCast(kernel, Contracts.IEC2ResultHDBSValues))

    End Sub


End Class
