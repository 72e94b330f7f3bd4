' Wraps a finished ETA calculation kernel result in a read-only object whose measured values
' follow the application's chosen display units. The constructor reads the kernel once. Lengths
' arrive in mm, forces in N, distributed loads in N/mm2 and areas in mm2, and each is stored as a
' unit-aware measurement. Ratios, flags, enums and formula templates are stored as given. Nested
' data (inner and outer perimeter, bond proofs, detailing proposals for inclined bars) is wrapped
' in its own result objects. Getters convert on every read through MeasurementService, so a change
' of display unit changes the returned numbers without rebuilding the object.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

''' <summary>
''' ***************************************************************************************************************************************************************************
''' **********************************************************************     ETA    *****************************************************************************************
''' ***************************************************************************************************************************************************************************
''' </summary>
Public Class ETACalculationResult
    Inherits CalculationDefaultResultBase
    Implements IETAResult(Of PerimeterType, QdynBasis)

    ''' <summary>
    ''' Builds the whole result from one kernel object; after this constructor runs, no member of
    ''' this class changes any field again.
    ''' </summary>
    Sub New(ByVal serviceContainer As IApplicationService, ByVal kernel As IETAResult(Of PerimeterType, QdynBasis))
        ' The same kernel instance is passed for all three base parameters, so it must satisfy
        ' each parameter type the base constructor expects.
        MyBase.New(serviceContainer, kernel, kernel, kernel)

        'all measurements nullify!
        m_VEdDivAF = Nothing
        ' Measurement fields set to Nothing here are all reassigned from the kernel further down,
        ' so no getter that reads them meets Nothing after construction.
        m_d_crit = Nothing
        m_u0_VRdmax = Nothing
        m_VRdmax_u0 = Nothing
        ' These zero-cm placeholders are replaced by new measurements built from the kernel's mm
        ' values further down; only the interim state differs.
        m_l_bar_x = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
        m_l_bar_y = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
        m_l_bar_x_Slablength = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
        m_l_bar_y_Slablength = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)

        ' Plain doubles without units; the kernel's values overwrite these zeros later in the
        ' constructor.
        m_dynUCritValue1 = 0.0
        m_dynUCritValue2 = 0.0
        m_dynUaValue1 = 0.0
        m_dynUaValue2 = 0.0

        m_betaDynRed = 0.0
        m_vRdSydyn = Nothing
        m_maxVEddynBetaDynFactor = Nothing

        ' Stays False only until the steel shear head block below copies the kernel's flag.
        m_withSteelShearHead = False
        m_SteelShearHead = Nothing

        ' These measurements are created empty because later steps write into them through the
        ' Value setter in mm instead of replacing them, so they must exist before those writes or
        ' the setter would be called on Nothing.
        m_c_DURA = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create
        m_r_out_req = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create
        m_r_out_prov = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create
        m_a_crit_Distance_Column_u1 = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create
        m_Asw_bu_bars_req = MeasurementBase(Of Surface, MeasurementUnit(Of Surface)).Create
        m_VRd_HDS = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create

        m_lbu1 = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create


        ' CType throws InvalidCastException if the kernel does not also implement
        ' ICalculationErrorResult, so the kernel must implement both interfaces.
        m_ErrorID = CType(kernel, ICalculationErrorResult).ErrorID

        'sub Results
        m_innerPerimeterResult = New InnerPerimeterResultETA(serviceContainer, kernel.InnerPerimeter)
        ' Each perimeter wrapper gets the same service container, so its measurements convert with
        ' the same units as this object.
        m_outerPerimeterResult = New OuterPerimeterResultETA(serviceContainer, kernel.OuterPerimeter)
        ' Kept next to the perimeter wrappers because it is the type parameter of both perimeter
        ' interfaces.
        m_perimeterType = kernel.PerimeterType

        ' Built from the service container alone; no value is taken from the kernel for the load
        ' increase result.
        m_loadIncreaseResult = New LoadIncreaseResultETA(serviceContainer)

        ' Both forces arrive in N and are read back in the current point load unit.
        m_VEd_BetaFak_VRdsy = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VEd_BetaFak_VRdsy, Pointload.N)
        m_VRdsyAddDeltaVEd = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdSyAddDeltaVEd, Pointload.N)

        ' These go through the private write-only setters, which replace the 0 cm field defaults
        ' with measurements in mm.
        dui_mm = kernel.dui
        dua_mm = kernel.dua


        'Bondproof
        m_BoundProofIsSuccess = kernel.BoundProofIsSuccess
        ' A new list is built each time; an empty kernel list gives an empty list, and each kernel
        ' entry becomes one wrapped bond proof result in the same order.
        m_boundProofList = New List(Of IBondProofValues)
        For Each bondValue In kernel.BoundProofList
            m_boundProofList.Add(New HDBDIN10451BondProofCalculationResult(serviceContainer, bondValue))
        Next

        'ETA
        m_IsUaRequired = kernel.IsUaRequired

        ' Arrives in N/mm2; the getter converts to the current distributed load unit.
        m_VEdDivAF = MeasurementBase(Of Distributedload, MeasurementUnit(Of Distributedload)).Create(kernel.VEdDivAF, Distributedload.N_mm2)

        m_d_crit = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.d_crit, Linear.mm)
        m_u0_VRdmax = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.u0_VRdmax, Linear.mm)
        m_VRdmax_u0 = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdmax_u0, Pointload.N)
        m_ShearSlenderness = kernel.ShearSlenderness
        ' Stored and returned as given, with no value substituted, unlike the l_bar formulas whose
        ' getters fill in the converted length.
        m_VRdmax_u0_Formula = kernel.VRdmax_u0_Formula

        m_l_bar_x = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.l_bar_x, Linear.mm)
        m_l_bar_y = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.l_bar_y, Linear.mm)

        ' Format templates; the getters insert the current length with its unit symbol at
        ' placeholder {0}.
        m_l_bar_x_Formula = kernel.l_bar_x_Formula
        m_l_bar_y_Formula = kernel.l_bar_y_Formula

        m_l_bar_x_Slablength = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.l_bar_x_Slablength, Linear.mm)
        m_l_bar_y_Slablength = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.l_bar_y_Slablength, Linear.mm)
        m_l_bar_x_Slablength_Formula = kernel.l_bar_x_Slablength_Formula
        m_l_bar_y_Slablength_Formula = kernel.l_bar_y_Slablength_Formula


        ' Reinforcement ratios are dimensionless and are stored and returned without conversion.
        m_minRohDIN4149 = kernel.minRohDIN4149
        m_vorhRohDIN4149 = kernel.vorhRohDIN4149
        m_MinRho_NA9_3_1_1 = kernel.MinRho_NA9_3_1_1

        m_dynUCritValue1 = kernel.DynUCritValue1
        m_dynUCritValue2 = kernel.DynUCritValue2
        m_dynUaValue1 = kernel.DynUaValue1
        m_dynUaValue2 = kernel.DynUaValue2

        ' BaseDyn and DecisiveReinforcement keep the kernel's enum values; only VRdsydyn and
        ' maxVEddynBetaDynFactor among the dynamic values are unit-aware, in N.
        m_baseDyn = kernel.BaseDyn
        m_betaDynRed = kernel.BetaDynRed
        m_vRdSydyn = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdsydyn, Pointload.N)
        m_maxVEddynBetaDynFactor = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.maxVEddynBetaDynFactor, Pointload.N)
        m_IsDynamicsCalculated = kernel.IsDynamicsCalculated
        m_DecisiveReinforcement = kernel.DecisiveReinforcement

        'HDBArt
        m_HDBArt = kernel.HDBArt

        'Steel Shear Head
        m_withSteelShearHead = kernel.WithSteelShearHead
        m_SteelShearHead = kernel.SteelShearHead

        'Options DURA
        m_c_DURA.Value(Linear.mm) = kernel.c_DURA

        'Bent Up Bars
        m_Alpha_BentUpBars = kernel.Alpha_BentUpBars

        ' Dimensionless factors, returned unchanged.
        m_kpu_sl = kernel.kpu_sl
        m_kpu_fo = kernel.kpu_fo
        m_max_u0_d = kernel.max_u0_d


        ' Written into the empty measurements created at the top of the constructor, in mm and mm2
        ' for the area and N for VRd_HDS.
        m_r_out_req.Value(Linear.mm) = kernel.r_out_req
        m_r_out_prov.Value(Linear.mm) = kernel.r_out_prov
        m_a_crit_Distance_Column_u1.Value(Linear.mm) = kernel.a_crit_Distance_Column_u1
        m_Asw_bu_bars_req.Value(Surface.mm2) = kernel.Asw_bu_bars_req
        m_VRd_HDS.Value(Pointload.N) = kernel.VRd_HDS

        ' Runs only for a non-empty array; an empty one leaves the field Nothing, so the property
        ' returns Nothing rather than an empty array. A kernel array of Nothing would throw here
        ' on Length.
        If kernel.DetailingProposalForInclindedBars.Length > 0 Then
            Dim detailingProposalWithInclindedBars As New List(Of ETADetailingProposalForInclindedBars)
            For Each detailingProposal In kernel.DetailingProposalForInclindedBars
                ' Each proposal gets the shared MeasurementService so its diameter, areas and
                ' minimum distance convert with the same units as this object.
                Dim detailingProposalResult As New ETADetailingProposalForInclindedBars(MeasurementService)
                detailingProposalResult.Asw_bu_bars_prov.Value(Surface.mm2) = detailingProposal.Asw_bu_bars_prov
                detailingProposalResult.Diameter.Value(Linear.mm) = detailingProposal.Diameter
                detailingProposalResult.nsw_bu_total = detailingProposal.nsw_bu_total
                detailingProposalResult.nsw_bu_X = detailingProposal.nsw_bu_X
                detailingProposalResult.nsw_bu_Y = detailingProposal.nsw_bu_Y
                detailingProposalResult.min_D.Value(Linear.mm) = detailingProposal.min_D
                detailingProposalWithInclindedBars.Add(detailingProposalResult)
            Next
            ' Array order matches the kernel's proposal order.
            m_DetailingProposalForInclindedBars = detailingProposalWithInclindedBars.ToArray
        End If


        ' Last measurement written in mm; the getter converts to the main linear unit.
        m_lbu1.Value(Linear.mm) = kernel.lbu1

    End Sub

    Private m_HDBArt As HDBArt
    ReadOnly Property HDBArt As HDBArt Implements IETAResult(Of PerimeterType, QdynBasis).HDBArt
        Get
            Return m_HDBArt
        End Get
    End Property

    Private m_IsUaRequired As Boolean
    ReadOnly Property IsUaRequired As Boolean Implements IETAResult(Of PerimeterType, QdynBasis).IsUaRequired
        Get
            Return m_IsUaRequired
        End Get
    End Property

    Private m_VEd_BetaFak_VRdsy As Pointload
    ''' <summary>
    ''' Example: a kernel value of 250000 N returns 250 when the point load unit is kN.
    ''' </summary>
    ReadOnly Property VEd_BetaFak_VRdsy As Double Implements IETAResult(Of PerimeterType, QdynBasis).VEd_BetaFak_VRdsy
        Get
            Return m_VEd_BetaFak_VRdsy.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    'q_sd1 without fak

    Private m_VEdDivAF As Distributedload
    ''' <summary>
    ''' Example: 0.5 N/mm2 from the kernel reads back as 0.5 if the distributed load unit is N/mm2
    ''' and is converted otherwise.
    ''' </summary>
    ReadOnly Property VEdDivAF As Double Implements IETAResult(Of PerimeterType, QdynBasis).VEdDivAF
        Get
            Return m_VEdDivAF.Value(MeasurementService.DistributedloadUnit)
        End Get
    End Property

    Private m_d_crit As Linear
    ReadOnly Property d_crit As Double Implements IETAResult(Of PerimeterType, QdynBasis).d_crit
        Get
            ' Stored in mm and converted to the main linear unit on every read.
            Return m_d_crit.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Private m_u0_VRdmax As Linear
    ReadOnly Property u0_VRdmax As Double Implements IETAResult(Of PerimeterType, QdynBasis).u0_VRdmax
        Get
            Return m_u0_VRdmax.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Private m_VRdmax_u0 As Pointload
    ReadOnly Property VRdmax_u0 As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRdmax_u0
        Get
            Return m_VRdmax_u0.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Private m_VRdmax_u0_Formula As String
    ReadOnly Property VRdmax_u0_Formula As String Implements IETAResult(Of PerimeterType, QdynBasis).VRdmax_u0_Formula
        Get
            Return m_VRdmax_u0_Formula
        End Get
    End Property
    ''' <summary>
    ''' Dimensionless, stored and returned unchanged.
    ''' </summary>
    Private m_ShearSlenderness As Double
    ReadOnly Property ShearSlenderness As Double Implements IETAResult(Of PerimeterType, QdynBasis).ShearSlenderness
        Get
            Return m_ShearSlenderness
        End Get
    End Property

    Private m_minRohDIN4149 As Double
    ReadOnly Property minRohDIN4149 As Double Implements IETAResult(Of PerimeterType, QdynBasis).minRohDIN4149
        Get
            Return m_minRohDIN4149
        End Get
    End Property
    Private m_vorhRohDIN4149 As Double
    ReadOnly Property vorhRohDIN4149 As Double Implements IETAResult(Of PerimeterType, QdynBasis).vorhRohDIN4149
        Get
            Return m_vorhRohDIN4149
        End Get
    End Property
    ''' <summary>
    ''' The four dynamic perimeter values are plain doubles with no unit conversion.
    ''' </summary>
    Private m_dynUCritValue1 As Double
    ReadOnly Property DynUCritValue1 As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUCritValue1
        Get
            Return m_dynUCritValue1
        End Get
    End Property
    Private m_dynUCritValue2 As Double
    ReadOnly Property DynUCritValue2 As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUCritValue2
        Get
            Return m_dynUCritValue2
        End Get
    End Property
    Private m_dynUaValue1 As Double
    ReadOnly Property DynUaValue1 As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUaValue1
        Get
            Return m_dynUaValue1
        End Get
    End Property
    Private m_dynUaValue2 As Double
    ReadOnly Property DynUaValue2 As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUaValue2
        Get
            Return m_dynUaValue2
        End Get
    End Property
    ''' <summary>
    ''' Holds the concrete wrapper but exposes it only through the inner perimeter interface.
    ''' </summary>
    Private m_innerPerimeterResult As InnerPerimeterResultETA
    ReadOnly Property InnerPerimeter As IInnerPerimeterResultETA(Of PerimeterType) Implements IETAResult(Of PerimeterType, QdynBasis).InnerPerimeter
        Get
            Return m_innerPerimeterResult
        End Get
    End Property

    Private m_outerPerimeterResult As OuterPerimeterResultETA
    ReadOnly Property OuterPerimeter As IOuterPerimeterResultETA(Of PerimeterType) Implements IETAResult(Of PerimeterType, QdynBasis).OuterPerimeter
        Get
            Return m_outerPerimeterResult
        End Get
    End Property

    Private m_perimeterType As PerimeterType
    ReadOnly Property PerimeterType As PerimeterType Implements IETAResult(Of PerimeterType, QdynBasis).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    'Bondproof
    Private m_BoundProofIsSuccess As Boolean
    ''' <summary>
    ''' The getter returns this same list instance, so changes made through the returned IList also
    ''' change this result.
    ''' </summary>
    Private m_boundProofList As List(Of IBondProofValues)


    ReadOnly Property BoundProofIsSuccess As Boolean Implements IETAResult(Of PerimeterType, QdynBasis).BoundProofIsSuccess
        Get
            Return m_BoundProofIsSuccess
        End Get
    End Property

    ReadOnly Property BoundProofList As IList(Of IBondProofValues) Implements IETAResult(Of PerimeterType, QdynBasis).BoundProofList
        Get
            Return m_boundProofList
        End Get
    End Property


    ''' <summary>
    ''' The constructor always replaces this 0 cm default through dui_mm, so the default is only
    ''' seen before that.
    ''' </summary>
    Private m_dui As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
    ''' <summary>
    ''' Implements the opening interface member, in the main linear unit.
    ''' </summary>
    ReadOnly Property dui As Double Implements IOpeningResult.dui
        Get
            Return m_dui.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    ''' <summary>
    ''' Private write-only setter used only by the constructor to take the kernel value in mm.
    ''' </summary>
    Private WriteOnly Property dui_mm As Double
        Set(value As Double)
            m_dui = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
        End Set
    End Property
    Private m_dua As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
    ReadOnly Property dua As Double Implements IOpeningResult.dua
        Get
            Return m_dua.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as dui_mm for the second opening distance.
    ''' </summary>
    Private WriteOnly Property dua_mm As Double
        Set(value As Double)
            m_dua = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
        End Set
    End Property

    Private m_loadIncreaseResult As LoadIncreaseResultETA
    ''' <summary>
    ''' Exposes the wrapper built from the service container alone.
    ''' </summary>
    ReadOnly Property LoadIncreaseResults As IETALoadIncreaseResults Implements IETAResult(Of PerimeterType, QdynBasis).LoadIncreaseResults
        Get
            Return m_loadIncreaseResult
        End Get
    End Property

    Private m_VRdsyAddDeltaVEd As Pointload
    ReadOnly Property VRdSyAddDeltaVEd As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRdSyAddDeltaVEd
        Get
            Return m_VRdsyAddDeltaVEd.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    ''' <summary>
    ''' Converts the stored mm length to the main linear unit, and the formula getter below reuses
    ''' this value.
    ''' </summary>
    ReadOnly Property l_bar_x As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x
        Get
            Return m_l_bar_x.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_l_bar_x As Linear
    Private m_l_bar_x_Formula As String
    ReadOnly Property l_bar_x_Formula As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x_Formula
        Get
            ' Inserts the converted length with the unit's format and symbol into the template.
            ' Example: kernel l_bar_x of 125 mm with cm as main unit gives 12.5, so a template "l
            ' = {0}" yields "l = 12.5 cm", digits per the format. A template without {0} comes
            ' back unchanged.
            Return String.Format(m_l_bar_x_Formula, String.Concat(l_bar_x.ToString(MeasurementService.Format(MeasurementService.MainLinearUnit)), " ", MeasurementService.MainLinearUnit.Symbol))
        End Get
    End Property
    ReadOnly Property l_bar_y As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y
        Get
            Return m_l_bar_y.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_l_bar_y As Linear
    Private m_l_bar_y_Formula As String
    ReadOnly Property l_bar_y_Formula As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y_Formula
        Get
            ' Same substitution as l_bar_x_Formula, using l_bar_y.
            Return String.Format(m_l_bar_y_Formula, String.Concat(l_bar_y.ToString(MeasurementService.Format(MeasurementService.MainLinearUnit)), " ", MeasurementService.MainLinearUnit.Symbol))
        End Get
    End Property
    ''' <summary>
    ''' Kernel enum value, returned unchanged.
    ''' </summary>
    Private m_baseDyn As QdynBasis
    ReadOnly Property BaseDyn As QdynBasis Implements IETAResult(Of PerimeterType, QdynBasis).BaseDyn
        Get
            Return m_baseDyn
        End Get
    End Property
    Private m_betaDynRed As Double
    ReadOnly Property BetaDynRed As Double Implements IETAResult(Of PerimeterType, QdynBasis).BetaDynRed
        Get
            Return m_betaDynRed
        End Get
    End Property
    ''' <summary>
    ''' Stored in N and converted to the current point load unit.
    ''' </summary>
    Private m_vRdSydyn As Pointload
    ReadOnly Property VRdsydyn As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRdsydyn
        Get
            Return m_vRdSydyn.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    Private m_maxVEddynBetaDynFactor As Pointload
    ReadOnly Property maxVEddynBetaDynFactor As Double Implements IETAResult(Of PerimeterType, QdynBasis).maxVEddynBetaDynFactor
        Get
            Return m_maxVEddynBetaDynFactor.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    ''' <summary>
    ''' Converted like l_bar_x and reused by the slab length formula getter below.
    ''' </summary>
    ReadOnly Property l_bar_x_Slablength As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x_Slablength
        Get
            Return m_l_bar_x_Slablength.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_l_bar_x_Slablength As Linear
    Private m_l_bar_x_Slablength_Formula As String
    ReadOnly Property l_bar_x_Slablength_Formula As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x_Slablength_Formula
        Get
            ' Substitutes the converted slab length and unit symbol into the template at {0}, as
            ' in l_bar_x_Formula.
            Return String.Format(m_l_bar_x_Slablength_Formula, String.Concat(l_bar_x_Slablength.ToString(MeasurementService.Format(MeasurementService.MainLinearUnit)), " ", MeasurementService.MainLinearUnit.Symbol))
        End Get
    End Property
    ReadOnly Property l_bar_y_Slablength As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y_Slablength
        Get
            Return m_l_bar_y_Slablength.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_l_bar_y_Slablength As Linear
    Private m_l_bar_y_Slablength_Formula As String
    ReadOnly Property l_bar_y_Slablength_Formula As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y_Slablength_Formula
        Get
            ' Same substitution, using l_bar_y_Slablength.
            Return String.Format(m_l_bar_y_Slablength_Formula, String.Concat(l_bar_y_Slablength.ToString(MeasurementService.Format(MeasurementService.MainLinearUnit)), " ", MeasurementService.MainLinearUnit.Symbol))
        End Get
    End Property

    ''' <summary>
    ''' Copied from the kernel flag; the dynamic values above are still copied when it is False.
    ''' </summary>
    Private m_IsDynamicsCalculated As Boolean
    ReadOnly Property IsDynamicsCalculated As Boolean Implements IETAResult(Of PerimeterType, QdynBasis).IsDynamicsCalculated
        Get
            Return m_IsDynamicsCalculated
        End Get
    End Property
    ''' <summary>
    ''' Kernel enum value, returned unchanged.
    ''' </summary>
    Private m_DecisiveReinforcement As EDecisiveCalculation
    ReadOnly Property DecisiveReinforcement As EDecisiveCalculation Implements IETAResult(Of PerimeterType, QdynBasis).DecisiveReinforcement
        Get
            Return m_DecisiveReinforcement
        End Get
    End Property

    Private m_MinRho_NA9_3_1_1 As Double
    ReadOnly Property MinRho_NA9_3_1_1 As Double Implements IETAResult(Of PerimeterType, QdynBasis).MinRho_NA9_3_1_1
        Get
            Return m_MinRho_NA9_3_1_1
        End Get
    End Property

    'Steel Shear Head
    Private m_withSteelShearHead As Boolean
    ''' <summary>
    ''' Implements the steel shear head interface member rather than an IETAResult member.
    ''' </summary>
    ReadOnly Property WithSteelShearHead As Boolean Implements ISteelShearHeadResults.WithSteelShearHead
        Get
            Return m_withSteelShearHead
        End Get
    End Property

    Private m_SteelShearHead As ISSHProperties
    ''' <summary>
    ''' Returns the object taken from the kernel without wrapping or conversion.
    ''' </summary>
    ReadOnly Property SteelShearHead As ISSHProperties Implements ISteelShearHeadResults.SteelShearHead
        Get
            Return m_SteelShearHead
        End Get
    End Property

    Private m_c_DURA As Linear
    ''' <summary>
    ''' Written in mm into the empty measurement and read back in the main linear unit.
    ''' </summary>
    ReadOnly Property c_DURA As Double Implements IETAResult(Of PerimeterType, QdynBasis).c_DURA
        Get
            Return m_c_DURA.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Private m_Alpha_BentUpBars As Double
    ''' <summary>
    ''' Dimensionless, returned unchanged.
    ''' </summary>
    ReadOnly Property Alpha_BentUpBars As Double Implements IETAResult(Of PerimeterType, QdynBasis).Alpha_BentUpBars
        Get
            Return m_Alpha_BentUpBars
        End Get
    End Property

    Private m_kpu_sl As Double
    ReadOnly Property kpu_sl As Double Implements IETAResult(Of PerimeterType, QdynBasis).kpu_sl
        Get
            Return m_kpu_sl
        End Get
    End Property

    Private m_kpu_fo As Double
    ReadOnly Property kpu_fo As Double Implements IETAResult(Of PerimeterType, QdynBasis).kpu_fo
        Get
            Return m_kpu_fo
        End Get
    End Property
    Private m_max_u0_d As Double
    ''' <summary>
    ''' Dimensionless ratio, returned unchanged.
    ''' </summary>
    ReadOnly Property max_u0_d As Double Implements IETAResult(Of PerimeterType, QdynBasis).max_u0_d
        Get
            Return m_max_u0_d
        End Get
    End Property


    Private m_r_out_req As Linear
    ReadOnly Property r_out_req As Double Implements IETAResult(Of PerimeterType, QdynBasis).r_out_req
        Get
            ' Required and provided values use the same unit, so callers can compare them
            ' directly.
            Return m_r_out_req.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_r_out_prov As Linear
    ReadOnly Property r_out_prov As Double Implements IETAResult(Of PerimeterType, QdynBasis).r_out_prov
        Get
            Return m_r_out_prov.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_a_crit_Distance_Column_u1 As Linear
    ReadOnly Property a_crit_Distance_Column_u1 As Double Implements IETAResult(Of PerimeterType, QdynBasis).a_crit_Distance_Column_u1
        Get
            Return m_a_crit_Distance_Column_u1.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Private m_Asw_bu_bars_req As Surface
    ''' <summary>
    ''' Uses the reinforcement area unit AsSurfaceUnit, not the main linear unit squared.
    ''' </summary>
    ReadOnly Property Asw_bu_bars_req As Double Implements IETAResult(Of PerimeterType, QdynBasis).Asw_bu_bars_req
        Get
            Return m_Asw_bu_bars_req.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property
    Private m_VRd_HDS As Pointload
    ReadOnly Property VRd_HDS As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRd_HDS
        Get
            ' Stored in N and returned in the current point load unit.
            Return m_VRd_HDS.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Private m_DetailingProposalForInclindedBars As ETADetailingProposalForInclindedBars()
    ''' <summary>
    ''' Returns Nothing when the kernel had no proposals; otherwise the stored array itself, so its
    ''' elements can be changed through it.
    ''' </summary>
    ReadOnly Property DetailingProposalForInclindedBars As IETADetailingProposalForInclindedBars() Implements IETAResult(Of PerimeterType, QdynBasis).DetailingProposalForInclindedBars
        Get
            Return m_DetailingProposalForInclindedBars
        End Get
    End Property

    Private m_lbu1 As Linear
    ReadOnly Property lbu1 As Double Implements IETAResult(Of PerimeterType, QdynBasis).lbu1
        Get
            ' Converted from mm to the main linear unit on every read.
            Return m_lbu1.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
End Class
