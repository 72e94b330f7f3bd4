' Declares ISIA262Result, which is generic over PerimeterTyp, VrdLimitTyp, UTypSIA and the
' concrete inner and outer perimeter result types. The constraints on the last two let
' implementations expose richer perimeter classes while callers still see the SIA262 perimeter
' members. The result adds IDefaultTypeResult and ISIA262ResultTable rather than IDefaultResult.
' Like the SIA2622013 result, it has both WithSteelShearHead and WidthSteelShearHead.
Imports SOLRITO.Contracts.Calculation.Perimeter

Namespace Calculation
Public Interface ISIA262Result(Of PerimeterTyp, VrdLimitTyp, UTypSIA, InnerPerimeterResult As IInnerPerimeterResultSIA262(Of PerimeterTyp), OuterPerimeterResult As IOuterPerimeterResultSIA262(Of PerimeterTyp))
    Inherits IDefaultTypeResult, IDefaultAnchorResults, ISIA262ResultTable, ISteelShearHeadResults, ICalculationErrorResult, IOpeningResult


    ReadOnly Property InnerPerimeter As InnerPerimeterResult
    ReadOnly Property OuterPerimeter As OuterPerimeterResult
    ReadOnly Property PerimeterType As PerimeterTyp

    ReadOnly Property VRdeff As Double

    ReadOnly Property VRdMaxHDB As Double
    ReadOnly Property VRda As Double

    ReadOnly Property AsNecessary As Boolean

    ReadOnly Property VdKe As Double
    ReadOnly Property VdKeU As Double

    ReadOnly Property WidthSteelShearHead As Boolean

    ReadOnly Property CSSH As Double

    ReadOnly Property Dm As Double

    ReadOnly Property VrdMaxLimitType As VrdLimitTyp

    ReadOnly Property SIGMA_0 As Double

    ReadOnly Property UTypeSIA As UTypSIA

    ReadOnly Property Nue As Double

    ReadOnly Property L As Double
    ReadOnly Property Lu As Double

    ReadOnly Property AsEmergency As Double

    ReadOnly Property Kc4218 As Boolean

    ReadOnly Property IsLocalPressureExceeded As Boolean

    ReadOnly Property TauCd As Double

    ReadOnly Property Fsd As Double

    ReadOnly Property Vrdsy As Double

    ''' <summary>
    ''' Moment and resistance values are arrays split into _x and _y, while Kr is a single array
    ''' that is not split by direction.
    ''' </summary>
    ReadOnly Property M0d_x As Double()
    ReadOnly Property M0d_y As Double()

    ReadOnly Property MRd_x As Double()
    ReadOnly Property MRd_y As Double()

    ReadOnly Property Ry_x As Double()
    ReadOnly Property Ry_y As Double()

    ReadOnly Property Kr As Double()

    ReadOnly Property VRd_x As Double()
    ReadOnly Property VRd_y As Double()

    ReadOnly Property HDBArt As EnumDictionary.HDBArt
    ReadOnly Property deltaVEdSlab As Double

    ReadOnly Property deltaVEdSigma0_qD As Double

End Interface
End Namespace
