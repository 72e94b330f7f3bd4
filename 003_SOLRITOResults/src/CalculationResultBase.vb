Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports ASFrame.Extensions

''' <summary>
''' Base of every result wrapper: holds the kernel's error ID and the application's unit
''' service, through which the getters of the derived results convert the stored values to the
''' user's current units.
''' </summary>
<Serializable>
Public MustInherit Class CalculationResultBase
    Implements ICalculationResult, ICalculationErrorResult

    ''' <summary>
    ''' Left out of serialization, so only the stored quantities, flags and the error ID travel with
    ''' a serialized result. Every unit property below reads through this field on each call.
    ''' </summary>
    <NonSerialized>
    Private m_measurementService As AppMeasureUnit = Nothing

    ''' <summary>
    ''' The base never assigns it, so it reads 0 unless a derived class sets it. ErrorID returns it
    ''' unchanged.
    ''' </summary>
    Protected m_ErrorID As Integer

    ''' <summary>
    ''' Asks the container for the unit service once, at construction. serviceContainer must not be
    ''' Nothing, since GetService is called on it directly.
    ''' </summary>
    Protected Sub New(serviceContainer As IApplicationService)
        m_measurementService = serviceContainer.GetService(Of AppMeasureUnit)()
    End Sub

    ''' <summary>
    ''' Part of ICalculationErrorResult; the stored ID is returned without being checked against any
    ''' code list.
    ''' </summary>
    Public ReadOnly Property ErrorID As Integer Implements ICalculationErrorResult.ErrorID
        Get
            Return m_ErrorID
        End Get
    End Property

    Protected ReadOnly Property MeasurementService As AppMeasureUnit
        Get
            Return m_measurementService
        End Get
    End Property

    ''' <summary>
    ''' Returns the same object as MeasurementService.
    ''' </summary>
    Protected ReadOnly Property AppSOLRITO As AppMeasureUnit
        Get
            Return m_measurementService
        End Get
    End Property

    ''' <summary>
    ''' Each of these unit properties asks the service anew on every read. A getter therefore
    ''' converts into whatever unit the service reports at that moment, not a unit fixed when the
    ''' result was built.
    ''' </summary>
    Protected ReadOnly Property MainLinearUnit As MeasurementUnit(Of Linear)
        Get
            Return m_measurementService.MainLinearUnit
        End Get
    End Property

    Protected ReadOnly Property LineloadUnit As MeasurementUnit(Of Lineload)
        Get
            Return m_measurementService.LineloadUnit
        End Get
    End Property

    Protected ReadOnly Property PointloadUnit As MeasurementUnit(Of Pointload)
        Get
            Return m_measurementService.PointloadUnit
        End Get
    End Property

    Protected ReadOnly Property PointmomentUnit As MeasurementUnit(Of PointMoment)
        Get
            Return m_measurementService.PointmomentUnit
        End Get
    End Property

    Protected ReadOnly Property MaterialDistributedloadUnit As MeasurementUnit(Of Distributedload)
        Get
            Return m_measurementService.MaterialDistributedloadUnit
        End Get
    End Property

    ''' <summary>
    ''' Target unit of reinforcement areas, as MultiPerimeterResultDIN10451.Asw uses it.
    ''' </summary>
    Protected ReadOnly Property AsSurfaceUnit As MeasurementUnit(Of Surface)
        Get
            Return m_measurementService.AsSurfaceUnit
        End Get
    End Property

End Class

''' <summary>
''' Base of the results that carry the default values of a design (IDefaultResult with its type
''' and reinforcement-ratio values, IDefaultAnchorResults). Forces arrive in N and margins in mm
''' and are read back in the user's units; factors, ratios, counts and ha stay as given.
''' </summary>
<Serializable>
Public MustInherit Class CalculationDefaultResultBase
    Inherits CalculationResultBase
    Implements Calculation.IDefaultResult, Calculation.IDefaultAnchorResults

    ''' <summary>
    ''' Flags and dimensionless factors are copied as they come and returned unchanged by their
    ''' getters.
    ''' </summary>
    Private m_isInternColumn As Boolean
    Private m_isReinforcementRequired As Boolean
    Private m_betaFactor As Double
    Private m_kappa As Double
    ''' <summary>
    ''' Forces are held as Pointload values made from newtons, so the stored quantity does not
    ''' depend on the unit chosen later.
    ''' </summary>
    Private m_vEd As Pointload
    Private m_vEdBetaFactor As Pointload
    Private m_vRdMaxHDB As Pointload
    Private m_vRdCt As Pointload
    Private m_betaRed As Double
    Private m_vRdCtAHDB As Pointload
    ''' <summary>
    ''' Protected, as VRdSy is Overridable: a derived class can change the field or the getter. The
    ''' base getter converts whatever the field holds at read time.
    ''' </summary>
    Protected m_vRdSy As Pointload
    Private m_nue As Double
    Private m_typeIn As String
    Private m_typeOut As String
    Private m_elementMarginInside As Linear
    Private m_elementMarginOutside As Linear
    Private m_rho As Double
    Private m_maxRho As Double
    ''' <summary>
    ''' Protected so derived classes can reach them; the getters return whatever these fields hold
    ''' at the moment of the call.
    ''' </summary>
    Protected m_minRhoMoments As Double
    Protected m_minRhoMomentsX As Double
    Protected m_minRhoMomentsY As Double
    ''' <summary>
    ''' Declared with eight slots, indices 0 to 7, and replaced in the constructor by an
    ''' eight-element array. Index i holds the count for the i-th AnchorCount property in the order
    ''' 10, 12, 14, 16, 18, 20, 24, 25, with no entry for 22.
    ''' </summary>
    Private m_anchorCount(7) As Integer
    Private m_ha As Double

    ''' <summary>
    ''' Copies every value out of the three kernel objects right away, so the result keeps no
    ''' reference to them. None of the three may be Nothing, since each is read directly.
    ''' </summary>
    Protected Sub New(serviceContainer As IApplicationService, defaultResult As Calculation.IDefaultResult, anchorResults As Calculation.IDefaultAnchorResults, typeResult As Calculation.IDefaultTypeResult)
        MyBase.New(serviceContainer)

        m_isInternColumn = defaultResult.IsInternColumn
        m_isReinforcementRequired = defaultResult.IsReinforcementRequired
        m_betaFactor = defaultResult.BetaFactor
        m_kappa = defaultResult.Kappa
        ' Example: a VEd of 250000 from the kernel is stored as 250000 N; with kN as the point
        ' load unit, the VEd getter then gives 250.
        m_vEd = Pointload.Create(defaultResult.VEd, Pointload.N)
        m_vEdBetaFactor = Pointload.Create(defaultResult.VEdBetaFactor, Pointload.N)
        m_vRdMaxHDB = Pointload.Create(defaultResult.VRdMaxHDB, Pointload.N)
        m_vRdCt = Pointload.Create(defaultResult.VRdCt, Pointload.N)
        m_betaRed = defaultResult.BetaRed
        m_vRdCtAHDB = Pointload.Create(defaultResult.VRdCtAHDB, Pointload.N)
        m_vRdSy = Pointload.Create(defaultResult.VRdSy, Pointload.N)
        m_nue = defaultResult.Nue
        m_rho = defaultResult.Rho
        m_maxRho = defaultResult.MaxRho
        m_minRhoMoments = defaultResult.MinRhoMoments
        m_minRhoMomentsX = defaultResult.MinRhoMomentsX
        m_minRhoMomentsY = defaultResult.MinRhoMomentsY

        m_typeIn = typeResult.TypeIn
        m_typeOut = typeResult.TypeOut
        ' Margins come in millimetres; with metres as the main linear unit, a margin of 50 reads
        ' back as 0.05.
        m_elementMarginInside = Linear.Create(typeResult.ElementMarginInside, Linear.mm)
        m_elementMarginOutside = Linear.Create(typeResult.ElementMarginOutside, Linear.mm)

        ' The order of this array fixes which AnchorCount property reads which slot, so adding or
        ' moving an entry shifts every later index.
        m_anchorCount = {anchorResults.AnchorCount10, anchorResults.AnchorCount12, anchorResults.AnchorCount14, anchorResults.AnchorCount16,
                         anchorResults.AnchorCount18, anchorResults.AnchorCount20, anchorResults.AnchorCount24, anchorResults.AnchorCount25}
        m_ha = anchorResults.ha
    End Sub

    Public ReadOnly Property IsInternColumn As Boolean Implements Calculation.IDefaultResult.IsInternColumn
        Get
            Return m_isInternColumn
        End Get
    End Property

    Public ReadOnly Property IsReinforcementRequired As Boolean Implements Calculation.IDefaultResult.IsReinforcementRequired
        Get
            Return m_isReinforcementRequired
        End Get
    End Property

    Public ReadOnly Property BetaFactor As Double Implements Calculation.IDefaultResult.BetaFactor
        Get
            Return m_betaFactor
        End Get
    End Property

    Public ReadOnly Property Kappa As Double Implements Calculation.IDefaultResult.Kappa
        Get
            Return m_kappa
        End Get
    End Property

    Public ReadOnly Property VEd As Double Implements Calculation.IDefaultResult.VEd
        Get
            Return m_vEd.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VEdBetaFactor As Double Implements Calculation.IDefaultResult.VEdBetaFactor
        Get
            Return m_vEdBetaFactor.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdMaxHDB As Double Implements Calculation.IDefaultResult.VRdMaxHDB
        Get
            Return m_vRdMaxHDB.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdCt As Double Implements Calculation.IDefaultResult.VRdCt
        Get
            Return m_vRdCt.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property BetaRed As Double Implements Calculation.IDefaultResult.BetaRed
        Get
            Return m_betaRed
        End Get
    End Property

    Public ReadOnly Property VRdCtAHDB As Double Implements Calculation.IDefaultResult.VRdCtAHDB
        Get
            Return m_vRdCtAHDB.Value(PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Overridable, so a derived result may report another value. This base version converts
    ''' m_vRdSy, stored in N, through PointloadUnit on each call.
    ''' </summary>
    Public Overridable ReadOnly Property VRdSy As Double Implements Calculation.IDefaultResult.VRdSy
        Get
            Return m_vRdSy.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property Nue As Double Implements Calculation.IDefaultResult.Nue
        Get
            Return m_nue
        End Get
    End Property

    ''' <summary>
    ''' Implements a member of IDefaultTypeResult, which the class reaches through one of the
    ''' interfaces it implements rather than by naming it. The value comes from the typeResult
    ''' argument.
    ''' </summary>
    Public ReadOnly Property TypeIn As String Implements Calculation.IDefaultTypeResult.TypeIn
        Get
            Return m_typeIn
        End Get
    End Property

    Public ReadOnly Property TypeOut As String Implements Calculation.IDefaultTypeResult.TypeOut
        Get
            Return m_typeOut
        End Get
    End Property

    Public ReadOnly Property ElementMarginInside As Double Implements Calculation.IDefaultTypeResult.ElementMarginInside
        Get
            ' Read in MainLinearUnit, the same unit the perimeter results use for their lengths.
            Return m_elementMarginInside.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property ElementMarginOutside As Double Implements Calculation.IDefaultTypeResult.ElementMarginOutside
        Get
            Return m_elementMarginOutside.Value(MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Reinforcement ratios stay dimensionless and are never converted.
    ''' </summary>
    Public ReadOnly Property Rho As Double Implements IReinforcementRatioResult.Rho
        Get
            Return m_rho
        End Get
    End Property

    Public ReadOnly Property MaxRho As Double Implements IReinforcementRatioResult.MaxRho
        Get
            Return m_maxRho
        End Get
    End Property

    Public ReadOnly Property MinRhoMoments As Double Implements IReinforcementRatioResult.MinRhoMoments
        Get
            Return m_minRhoMoments
        End Get
    End Property

    Public ReadOnly Property MinRhoMomentsX As Double Implements IReinforcementRatioResult.MinRhoMomentsX
        Get
            Return m_minRhoMomentsX
        End Get
    End Property

    Public ReadOnly Property MinRhoMomentsY As Double Implements IReinforcementRatioResult.MinRhoMomentsY
        Get
            Return m_minRhoMomentsY
        End Get
    End Property

    Public ReadOnly Property AnchorCount10 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount10
        Get
            ' Slot 0 of m_anchorCount; each following property reads the next slot in constructor
            ' order.
            Return m_anchorCount(0)
        End Get
    End Property

    Public ReadOnly Property AnchorCount12 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount12
        Get
            Return m_anchorCount(1)
        End Get
    End Property

    Public ReadOnly Property AnchorCount14 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount14
        Get
            Return m_anchorCount(2)
        End Get
    End Property

    Public ReadOnly Property AnchorCount16 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount16
        Get
            Return m_anchorCount(3)
        End Get
    End Property

    Public ReadOnly Property AnchorCount18 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount18
        Get
            Return m_anchorCount(4)
        End Get
    End Property

    Public ReadOnly Property AnchorCount20 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount20
        Get
            Return m_anchorCount(5)
        End Get
    End Property

    Public ReadOnly Property AnchorCount24 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount24
        Get
            Return m_anchorCount(6)
        End Get
    End Property

    Public ReadOnly Property AnchorCount25 As Integer Implements Calculation.IDefaultAnchorResults.AnchorCount25
        Get
            Return m_anchorCount(7)
        End Get
    End Property

    Public ReadOnly Property ha As Double Implements Calculation.IDefaultAnchorResults.ha
        Get
            ' Copied from anchorResults without conversion, unlike the margins, which are
            ' converted from mm.
            Return m_ha
        End Get
    End Property

End Class
