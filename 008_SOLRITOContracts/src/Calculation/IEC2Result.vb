' The EC2 result binds IPerimeterResultBase to the EC2 inner and outer perimeter types. It adds
' the anchor, default, opening, error and bond-proof contracts, load-increase results and several
' read-only scalar values.
Imports SOLRITO.Contracts.Calculation.Perimeter

Namespace Calculation
Public Interface IEC2Result(Of PerimeterTyp)
    Inherits IPerimeterResultBase(Of PerimeterTyp, IInnerPerimeterResultEC2(Of PerimeterTyp), IOuterPerimeterResultEC2(Of PerimeterTyp))
    Inherits IDefaultAnchorResults, IDefaultResult, IOpeningResult, ICalculationErrorResult, IBondProofResults


    ReadOnly Property LoadIncreaseResults As IEC2LoadIncreaseResults

    ReadOnly Property IsLEFVisible() As Boolean
    ReadOnly Property VRdC11 As Double
    ReadOnly Property VEdBetaFactorA0 As Double
    ReadOnly Property VEd_BetaFak_VRdsy As Double
    ReadOnly Property VRdMaxPreFactor As Double
    ReadOnly Property A0 As Double
End Interface
End Namespace
