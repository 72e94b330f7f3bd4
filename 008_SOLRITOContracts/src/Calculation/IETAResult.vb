' Declares the ETA result and the inclined-bar detailing proposal that the result returns as an
' array. The result adds the anchor, default, opening, error, bond-proof and steel shear head
' contracts. It also carries scalar check values, string properties with a _Formula suffix beside
' some of them, and dynamic values typed by the BaseDynType parameter. The PerimeterTyp argument
' is passed unchanged into both perimeter result types, so one closed generic type fixes the
' perimeter kind for the whole result.
Imports SOLRITO.Contracts.Calculation.Perimeter


Namespace Calculation


''' <summary>
''' The proposal holds an integer total beside separate X and Y counts. The contract states no rule
''' that ties these counts together.
''' </summary>
Public Interface IETADetailingProposalForInclindedBars
        ReadOnly Property Asw_bu_bars_prov As Double
        ReadOnly Property nsw_bu_total As Integer
        ReadOnly Property Diameter As Double
        ReadOnly Property nsw_bu_X As Integer
        ReadOnly Property nsw_bu_Y As Integer
        ReadOnly Property min_D As Double
    End Interface


''' <summary>
''' Unlike the EC2 and SOLRITO DIN results, this does not inherit IPerimeterResultBase. Inner and
''' outer perimeters are declared here with the ETA types, and the steel shear head comes from
''' ISteelShearHeadResults.
''' </summary>
Public Interface IETAResult(Of PerimeterTyp, BaseDynType)


        Inherits IDefaultAnchorResults, IDefaultResult, IOpeningResult, ICalculationErrorResult, IBondProofResults, ISteelShearHeadResults

    ''' <summary>
    ''' The type is the ETA inner perimeter, which inherits nothing, so it has no UCrit, VEdM or
    ''' VRdCtM from IInnerPerimeterResultBase.
    ''' </summary>
    ReadOnly Property InnerPerimeter As IInnerPerimeterResultETA(Of PerimeterTyp)

    ''' <summary>
    ''' The ETA outer perimeter inherits the EC2 outer perimeter, so it still carries the base
    ''' required and available values.
    ''' </summary>
    ReadOnly Property OuterPerimeter As IOuterPerimeterResultETA(Of PerimeterTyp)

    ReadOnly Property PerimeterType As PerimeterTyp


    ReadOnly Property VEd_BetaFak_VRdsy As Double

    ReadOnly Property LoadIncreaseResults As IETALoadIncreaseResults


    ReadOnly Property IsUaRequired() As Boolean


    ReadOnly Property VRdSyAddDeltaVEd As Double

    ReadOnly Property VEdDivAF As Double


    ReadOnly Property d_crit As Double


    ReadOnly Property u0_VRdmax As Double


    ReadOnly Property VRdmax_u0 As Double


    ''' <summary>
    ''' This is a separate string beside VRdmax_u0, so an implementation must update both together
    ''' or the text will not match the value.
    ''' </summary>
    ReadOnly Property VRdmax_u0_Formula As String


    ReadOnly Property ShearSlenderness As Double


    ReadOnly Property l_bar_x As Double


    ReadOnly Property l_bar_y As Double


    ReadOnly Property l_bar_x_Formula As String


    ReadOnly Property l_bar_y_Formula As String


    ReadOnly Property minRohDIN4149 As Double


    ReadOnly Property vorhRohDIN4149 As Double

    ReadOnly Property DynUCritValue1 As Double

    ReadOnly Property DynUCritValue2 As Double

    ReadOnly Property DynUaValue1 As Double

    ReadOnly Property DynUaValue2 As Double

    ''' <summary>
    ''' Typed by BaseDynType, which IETADResult passes through to both its static and seismic
    ''' results.
    ''' </summary>
    ReadOnly Property BaseDyn As BaseDynType

    ReadOnly Property BetaDynRed As Double

    ReadOnly Property VRdsydyn As Double

    ReadOnly Property maxVEddynBetaDynFactor As Double


    ReadOnly Property l_bar_x_Slablength As Double

    ReadOnly Property l_bar_y_Slablength As Double

    ReadOnly Property l_bar_x_Slablength_Formula As String

    ReadOnly Property l_bar_y_Slablength_Formula As String

    ReadOnly Property IsDynamicsCalculated As Boolean


    ReadOnly Property DecisiveReinforcement As EDecisiveCalculation


    ReadOnly Property MinRho_NA9_3_1_1 As Double

    ReadOnly Property HDBArt As EnumDictionary.HDBArt


    ReadOnly Property c_DURA As Double

    ReadOnly Property Alpha_BentUpBars As Double

    ReadOnly Property kpu_sl As Double

    ReadOnly Property kpu_fo As Double

    ReadOnly Property max_u0_d As Double

    ReadOnly Property r_out_req As Double

    ReadOnly Property r_out_prov As Double

    ReadOnly Property a_crit_Distance_Column_u1 As Double

    ReadOnly Property Asw_bu_bars_req As Double

    ReadOnly Property VRd_HDS As Double


    ''' <summary>
    ''' An array property, so callers should handle both Nothing and an empty array, because the
    ''' contract allows either.
    ''' </summary>
    ReadOnly Property DetailingProposalForInclindedBars() As IETADetailingProposalForInclindedBars()

    ReadOnly Property lbu1 As Double
End Interface
End Namespace
