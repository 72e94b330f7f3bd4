' Mirrors the SIA262 result contract for the 2013 variant, with Epsilon_v instead of kv. The two
' value sets share no base beyond IResultHDBSValues, so code that handles both variants has to
' branch on the interface.
Imports SellaVia.Common
Imports SOLRITO.Contracts.Calculation


Public Interface ISIA262_2013ResultHDBS
    Inherits ICalculationResult
    Inherits ICalculationErrorResult
    Inherits IResultHDBS

    ''' <summary>
    ''' As with Shadows in the SIA262 result, IResultHDBS.Left and this Left both need an
    ''' implementation.
    ''' </summary>
    Shadows ReadOnly Property Left As ISIA262_2013ResultHDBSValues

    Shadows ReadOnly Property Right As ISIA262_2013ResultHDBSValues

End Interface

Public Interface ISIA262_2013ResultHDBSValues
    Inherits ICalculationResult
    Inherits ICalculationErrorResult
    Inherits IResultHDBSValues

    ReadOnly Property Epsilon_v As Double

    ReadOnly Property kd As Double

    ReadOnly Property kc As Double

    ReadOnly Property kg As Double

    ReadOnly Property TauCd As Double

    ReadOnly Property fcd As Double

    ReadOnly Property VRdc_max As Double

    ReadOnly Property VRds As Double

    ReadOnly Property VRdc As Double

    ReadOnly Property SumElements As String

    ReadOnly Property SumElementsCount As Integer

    ReadOnly Property AsVd As Double

    ReadOnly Property Vd As Double

    ReadOnly Property Vda As Double

    ReadOnly Property IsReinforcementNessessary As Boolean

    ReadOnly Property IsShearReinforcementRequiredOutsideOfTheArea As Boolean

    ReadOnly Property a_sw_prov As Double

    ReadOnly Property z As Double

    ''' <summary>
    ''' req_As_sw_m2 and min_As_sw_m2 exist only in this variant.
    ''' </summary>
    ReadOnly Property req_As_sw_m2 As Double

    ReadOnly Property min_As_sw_m2 As Double

End Interface
