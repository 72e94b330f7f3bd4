' Declares ISIA2622013Result. Like the ETA result, it declares its own inner and outer perimeters
' instead of using IPerimeterResultBase, and it adds the steel shear head contract, but it has no
' bond-proof contract. Many quantities come in x and y pairs, some as Double arrays and some as
' scalars, and several have an _a variant beside the plain one. The contract fixes no array
' lengths, so callers should read each array's length rather than assume one.
Imports SOLRITO.Contracts.Calculation.Perimeter

Namespace Calculation
Public Interface ISIA2622013Result(Of PerimeterTyp)
    Inherits IDefaultAnchorResults, IDefaultResult, IOpeningResult, ICalculationErrorResult, ISteelShearHeadResults

    ReadOnly Property InnerPerimeter As IInnerPerimeterResultSIA2622013(Of PerimeterTyp)
    ReadOnly Property OuterPerimeter As IOuterPerimeterResultSIA2622013(Of PerimeterTyp)
    ReadOnly Property PerimeterType As PerimeterTyp

    ''' <summary>
    ''' VRdc is an array here, unlike the scalar VRdc on the ETA inner perimeter, so callers must
    ''' not assume any length.
    ''' </summary>
    ReadOnly Property VRdc() As Double()
    ReadOnly Property Vds As Double

    ReadOnly Property HDBArt As EnumDictionary.HDBArt
    ''' <summary>
    ''' WidthSteelShearHead and WithSteelShearHead from ISteelShearHeadResults are separate members,
    ''' and the contract does not link them.
    ''' </summary>
    ReadOnly Property WidthSteelShearHead As Boolean
    ReadOnly Property AsNecessary As Boolean
    ReadOnly Property RsX As Double
    ReadOnly Property RsY As Double
    ReadOnly Property Bs As Double

    ReadOnly Property bsx As Double
    ReadOnly Property bsy As Double
    ReadOnly Property AsErf As Double
    ReadOnly Property Fsd As Double
    ReadOnly Property FsdSolrito As Double
    ReadOnly Property CSSH As Double
    ReadOnly Property L As Double
    ReadOnly Property Lu As Double
    ReadOnly Property deltaVEdSlab As Double
    ReadOnly Property deltaVEdSigma0_qD As Double
    ReadOnly Property deltaVEdSlab_a As Double
    ReadOnly Property deltaVEdSigma0_qD_a As Double
    ReadOnly Property TauCd As Double
    ReadOnly Property VRdc_max_Formula As String
    ReadOnly Property VRds_Formula As String

    ReadOnly Property Uintres As Double
    ReadOnly Property Vdres As Double
    ReadOnly Property maxVRdres As Double
    ReadOnly Property Asres As Double
    ReadOnly Property kBeta As Double
    ReadOnly Property IsAsres_necessary As Boolean

    ReadOnly Property Dv As Double
    ReadOnly Property Vd_Minus_deltaVd As Double
    ReadOnly Property Vd_Minus_deltaVd_a As Double

    ''' <summary>
    ''' The scalars Psi_x and Psi_y sit beside the array properties PsiX and PsiY, and the names
    ''' differ only by the underscore.
    ''' </summary>
    ReadOnly Property Psi_x As Double
    ReadOnly Property Psi_y As Double
    ReadOnly Property VRdc_Vd As Double
    ReadOnly Property IsUaRequired As Boolean
    ReadOnly Property IsReinforcementToEnsureTheDeformationCapacity As Boolean
    ReadOnly Property IsReinforcementInsteadSecuring As Boolean
    ReadOnly Property IsVdsLEVdDiv2 As Boolean
    ReadOnly Property SigmaSd As Double
    ReadOnly Property MRd_x As Double
    ReadOnly Property MRd_y As Double
    ReadOnly Property PsiX As Double()
    ReadOnly Property PsiY As Double()
    ReadOnly Property MSd_x As Double()
    ReadOnly Property MSd_y As Double()
    ReadOnly Property Kr_x As Double()
    ReadOnly Property Kr_y As Double()
    ReadOnly Property VRdc_x As Double()
    ReadOnly Property VRdc_y As Double()
    ReadOnly Property VRd_c As Double()
    ReadOnly Property kr_VRdc As Double
    ReadOnly Property kr_VRd_max As Double
    ReadOnly Property kr_VRdc_out As Double
    ReadOnly Property dA As Double

    ReadOnly Property IsOnlySteelContributing As Boolean

    ReadOnly Property IsDynamicDecisive As Boolean
    ReadOnly Property IsMinimumReinforcement As Boolean
    ReadOnly Property DynUCritValue1 As Double

    ReadOnly Property DynUCritValue2 As Double

    ReadOnly Property DynUaValue1 As Double

    ReadOnly Property DynUaValue2 As Double

    ReadOnly Property BetaDynRed As Double

    ReadOnly Property VRdsydyn As Double

    ReadOnly Property maxVEddynBetaDynFactor As Double


    ReadOnly Property IsDynamicsCalculated As Boolean

    ''' <summary>
    ''' This is the same l_bar group as on the ETA result: each value has a _Formula string and a
    ''' _Slablength variant.
    ''' </summary>
    ReadOnly Property l_bar_x As Double
    ReadOnly Property l_bar_y As Double
    ReadOnly Property l_bar_x_Formula As String
    ReadOnly Property l_bar_y_Formula As String

    ReadOnly Property l_bar_x_Slablength As Double
    ReadOnly Property l_bar_y_Slablength As Double
    ReadOnly Property l_bar_x_Slablength_Formula As String
    ReadOnly Property l_bar_y_Slablength_Formula As String

End Interface
End Namespace
