' Declares ISWEResult and its load-increase record, both read-only. Like ISIA262Result, it is
' generic over the concrete inner and outer perimeter types, constrained here to the SWE perimeter
' interfaces, and it adds IDefaultTypeResult. It has no steel shear head or bond-proof contract.
' Its perimeter interfaces inherit no base, so code written against IPerimeterResultBase cannot
' accept it.
Imports SOLRITO.Contracts.Calculation.Perimeter


Namespace Calculation


''' <summary>
''' ExpandableObjectConverter lets a property grid show these seven values nested under
''' LoadIncreaseResults.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
 Public Interface ISWELoadIncreaseResults
    ReadOnly Property Mx As Double
    ReadOnly Property My As Double
    ReadOnly Property X1 As Double

    ReadOnly Property Y1 As Double

    ReadOnly Property Ex As Double
    ReadOnly Property Ey As Double

    ReadOnly Property Nue As Double
End Interface

Public Interface ISWEResult(Of PerimeterTyp, InnerPerimeterResult As IInnerPerimeterResultSWE(Of PerimeterTyp), OuterPerimeterResult As IOuterPerimeterResultSWE(Of PerimeterTyp))
    Inherits IDefaultAnchorResults, IDefaultTypeResult, IOpeningResult, ICalculationErrorResult


    ReadOnly Property InnerPerimeter As InnerPerimeterResult
    ReadOnly Property OuterPerimeter As OuterPerimeterResult
    ReadOnly Property PerimeterType As PerimeterTyp

    ReadOnly Property LoadIncreaseResults As ISWELoadIncreaseResults

    ReadOnly Property VRdBHB() As Double

    ReadOnly Property VRdMaxHDB() As Double

    ReadOnly Property IsInternColumn() As Boolean

    ReadOnly Property IsReinforcementRequired() As Boolean

    ReadOnly Property VEd() As Double

    ReadOnly Property VEdBetaFactor() As Double


    ReadOnly Property BetaRed() As Double

    ReadOnly Property BetaFactor() As Double

    ReadOnly Property Rho() As Double

    ReadOnly Property MaxRho() As Double

    ReadOnly Property Kappa() As Double

    ReadOnly Property Kappa_a() As Double

    ReadOnly Property VRdCtAHDB() As Double


    ReadOnly Property VRdSy() As Double


    ReadOnly Property Fsw() As Double


    ReadOnly Property CountAnchorInZoneC() As Integer


End Interface

End Namespace
