' Holds one finished punching-shear calculation result and exposes it through the
' ISIA2622013Result(Of PerimeterType) interface. The constructor is the only place state is
' filled: it copies every value from the kernel object passed in, wraps the inner and outer
' perimeter data in their own result objects, and turns raw forces, lengths, areas and stresses
' into unit-bearing Pointload, Linear, Surface and Distributedload values. The getters then
' convert those values back to doubles in the display units PointloadUnit, MainLinearUnit and
' AsSurfaceUnit, so callers see numbers in the current units instead of the kernel's newtons and
' millimetres. Plain doubles, flags, arrays and formula strings are passed through as they came.
Imports ASFrame
Imports ASFrame.Extensions
Imports ASFrame.MathFunctions
Imports HDB
Imports SOLRITO.Contracts.Reinforcement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.EnumDictionary

Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SOLRITO.Results.ResultExtensions

Imports SellaVia.Measurement

''' <summary>
''' Marked serializable so the whole result, including the unit-bearing fields and the two perimeter
''' result objects, can be written out by .NET serialization; any field type added later must be
''' serializable too, or serializing the result fails.
''' </summary>
<Serializable()>
Public Class SIA2622013CalculationResult
    Inherits CalculationDefaultResultBase
    Implements ISIA2622013Result(Of PerimeterType)

    ''' <summary>
    ''' The two perimeter results are built once in the constructor from the kernel's InnerPerimeter
    ''' and OuterPerimeter and then handed out unchanged by the InnerPerimeter and OuterPerimeter
    ''' properties.
    ''' </summary>
    Private m_innerPerimeterResult As InnerPerimeterResultSIA2622013 = Nothing
    Private m_outerPerimeterResult As OuterPerimeterResultSIA2622013 = Nothing
    Private m_perimeterType As PerimeterType = Nothing
    ''' <summary>
    ''' The zero-centimetre start values are replaced in the constructor, which sets dui and dua
    ''' through their private setters in millimetres.
    ''' </summary>
    Private m_dui As Linear = Linear.Create(0.0R, Linear.cm)
    Private m_dua As Linear = Linear.Create(0.0R, Linear.cm)
    Private m_anchorCount10 As Integer = 0
    Private m_anchorCount12 As Integer = 0
    Private m_anchorCount14 As Integer = 0
    Private m_anchorCount16 As Integer = 0
    Private m_anchorCount18 As Integer = 0
    Private m_anchorCount20 As Integer = 0
    Private m_anchorCount24 As Integer = 0
    Private m_anchorCount25 As Integer = 0
    Private m_asNecessary As Boolean = False
    Private m_widthSteelShearHead As Boolean = False
    Private m_cSSH As Double = 0.0R

    Private m_HDBArt As HDBArt
    Private m_l As Double = 0.0

    Private m_lu As Double = 0.0

    ''' <summary>
    ''' Holds one Pointload per entry of the kernel's VRdc array, each read as newtons; the VRdc
    ''' property converts them back on every read.
    ''' </summary>
    Private m_vRdc() As Pointload

    Private m_Vds As Pointload
    Private m_rsX As Linear
    Private m_rsY As Linear

    Private m_bs As Linear
    Private m_bsx As Linear
    Private m_bsy As Linear

    ''' <summary>
    ''' Required area held in mm², converted to AsSurfaceUnit only when AsErf is read.
    ''' </summary>
    Private m_asErf As Surface
    Private m_fsd As Distributedload
    Private m_fsdHdb As Distributedload
    Private m_deltaVEdSlab As Pointload = Nothing
    Private m_deltaVEdSigma0_qD As Pointload = Nothing

    Private m_deltaVEdSlab_a As Pointload = Nothing
    Private m_deltaVEdSigma0_qD_a As Pointload = Nothing

    Private m_SteelShearHead As ISSHProperties = Nothing
    Private m_taucd As Double = 0.0R
    ''' <summary>
    ''' Formula texts are kept exactly as the kernel produced them; unlike the l_bar templates, they
    ''' are returned without any value being inserted.
    ''' </summary>
    Private m_VRdc_max_Formula As String = String.Empty
    Private m_VRds_Formula As String = String.Empty

    Private m_Vd_Minus_deltaVd As Pointload = Nothing
    Private m_Vd_Minus_deltaVd_a As Pointload = Nothing

    ''' <summary>
    ''' The result values below also store forces in newtons and lengths in millimetres, so their
    ''' getters follow the same conversion pattern as the fields above.
    ''' </summary>
    Private m_Asres As Surface
    Private m_uintres As Linear
    Private m_Vdres As Pointload
    Private m_maxVRdres As Pointload
    Private m_k_Beta As Double
    Private m_IsAsres_necessary As Boolean
    Private m_IsReinforcementInsteadSecuring As Boolean

    Private m_dv As Linear

    Private m_Psi_X As Double
    Private m_Psi_Y As Double

    Private m_Vdc_Vd As Pointload
    Private m_IsUaRequired As Boolean
    Private m_IsReinforcementToEnsureTheDeformationCapacity As Boolean
    Private m_IsVRdcLEVdDiv2 As Boolean
    Private m_SigmaSd As Distributedload
    ''' <summary>
    ''' These arrays are taken over from the kernel by reference, not copied, so this object, the
    ''' kernel and every caller of the matching properties share the same array instances.
    ''' </summary>
    Private m_Kr_x() As Double
    Private m_Kr_y() As Double
    Private m_MRd_x As Double
    Private m_MRd_y As Double
    Private m_PsiX() As Double
    Private m_PsiY() As Double
    Private m_MSd_x() As Double
    Private m_MSd_y() As Double
    Private m_VRd_c() As Double
    Private m_VRdc_x() As Double
    Private m_VRdc_y() As Double
    Private m_kr_VRd_max As Double
    Private m_kr_VRdc_out As Double
    Private m_kr_VRdc As Double

    ''' <summary>
    ''' The dynamic-load values are plain doubles with no unit attached and are returned as stored;
    ''' only the two dynamic forces further down carry units.
    ''' </summary>
    Private m_dynUCritValue1 As Double = 0.0R
    Private m_dynUCritValue2 As Double = 0.0R
    Private m_dynUaValue1 As Double = 0.0R
    Private m_dynUaValue2 As Double = 0.0R
    Private m_betaDynRed As Double = 0.0R
    Private m_vRdSydyn As Pointload = Nothing
    Private m_maxVEddynBetaDynFactor As Pointload = Nothing
    Private m_IsDynamicsCalculated As Boolean
    ''' <summary>
    ''' The l_bar lengths are stored in millimetres once the constructor runs; the start values only
    ''' matter before that.
    ''' </summary>
    Private m_l_bar_x As Linear = Linear.Create(0.0R, Linear.cm)
    Private m_l_bar_y As Linear = Linear.Create(0.0R, Linear.cm)
    Private m_l_bar_x_Slablength As Linear = Linear.Create(0.0R, Linear.cm)
    Private m_l_bar_y_Slablength As Linear = Linear.Create(0.0R, Linear.cm)
    ''' <summary>
    ''' Format templates whose {0} placeholder is filled with the matching length and unit symbol
    ''' when the l_bar..._Formula properties are read.
    ''' </summary>
    Private m_l_bar_x_Formula As String
    Private m_l_bar_y_Formula As String
    Private m_l_bar_x_Slablength_Formula As String
    Private m_l_bar_y_Slablength_Formula As String
    Private m_dA As Double
    Private m_IsDynamicDecisive As Boolean
    Private m_IsOnlySteelContributing As Boolean

    Private m_IsMinimumReinforcement As Boolean


    Public Sub New(serviceContainer As IApplicationService,
                   kernel As ISIA2622013Result(Of PerimeterType))
        ' The same kernel object is passed for all three base-constructor arguments, so the base
        ' class reads its shared result data from that same source.
        MyBase.New(serviceContainer, kernel, kernel, kernel)

        ' m_ErrorID is not declared in this class, so it is the inherited field the base class
        ' uses for the error state; it is taken from the kernel before anything else is copied.
        m_ErrorID = kernel.ErrorID

        ' Each perimeter wrapper receives the same service container as this result, so both
        ' convert values with the same application services.
        m_innerPerimeterResult = New InnerPerimeterResultSIA2622013(serviceContainer, kernel.InnerPerimeter)
        m_outerPerimeterResult = New OuterPerimeterResultSIA2622013(serviceContainer, kernel.OuterPerimeter)
        m_perimeterType = kernel.PerimeterType
        m_SteelShearHead = kernel.SteelShearHead

        ' dui and dua go through the private setters, which store the kernel's numbers as
        ' millimetres.
        dui = kernel.dui
        dua = kernel.dua
        m_asNecessary = kernel.AsNecessary
        m_widthSteelShearHead = kernel.WidthSteelShearHead
        m_cSSH = kernel.CSSH
        m_HDBArt = kernel.HDBArt
        ' Every VRdc entry is read as newtons; if the kernel returns Nothing instead of an array,
        ' LINQ Select throws ArgumentNullException and the result cannot be built.
        m_vRdc = kernel.VRdc.Select(Function(v) Pointload.Create(v, Pointload.N)).ToArray()
        m_Vds = Pointload.Create(kernel.Vds, Pointload.N)
        ' Bs, bsx and bsy come from the kernel in millimetres; for example a kernel Bs of 250
        ' becomes a 250 mm Linear, which Bs later reports as 25 when MainLinearUnit is
        ' centimetres.
        m_bs = Linear.Create(kernel.Bs, Linear.mm)
        m_bsx = Linear.Create(kernel.bsx, Linear.mm)
        m_bsy = Linear.Create(kernel.bsy, Linear.mm)

        m_rsX = Linear.Create(kernel.RsX, Linear.mm)
        m_rsY = Linear.Create(kernel.RsY, Linear.mm)
        ' The kernel's AsErf is read as mm², so 1130 becomes 11.3 if AsSurfaceUnit is cm².
        m_asErf = Surface.Create(kernel.AsErf, Surface.mm2)
        ' Both steel stresses are read in N/mm² and are also reported in N/mm², whatever the
        ' display units are.
        m_fsd = Distributedload.Create(kernel.Fsd, Distributedload.N_mm2)
        m_fsdHdb = Distributedload.Create(kernel.FsdSolrito, Distributedload.N_mm2)
        ' L and Lu are copied as bare doubles with no unit, so their getters return the kernel's
        ' numbers unchanged.
        m_l = kernel.L
        m_lu = kernel.Lu

        ' The four delta forces are read as newtons; the _a pair is held apart from the plain pair
        ' and each has its own getter.
        m_deltaVEdSlab = Pointload.Create(kernel.deltaVEdSlab, Pointload.N)
        m_deltaVEdSigma0_qD = Pointload.Create(kernel.deltaVEdSigma0_qD, Pointload.N)

        m_deltaVEdSlab_a = Pointload.Create(kernel.deltaVEdSlab_a, Pointload.N)
        m_deltaVEdSigma0_qD_a = Pointload.Create(kernel.deltaVEdSigma0_qD_a, Pointload.N)

        m_taucd = kernel.TauCd
        ' VRdSy is the only force here read in kilonewtons: a kernel value of 850 becomes 850 kN,
        ' so VRdSy returns 850000 when PointloadUnit is newtons. m_vRdSy is not declared in this
        ' class and so comes from the base class.
        m_vRdSy = Pointload.Create(kernel.VRdSy, Pointload.kN)

        m_VRdc_max_Formula = kernel.VRdc_max_Formula
        m_VRds_Formula = kernel.VRds_Formula

        ' Vd_Minus_deltaVd and its _a variant are read as newtons, like the delta forces above.
        m_Vd_Minus_deltaVd = Pointload.Create(kernel.Vd_Minus_deltaVd, Pointload.N)
        m_Vd_Minus_deltaVd_a = Pointload.Create(kernel.Vd_Minus_deltaVd_a, Pointload.N)

        ' Results for the Asres check: area in mm², length in mm, forces in N; kBeta and the flag
        ' stay plain.
        m_Asres = Surface.Create(kernel.Asres, Surface.mm2)
        m_uintres = Linear.Create(kernel.Uintres, Linear.mm)
        m_Vdres = Pointload.Create(kernel.Vdres, Pointload.N)
        m_maxVRdres = Pointload.Create(kernel.maxVRdres, Pointload.N)
        m_k_Beta = kernel.kBeta
        m_IsAsres_necessary = kernel.IsAsres_necessary
        m_IsReinforcementInsteadSecuring = kernel.IsReinforcementInsteadSecuring
        m_dv = Linear.Create(kernel.Dv, Linear.mm)

        m_Psi_X = kernel.Psi_x
        m_Psi_Y = kernel.Psi_y

        ' The kernel's VRdc_Vd goes into m_Vdc_Vd, which the VRdc_Vd property converts from
        ' newtons.
        m_Vdc_Vd = Pointload.Create(kernel.VRdc_Vd, Pointload.N)
        m_IsUaRequired = kernel.IsUaRequired
        m_IsReinforcementToEnsureTheDeformationCapacity = kernel.IsReinforcementToEnsureTheDeformationCapacity
        ' The kernel's IsVdsLEVdDiv2 flag is stored in m_IsVRdcLEVdDiv2 and read back through
        ' IsVdsLEVdDiv2, so the two names refer to one value.
        m_IsVRdcLEVdDiv2 = kernel.IsVdsLEVdDiv2
        m_SigmaSd = Distributedload.Create(kernel.SigmaSd, Distributedload.N_mm2)
        ' Array references are assigned directly, so a Nothing array from the kernel stays Nothing
        ' here and the matching property returns Nothing.
        m_Kr_x = kernel.Kr_x
        m_Kr_y = kernel.Kr_y
        m_MRd_x = kernel.MRd_x
        m_MRd_y = kernel.MRd_y
        m_PsiX = kernel.PsiX
        m_PsiY = kernel.PsiY
        m_MSd_x = kernel.MSd_x
        m_MSd_y = kernel.MSd_y
        m_VRd_c = kernel.VRd_c
        m_VRdc_x = kernel.VRdc_x
        m_VRdc_y = kernel.VRdc_y
        m_kr_VRd_max = kernel.kr_VRd_max
        m_kr_VRdc = kernel.kr_VRdc
        m_kr_VRdc_out = kernel.kr_VRdc_out

        ' Dynamic values are copied even when IsDynamicsCalculated is False; that flag is stored
        ' but not checked by any getter here.
        m_dynUCritValue1 = kernel.DynUCritValue1
        m_dynUCritValue2 = kernel.DynUCritValue2
        m_dynUaValue1 = kernel.DynUaValue1
        m_dynUaValue2 = kernel.DynUaValue2
        m_betaDynRed = kernel.BetaDynRed
        ' The two dynamic forces are read as newtons, unlike VRdSy, which is read in kilonewtons.
        m_vRdSydyn = Pointload.Create(kernel.VRdsydyn, Pointload.N)
        m_maxVEddynBetaDynFactor = Pointload.Create(kernel.maxVEddynBetaDynFactor, Pointload.N)
        m_IsDynamicsCalculated = kernel.IsDynamicsCalculated

        ' l_bar lengths come in millimetres; their formula templates are stored unfilled and
        ' filled only on read.
        m_l_bar_x = Linear.Create(kernel.l_bar_x, Linear.mm)
        m_l_bar_y = Linear.Create(kernel.l_bar_y, Linear.mm)
        m_l_bar_x_Formula = kernel.l_bar_x_Formula
        m_l_bar_y_Formula = kernel.l_bar_y_Formula
        m_l_bar_x_Slablength = Linear.Create(kernel.l_bar_x_Slablength, Linear.mm)
        m_l_bar_y_Slablength = Linear.Create(kernel.l_bar_y_Slablength, Linear.mm)
        m_l_bar_x_Slablength_Formula = kernel.l_bar_x_Slablength_Formula
        m_l_bar_y_Slablength_Formula = kernel.l_bar_y_Slablength_Formula
        ' dA and the following flags are copied as they are, with no unit conversion.
        m_dA = kernel.dA
        m_IsOnlySteelContributing = kernel.IsOnlySteelContributing
        m_IsDynamicDecisive = kernel.IsDynamicDecisive
        m_IsMinimumReinforcement = kernel.IsMinimumReinforcement

    End Sub

    Public ReadOnly Property IsUaRequired As Boolean Implements ISIA2622013Result(Of PerimeterType).IsUaRequired
        Get
            Return m_IsUaRequired
        End Get
    End Property

    Public ReadOnly Property InnerPerimeter() As IInnerPerimeterResultSIA2622013(Of PerimeterType) Implements ISIA2622013Result(Of PerimeterType).InnerPerimeter
        Get
            Return m_innerPerimeterResult
        End Get
    End Property

    Public ReadOnly Property OuterPerimeter() As IOuterPerimeterResultSIA2622013(Of PerimeterType) Implements ISIA2622013Result(Of PerimeterType).OuterPerimeter
        Get
            Return m_outerPerimeterResult
        End Get
    End Property

    Public ReadOnly Property PerimeterType As PerimeterType Implements ISIA2622013Result(Of PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    ''' <summary>
    ''' One getter serves two interface members, so WidthSteelShearHead and
    ''' ISteelShearHeadResults.WithSteelShearHead always return the same flag.
    ''' </summary>
    Public ReadOnly Property WidthSteelShearHead As Boolean Implements ISIA2622013Result(Of PerimeterType).WidthSteelShearHead, ISteelShearHeadResults.WithSteelShearHead
        Get
            Return m_widthSteelShearHead
        End Get
    End Property

    Public ReadOnly Property AsNecessary As Boolean Implements ISIA2622013Result(Of PerimeterType).AsNecessary
        Get
            Return m_asNecessary
        End Get
    End Property

    Public ReadOnly Property HDBArt As HDBArt Implements ISIA2622013Result(Of PerimeterType).HDBArt
        Get
            Return m_HDBArt
        End Get
    End Property

    ''' <summary>
    ''' Returns the kernel's steel shear head properties object itself, not a copy, as assigned in
    ''' the constructor.
    ''' </summary>
    Public ReadOnly Property SteelShearHead As ISSHProperties Implements ISteelShearHeadResults.SteelShearHead
        Get
            Return m_SteelShearHead
        End Get
    End Property

    Public ReadOnly Property VRdc As Double() Implements ISIA2622013Result(Of PerimeterType).VRdc
        Get
            ' Builds a new Double array on every read, each entry converted from the stored
            ' newtons into PointloadUnit, so changing the returned array does not change this
            ' result.
            Return m_vRdc.Select(Function(d As Pointload) d.Value(PointloadUnit)).ToArray()
        End Get
    End Property

    Public ReadOnly Property Vds As Double Implements ISIA2622013Result(Of PerimeterType).Vds
        Get
            ' Converted on each read; with 120000 N stored and PointloadUnit set to kN this
            ' returns 120.
            Return m_Vds.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property Bs As Double Implements ISIA2622013Result(Of PerimeterType).Bs
        Get
            ' The three widths and the two Rs lengths are all reported in MainLinearUnit and not
            ' in a fixed unit.
            Return m_bs.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property bsx As Double Implements ISIA2622013Result(Of PerimeterType).bsx
        Get
            Return m_bsx.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property bsy As Double Implements ISIA2622013Result(Of PerimeterType).bsy
        Get
            Return m_bsy.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property RsX As Double Implements ISIA2622013Result(Of PerimeterType).RsX
        Get
            Return m_rsX.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property RsY As Double Implements ISIA2622013Result(Of PerimeterType).RsY
        Get
            Return m_rsY.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property AsErf As Double Implements ISIA2622013Result(Of PerimeterType).AsErf
        Get
            ' Reported in AsSurfaceUnit, a separate unit from the one used for lengths.
            Return m_asErf.Value(AsSurfaceUnit)
        End Get
    End Property

    Public ReadOnly Property Fsd As Double Implements ISIA2622013Result(Of PerimeterType).Fsd
        Get
            ' Always returned in N/mm², so a change of display units does not change this value.
            Return m_fsd.Value(Distributedload.N_mm2)
        End Get
    End Property

    Public ReadOnly Property FsdHdb As Double Implements ISIA2622013Result(Of PerimeterType).FsdSolrito
        Get
            ' Implements the interface's FsdSolrito member from the field filled with
            ' kernel.FsdSolrito.
            Return m_fsdHdb.Value(Distributedload.N_mm2)
        End Get
    End Property

    Public ReadOnly Property CSSH As Double Implements ISIA2622013Result(Of PerimeterType).CSSH
        Get
            ' Returned exactly as the kernel supplied it; no unit is attached.
            Return m_cSSH
        End Get
    End Property

    Public ReadOnly Property L As Double Implements ISIA2622013Result(Of PerimeterType).L
        Get
            Return m_l
        End Get
    End Property

    Public ReadOnly Property Lu As Double Implements ISIA2622013Result(Of PerimeterType).Lu
        Get
            Return m_lu
        End Get
    End Property

    Public ReadOnly Property deltaVEdSigma0_qD As Double Implements ISIA2622013Result(Of PerimeterType).deltaVEdSigma0_qD
        Get
            Return m_deltaVEdSigma0_qD.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property deltaVEdSlab As Double Implements ISIA2622013Result(Of PerimeterType).deltaVEdSlab
        Get
            Return m_deltaVEdSlab.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property deltaVEdSigma0_qD_a As Double Implements ISIA2622013Result(Of PerimeterType).deltaVEdSigma0_qD_a
        Get
            Return m_deltaVEdSigma0_qD_a.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property deltaVEdSlab_a As Double Implements ISIA2622013Result(Of PerimeterType).deltaVEdSlab_a
        Get
            Return m_deltaVEdSlab_a.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property TauCd As Double Implements ISIA2622013Result(Of PerimeterType).TauCd
        Get
            Return m_taucd
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base class property; the stored kilonewton value is converted to PointloadUnit
    ''' on each read.
    ''' </summary>
    Public Overrides ReadOnly Property VRdSy As Double
        Get
            Return m_vRdSy.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdc_max_Formula As String Implements ISIA2622013Result(Of PerimeterType).VRdc_max_Formula
        Get
            Return m_VRdc_max_Formula
        End Get
    End Property

    Public ReadOnly Property VRds_Formula As String Implements ISIA2622013Result(Of PerimeterType).VRds_Formula
        Get
            Return m_VRds_Formula
        End Get
    End Property

    Public ReadOnly Property Dv As Double Implements ISIA2622013Result(Of PerimeterType).Dv
        Get
            ' Converted from the millimetres set in the constructor into MainLinearUnit.
            Return m_dv.Value(MainLinearUnit)
        End Get
    End Property


    Public ReadOnly Property Vd_Minus_deltaVd As Double Implements ISIA2622013Result(Of PerimeterType).Vd_Minus_deltaVd
        Get
            Return m_Vd_Minus_deltaVd.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property Vd_Minus_deltaVd_a As Double Implements ISIA2622013Result(Of PerimeterType).Vd_Minus_deltaVd_a
        Get
            Return m_Vd_Minus_deltaVd_a.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property IsReinforcementToEnsureTheDeformationCapacity As Boolean Implements ISIA2622013Result(Of PerimeterType).IsReinforcementToEnsureTheDeformationCapacity
        Get
            Return m_IsReinforcementToEnsureTheDeformationCapacity
        End Get
    End Property

    ''' <summary>
    ''' Public getter with a private setter: only this class can change dui, and the constructor is
    ''' the only place it does.
    ''' </summary>
    Public Property dui As Double Implements ISIA2622013Result(Of PerimeterType).dui
        Get
            Return m_dui.Value(MainLinearUnit)
        End Get
        Private Set(ByVal Value As Double)
            ' Stores the number as millimetres, so the getter's MainLinearUnit result scales with
            ' the display unit: 180 becomes 18 in centimetres.
            m_dui = Linear.Create(Value, Linear.mm)
        End Set
    End Property

    Public Property dua As Double Implements ISIA2622013Result(Of PerimeterType).dua
        Get
            Return m_dua.Value(MainLinearUnit)
        End Get
        Private Set(ByVal Value As Double)
            ' Same rule as dui: the value is stored in millimetres and converted on each read.
            m_dua = Linear.Create(Value, Linear.mm)
        End Set
    End Property

    Public ReadOnly Property Asres As Double Implements ISIA2622013Result(Of PerimeterType).Asres
        Get
            ' Converted from mm² into AsSurfaceUnit, like AsErf.
            Return m_Asres.Value(AsSurfaceUnit)
        End Get
    End Property

    Public ReadOnly Property maxVRdres As Double Implements ISIA2622013Result(Of PerimeterType).maxVRdres
        Get
            Return m_maxVRdres.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property Uintres As Double Implements ISIA2622013Result(Of PerimeterType).Uintres
        Get
            Return m_uintres.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Vdres As Double Implements ISIA2622013Result(Of PerimeterType).Vdres
        Get
            ' Converted from the newtons read in the constructor.
            Return m_Vdres.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property kBeta As Double Implements ISIA2622013Result(Of PerimeterType).kBeta
        Get
            Return m_k_Beta
        End Get
    End Property

    Public ReadOnly Property IsAsres_necessary As Boolean Implements ISIA2622013Result(Of PerimeterType).IsAsres_necessary
        Get
            Return m_IsAsres_necessary
        End Get
    End Property

    Public ReadOnly Property Psi_x As Double Implements ISIA2622013Result(Of PerimeterType).Psi_x
        Get
            Return m_Psi_X
        End Get
    End Property

    Public ReadOnly Property Psi_y As Double Implements ISIA2622013Result(Of PerimeterType).Psi_y
        Get
            Return m_Psi_Y
        End Get
    End Property

    Public ReadOnly Property VRdc_Vd As Double Implements ISIA2622013Result(Of PerimeterType).VRdc_Vd
        Get
            ' Reads m_Vdc_Vd, which holds the kernel's VRdc_Vd in newtons.
            Return m_Vdc_Vd.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property IsReinforcementInsteadSecuring As Boolean Implements ISIA2622013Result(Of PerimeterType).IsReinforcementInsteadSecuring
        Get
            Return m_IsReinforcementInsteadSecuring
        End Get
    End Property

    Public ReadOnly Property IsVdsLEVdDiv2 As Boolean Implements ISIA2622013Result(Of PerimeterType).IsVdsLEVdDiv2
        Get
            ' Returns the flag filled from the kernel's IsVdsLEVdDiv2.
            Return m_IsVRdcLEVdDiv2
        End Get
    End Property

    Public ReadOnly Property SigmaSd As Double Implements ISIA2622013Result(Of PerimeterType).SigmaSd
        Get
            ' Always reported in N/mm², like Fsd.
            Return m_SigmaSd.Value(Distributedload.N_mm2)
        End Get
    End Property

    Public ReadOnly Property Kr_x As Double() Implements ISIA2622013Result(Of PerimeterType).Kr_x
        Get
            ' Returns the stored array reference itself; changing an element through this getter
            ' also changes the kernel's array.
            Return m_Kr_x
        End Get
    End Property

    Public ReadOnly Property Kr_y As Double() Implements ISIA2622013Result(Of PerimeterType).Kr_y
        Get
            Return m_Kr_y
        End Get
    End Property

    Public ReadOnly Property MRd_x As Double Implements ISIA2622013Result(Of PerimeterType).MRd_x
        Get
            Return m_MRd_x
        End Get
    End Property

    Public ReadOnly Property MRd_y As Double Implements ISIA2622013Result(Of PerimeterType).MRd_y
        Get
            Return m_MRd_y
        End Get
    End Property

    Public ReadOnly Property PsiX As Double() Implements ISIA2622013Result(Of PerimeterType).PsiX
        Get
            Return m_PsiX
        End Get
    End Property

    Public ReadOnly Property MSd_x As Double() Implements ISIA2622013Result(Of PerimeterType).MSd_x
        Get
            Return m_MSd_x
        End Get
    End Property

    Public ReadOnly Property MSd_y As Double() Implements ISIA2622013Result(Of PerimeterType).MSd_y
        Get
            Return m_MSd_y
        End Get
    End Property

    Public ReadOnly Property PsiY As Double() Implements ISIA2622013Result(Of PerimeterType).PsiY
        Get
            Return m_PsiY
        End Get
    End Property

    ''' <summary>
    ''' The VRd_c, VRdc_x and VRdc_y arrays are plain doubles shared by reference, unlike VRdc,
    ''' which is rebuilt and unit-converted on each read.
    ''' </summary>
    Public ReadOnly Property VRd_c As Double() Implements ISIA2622013Result(Of PerimeterType).VRd_c
        Get
            Return m_VRd_c
        End Get
    End Property

    Public ReadOnly Property VRdc_x As Double() Implements ISIA2622013Result(Of PerimeterType).VRdc_x
        Get
            Return m_VRdc_x
        End Get
    End Property

    Public ReadOnly Property VRdc_y As Double() Implements ISIA2622013Result(Of PerimeterType).VRdc_y
        Get
            Return m_VRdc_y
        End Get
    End Property

    Public ReadOnly Property kr_VRd_max As Double Implements ISIA2622013Result(Of PerimeterType).kr_VRd_max
        Get
            Return m_kr_VRd_max
        End Get
    End Property

    Public ReadOnly Property kr_VRdc As Double Implements ISIA2622013Result(Of PerimeterType).kr_VRdc
        Get
            Return m_kr_VRdc
        End Get
    End Property

    Public ReadOnly Property kr_VRdc_out As Double Implements ISIA2622013Result(Of PerimeterType).kr_VRdc_out
        Get
            Return m_kr_VRdc_out
        End Get
    End Property

    Public ReadOnly Property dA As Double Implements ISIA2622013Result(Of PerimeterType).dA
        Get
            Return m_dA
        End Get
    End Property

    Public ReadOnly Property IsDynamicDecisive As Boolean Implements ISIA2622013Result(Of PerimeterType).IsDynamicDecisive
        Get
            Return m_IsDynamicDecisive
        End Get
    End Property

    Public ReadOnly Property IsOnlySteelContributing As Boolean Implements ISIA2622013Result(Of PerimeterType).IsOnlySteelContributing
        Get
            Return m_IsOnlySteelContributing
        End Get
    End Property

    Public ReadOnly Property IsMinimumReinforcement As Boolean Implements ISIA2622013Result(Of PerimeterType).IsMinimumReinforcement
        Get
            Return m_IsMinimumReinforcement
        End Get
    End Property


    Public ReadOnly Property BetaDynRed As Double Implements ISIA2622013Result(Of PerimeterType).BetaDynRed
        Get
            Return m_betaDynRed
        End Get
    End Property


    Public ReadOnly Property DynUaValue1 As Double Implements ISIA2622013Result(Of PerimeterType).DynUaValue1
        Get
            Return m_dynUaValue1
        End Get
    End Property

    Public ReadOnly Property DynUaValue2 As Double Implements ISIA2622013Result(Of PerimeterType).DynUaValue2
        Get
            Return m_dynUaValue2
        End Get
    End Property

    Public ReadOnly Property DynUCritValue1 As Double Implements ISIA2622013Result(Of PerimeterType).DynUCritValue1
        Get
            Return m_dynUCritValue1
        End Get
    End Property

    Public ReadOnly Property DynUCritValue2 As Double Implements ISIA2622013Result(Of PerimeterType).DynUCritValue2
        Get
            Return m_dynUCritValue2
        End Get
    End Property

    Public ReadOnly Property maxVEddynBetaDynFactor As Double Implements ISIA2622013Result(Of PerimeterType).maxVEddynBetaDynFactor
        Get
            ' Converted from newtons into PointloadUnit on each read.
            Return m_maxVEddynBetaDynFactor.Value(PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdsydyn As Double Implements ISIA2622013Result(Of PerimeterType).VRdsydyn
        Get
            Return m_vRdSydyn.Value(PointloadUnit)
        End Get
    End Property


    Public ReadOnly Property IsDynamicsCalculated As Boolean Implements ISIA2622013Result(Of PerimeterType).IsDynamicsCalculated
        Get
            ' Stored flag only; the dynamic properties return their values whether it is True or
            ' False.
            Return m_IsDynamicsCalculated
        End Get
    End Property


    Public ReadOnly Property l_bar_x As Double Implements ISIA2622013Result(Of PerimeterType).l_bar_x
        Get
            Return m_l_bar_x.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property l_bar_x_Formula As String Implements ISIA2622013Result(Of PerimeterType).l_bar_x_Formula
        Get
            ' Fills {0} in the stored template with l_bar_x in MainLinearUnit, formatted with that
            ' unit's format string and followed by a space and its symbol; with a template "l =
            ' {0}" and 120 cm this gives "l = 120 cm". A Nothing template makes String.Format
            ' throw ArgumentNullException.
            Return String.Format(m_l_bar_x_Formula, l_bar_x.ToString(MeasurementService.Format(MainLinearUnit)) + " " + MainLinearUnit.Symbol)

        End Get
    End Property

    Public ReadOnly Property l_bar_y As Double Implements ISIA2622013Result(Of PerimeterType).l_bar_y
        Get
            Return m_l_bar_y.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property l_bar_y_Formula As String Implements ISIA2622013Result(Of PerimeterType).l_bar_y_Formula
        Get
            ' Same filling as l_bar_x_Formula, using l_bar_y and its own template.
            Return String.Format(m_l_bar_y_Formula, l_bar_y.ToString(MeasurementService.Format(MainLinearUnit)) + " " + MainLinearUnit.Symbol)

        End Get
    End Property

    Public ReadOnly Property l_bar_x_Slablength As Double Implements ISIA2622013Result(Of PerimeterType).l_bar_x_Slablength
        Get
            Return m_l_bar_x_Slablength.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property l_bar_y_Slablength As Double Implements ISIA2622013Result(Of PerimeterType).l_bar_y_Slablength
        Get
            Return m_l_bar_y_Slablength.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property l_bar_x_Slablength_Formula As String Implements ISIA2622013Result(Of PerimeterType).l_bar_x_Slablength_Formula
        Get
            ' Inserts l_bar_x_Slablength in MainLinearUnit with its unit symbol into the stored
            ' slab-length template at {0}.
            Return String.Format(m_l_bar_x_Slablength_Formula, l_bar_x_Slablength.ToString(MeasurementService.Format(MainLinearUnit)) + " " + MainLinearUnit.Symbol)
        End Get
    End Property

    Public ReadOnly Property l_bar_y_Slablength_Formula As String Implements ISIA2622013Result(Of PerimeterType).l_bar_y_Slablength_Formula
        Get
            ' Same as the x slab-length formula, but for the y direction; text follows the display
            ' unit current at the time of the call.
            Return String.Format(m_l_bar_y_Slablength_Formula, l_bar_y_Slablength.ToString(MeasurementService.Format(MainLinearUnit)) + " " + MainLinearUnit.Symbol)
        End Get
    End Property

End Class
