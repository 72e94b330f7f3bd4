' Read-only result contract for a DIN10451 calculation, combining per-perimeter results,
' reinforcement ratios, bond proof results and calculation errors with scalar values of its own.
' The type parameter PerimeterTyp stays open, so each implementation picks the type used for the
' inner, outer and current perimeter type.
Imports System
Imports System.ComponentModel
Imports SOLRITO.Contracts.Calculation.Perimeter

Namespace Calculation

    ''' <summary>
    ''' ExpandableObjectConverter lets a property grid expand an instance and show these members.
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Interface IDIN10451Result(Of PerimeterTyp)
        Inherits IMultiPerimeterResultListBase(Of IMultiPerimeterResultDIN10451)
        Inherits IReinforcementRatioResult
        Inherits IBondProofResults
        Inherits ICalculationErrorResult

        ''' <summary>
        ''' The six load increase values come from a separate object, IDIN10451LoadIncreaseResults.
        ''' </summary>
        ReadOnly Property LoadIncreaseResults As IDIN10451LoadIncreaseResults

        ReadOnly Property UCrit As Double

        ReadOnly Property VEdCritM As Double

        ReadOnly Property VRdCtCrit As Double

        ReadOnly Property VRdCt As Double

        ReadOnly Property VRdMax As Double

        ReadOnly Property VRdMaxCrit As Double

        ReadOnly Property Kappa As Double

        ReadOnly Property IsLEFVisible As Boolean

        ReadOnly Property BetaFactor As Double

        ReadOnly Property InnerPerimeterType As PerimeterTyp

        ReadOnly Property OuterPerimeterType As PerimeterTyp

        ReadOnly Property PerimeterType As PerimeterTyp

        ReadOnly Property IsReinforcementRequired As Boolean

        ReadOnly Property IsDIN10529 As Boolean

    End Interface

End Namespace
