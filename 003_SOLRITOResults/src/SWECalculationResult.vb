' Holds the unit-aware result of an SWE calculation, built once from a result returned by the
' calculation kernel. The constructor copies the kernel's error ID, flags, factors, anchor counts
' and type strings unchanged. It wraps the inner perimeter, outer perimeter and load-increase
' parts in their own SWE result classes. Each dimensioned value is stored as a measurement in a
' fixed kernel unit: forces in newtons, Fsw in MPa, and lengths in millimetres. Getters for
' dimensioned values convert into the unit MeasurementService names at read time, while all other
' getters return the copied value as it is. The fields are written only during construction,
' including through the private dui and dua setters.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Measurement

Public Class SWECalculationResult

    Inherits CalculationResultBase
    Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE)

#Region "Fields"

    ''' <summary>
    ''' These wrappers are built by the constructor from the kernel's interface-typed parts, so
    ''' callers receive the concrete SWE result classes.
    ''' </summary>
    Private m_innerPerimeterResult As InnerPerimeterResultSWE = Nothing
    Private m_outerPerimeterResult As OuterPerimeterResultSWE = Nothing
    Private m_perimeterType As EnumDictionary.PerimeterType = Nothing
    Private m_loadIncreaseResult As LoadIncreaseResultSWE = Nothing
    Private m_isInternColumn As Boolean = False
    Private m_isReinforcementRequired As Boolean = False
    ''' <summary>
    ''' Point loads are stored in newtons and converted into PointloadUnit on each read.
    ''' </summary>
    Private m_vRdMaxHDB As Pointload = Nothing
    Private m_vRdBHB As Pointload = Nothing
    Private m_maxRho As Double = 0.0
    Private m_Rho As Double = 0.0
    Private m_vEd As Pointload = Nothing
    Private m_vEdBetaFactor As Pointload = Nothing
    Private m_kappa As Double = 0.0
    Private m_betaFactor As Double = 0.0
    Private m_beta_red As Double = 0.0
    Private m_kappa_a As Double = 0.0
    Private m_vRdCtAHDB As Pointload = Nothing
    Private m_vRdSy As Pointload = Nothing
    ''' <summary>
    ''' Holds the kernel's Fsw value tagged as MPa; the field name differs from the property it
    ''' backs.
    ''' </summary>
    Private m_fSd As Distributedload = Nothing
    ''' <summary>
    ''' TypeIn and TypeOut are copied from the kernel as they are; String.Empty is only the value
    ''' before the constructor runs.
    ''' </summary>
    Private m_typeIn As String = String.Empty
    Private m_typeOut As String = String.Empty
    Private m_elementMarginInside As Linear = Nothing
    Private m_elementMarginOutside As Linear = Nothing
    ''' <summary>
    ''' These are plain copies of the kernel's counts, with no check on range or sign.
    ''' </summary>
    Private m_anchorCount10 As Integer = 0
    Private m_anchorCount12 As Integer = 0
    Private m_anchorCount14 As Integer = 0
    Private m_anchorCount16 As Integer = 0
    Private m_anchorCount18 As Integer = 0
    Private m_anchorCount20 As Integer = 0
    Private m_anchorCount24 As Integer = 0
    Private m_anchorCount25 As Integer = 0
    ''' <summary>
    ''' ha is stored as a bare Double and returned without any unit conversion, unlike the margin
    ''' lengths.
    ''' </summary>
    Private m_ha As Double
    Private m_CountAnchorInZoneC As Integer = 0
    ''' <summary>
    ''' The zero-centimetre starting values are replaced in the constructor through the dui and dua
    ''' setters, which store in millimetres.
    ''' </summary>
    Private m_dui As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
    Private m_dua As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)

#End Region

    ''' <summary>
    ''' kernel is passed ByRef but is only read. It is not checked for Nothing, so a missing kernel
    ''' causes a NullReferenceException on the first member access.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, ByRef kernel As ISWEResult(Of EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of EnumDictionary.PerimeterType)))
        MyBase.New(serviceContainer)

        ' Copies the kernel's error ID, so this result reports the same error state as the kernel
        ' result it wraps.
        m_ErrorID = kernel.ErrorID
        ' Each sub-result receives the same service container as this object and builds its own
        ' copy from the kernel's part.
        m_innerPerimeterResult = New InnerPerimeterResultSWE(serviceContainer, kernel.InnerPerimeter)
        m_outerPerimeterResult = New OuterPerimeterResultSWE(serviceContainer, kernel.OuterPerimeter)
        m_perimeterType = kernel.PerimeterType
        m_isInternColumn = kernel.IsInternColumn
        ' Flags and the factors below are copied unchanged, with no unit attached.
        m_isReinforcementRequired = kernel.IsReinforcementRequired
        m_kappa = kernel.Kappa
        m_kappa_a = kernel.Kappa_a
        m_beta_red = kernel.BetaRed
        m_betaFactor = kernel.BetaFactor
        m_loadIncreaseResult = New LoadIncreaseResultSWE(serviceContainer, kernel.LoadIncreaseResults)
        ' The kernel reports forces in newtons. For example, a VEd of 350000 is stored as 350000
        ' N, and the VEd getter returns 350 when PointloadUnit is kilonewtons.
        m_vRdMaxHDB = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdMaxHDB, Pointload.N)
        m_vRdBHB = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdBHB, Pointload.N)
        m_maxRho = kernel.MaxRho
        m_Rho = kernel.Rho
        m_vEd = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VEd, Pointload.N)
        m_vEdBetaFactor = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VEdBetaFactor, Pointload.N)
        m_vRdCtAHDB = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdCtAHDB, Pointload.N)
        m_vRdSy = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdSy, Pointload.N)
        ' The kernel's Fsw is tagged as MPa here and converted into MaterialDistributedloadUnit by
        ' the Fsw getter.
        m_fSd = MeasurementBase(Of Distributedload, MeasurementUnit(Of Distributedload)).Create(kernel.Fsw, Distributedload.MPa)

        m_typeIn = kernel.TypeIn
        m_typeOut = kernel.TypeOut
        ' Both element margins are taken as kernel millimetres.
        m_elementMarginInside = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.ElementMarginInside, Linear.mm)
        m_elementMarginOutside = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.ElementMarginOutside, Linear.mm)

        m_anchorCount10 = kernel.AnchorCount10
        m_anchorCount12 = kernel.AnchorCount12
        m_anchorCount14 = kernel.AnchorCount14
        m_anchorCount16 = kernel.AnchorCount16
        m_anchorCount18 = kernel.AnchorCount18
        m_anchorCount20 = kernel.AnchorCount20
        m_anchorCount24 = kernel.AnchorCount24
        m_anchorCount25 = kernel.AnchorCount25
        ' ha is copied as a raw number; no unit is assumed for it.
        m_ha = kernel.ha
        m_CountAnchorInZoneC = kernel.CountAnchorInZoneC
        ' These assignments go through the private setters, not the fields, so the kernel's
        ' millimetre values replace the zero-centimetre defaults.
        dui = kernel.dui
        dua = kernel.dua
    End Sub

#Region "Implementation of IDefaultAnchorResults"

    ''' <summary>
    ''' The eight anchor-count getters pass through the kernel's integers with no conversion.
    ''' </summary>
    Public ReadOnly Property AnchorCount10 As Integer Implements IDefaultAnchorResults.AnchorCount10
        Get
            Return m_anchorCount10
        End Get
    End Property

    Public ReadOnly Property AnchorCount12 As Integer Implements IDefaultAnchorResults.AnchorCount12
        Get
            Return m_anchorCount12
        End Get
    End Property

    Public ReadOnly Property AnchorCount14 As Integer Implements IDefaultAnchorResults.AnchorCount14
        Get
            Return m_anchorCount14
        End Get
    End Property

    Public ReadOnly Property AnchorCount16 As Integer Implements IDefaultAnchorResults.AnchorCount16
        Get
            Return m_anchorCount16
        End Get
    End Property

    Public ReadOnly Property AnchorCount18 As Integer Implements IDefaultAnchorResults.AnchorCount18
        Get
            Return m_anchorCount18
        End Get
    End Property

    Public ReadOnly Property AnchorCount20 As Integer Implements IDefaultAnchorResults.AnchorCount20
        Get
            Return m_anchorCount20
        End Get
    End Property

    Public ReadOnly Property AnchorCount24 As Integer Implements IDefaultAnchorResults.AnchorCount24
        Get
            Return m_anchorCount24
        End Get
    End Property

    Public ReadOnly Property AnchorCount25 As Integer Implements IDefaultAnchorResults.AnchorCount25
        Get
            Return m_anchorCount25
        End Get
    End Property

    Public ReadOnly Property ha As Double Implements IDefaultAnchorResults.ha
        Get
            Return m_ha
        End Get
    End Property

    Public ReadOnly Property TypeIn As String Implements IDefaultTypeResult.TypeIn
        Get
            Return m_typeIn
        End Get
    End Property

    Public ReadOnly Property TypeOut As String Implements IDefaultTypeResult.TypeOut
        Get
            Return m_typeOut
        End Get
    End Property

    ''' <summary>
    ''' Example: a kernel margin of 40 is stored as 40 mm and reads as 4 when MainLinearUnit is
    ''' centimetres.
    ''' </summary>
    Public ReadOnly Property ElementMarginInside As Double Implements IDefaultTypeResult.ElementMarginInside
        Get
            Return m_elementMarginInside.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property ElementMarginOutside As Double Implements IDefaultTypeResult.ElementMarginOutside
        Get
            Return m_elementMarginOutside.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

#End Region

#Region "Implementation of ISWEResult"

    Public ReadOnly Property InnerPerimeter As InnerPerimeterResultSWE Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).InnerPerimeter
        Get
            Return m_innerPerimeterResult
        End Get
    End Property

    ''' <summary>
    ''' The interface type ISWELoadIncreaseResults is exposed here, while the field holds the
    ''' concrete LoadIncreaseResultSWE.
    ''' </summary>
    Public ReadOnly Property LoadIncreaseResults As ISWELoadIncreaseResults Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).LoadIncreaseResults
        Get
            Return m_loadIncreaseResult
        End Get
    End Property


    Public ReadOnly Property OuterPerimeter As OuterPerimeterResultSWE Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).OuterPerimeter
        Get
            Return m_outerPerimeterResult
        End Get
    End Property

    Public ReadOnly Property PerimeterType As EnumDictionary.PerimeterType Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    ''' <summary>
    ''' The value is converted on each read from the stored newtons into PointloadUnit, like the
    ''' other force getters in this region.
    ''' </summary>
    Public ReadOnly Property VRdMaxHDB As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).VRdMaxHDB
        Get
            Return m_vRdMaxHDB.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdBHB As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).VRdBHB
        Get
            Return m_vRdBHB.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property IsInternColumn As Boolean Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).IsInternColumn
        Get
            Return m_isInternColumn
        End Get
    End Property

    Public ReadOnly Property IsReinforcementRequired As Boolean Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).IsReinforcementRequired
        Get
            Return m_isReinforcementRequired
        End Get
    End Property

    ''' <summary>
    ''' Die einwirkende Last vEd beträgt
    ''' </summary>
    Public ReadOnly Property VEd As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).VEd
        Get
            Return m_vEd.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' MaxRho and Rho are stored as bare numbers and returned without any unit handling.
    ''' </summary>
    Public ReadOnly Property MaxRho As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).MaxRho
        Get
            Return m_maxRho
        End Get
    End Property

    Public ReadOnly Property Rho As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).Rho
        Get
            Return m_Rho
        End Get
    End Property

    ''' <summary>
    ''' VEdBetaFactor is a separate kernel value; it is not computed here from VEd and BetaFactor.
    ''' </summary>
    Public ReadOnly Property VEdBetaFactor As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).VEdBetaFactor
        Get
            Return m_vEdBetaFactor.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property Kappa As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).Kappa
        Get
            Return m_kappa
        End Get
    End Property

    Public ReadOnly Property VRdCtAHDB As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).VRdCtAHDB
        Get
            Return m_vRdCtAHDB.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdSy As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).VRdSy
        Get
            Return m_vRdSy.Value(MeasurementService.PointloadUnit)
        End Get
    End Property


    Public ReadOnly Property Fsw As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).Fsw
        Get
            ' Fsw is read in MaterialDistributedloadUnit rather than a general distributed-load
            ' unit.
            Return m_fSd.Value(MeasurementService.MaterialDistributedloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' dui is written in millimetres but read in MainLinearUnit, so set and get agree only when
    ''' that unit is millimetres. For example, a kernel value of 200 reads back as 20 when the unit
    ''' is centimetres.
    ''' </summary>
    Public Property dui As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).dui
        Get
            Return m_dui.Value(MeasurementService.MainLinearUnit)
        End Get
        Private Set(value As Double)
            m_dui = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
        End Set
    End Property

    ''' <summary>
    ''' dua follows the same millimetre-in, MainLinearUnit-out rule as dui.
    ''' </summary>
    Public Property dua As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).dua
        Get
            Return m_dua.Value(MeasurementService.MainLinearUnit)
        End Get
        Private Set(value As Double)
            m_dua = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
        End Set
    End Property

    ''' <summary>
    ''' BetaFactor, BetaRed and Kappa_a pass through unchanged from the kernel.
    ''' </summary>
    Public ReadOnly Property BetaFactor As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).BetaFactor
        Get
            Return m_betaFactor
        End Get
    End Property

    Public ReadOnly Property BetaRed As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).BetaRed
        Get
            Return m_beta_red
        End Get
    End Property

    Public ReadOnly Property Kappa_a As Double Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).Kappa_a
        Get
            Return m_kappa_a
        End Get
    End Property

    ''' <summary>
    ''' This count is copied from the kernel without any check.
    ''' </summary>
    Public ReadOnly Property CountAnchorInZoneC As Integer Implements ISWEResult(Of EnumDictionary.PerimeterType, InnerPerimeterResultSWE, OuterPerimeterResultSWE).CountAnchorInZoneC
        Get
            Return m_CountAnchorInZoneC
        End Get
    End Property

#End Region
End Class
