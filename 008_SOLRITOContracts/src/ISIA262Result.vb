' SIA262 result with a left and a right value set. Shadows re-declares Left and Right with the
' richer ISIA262ResultHDBSValues type. The IResultHDBS versions still exist, so code that holds
' only an IResultHDBS reference sees just sa and sb.
Imports SellaVia.Common
Imports SellaVia.Math
Imports SOLRITO.Contracts.Calculation


Public Interface ISIA262ResultHDBS
    Inherits ICalculationResult
    Inherits ICalculationErrorResult
    Inherits IResultHDBS

    ''' <summary>
    ''' Because of Shadows, an implementing class has to implement both IResultHDBS.Left and this
    ''' Left.
    ''' </summary>
    Shadows ReadOnly Property Left As ISIA262ResultHDBSValues

    Shadows ReadOnly Property Right As ISIA262ResultHDBSValues

End Interface

''' <summary>
''' Each side also inherits its own calculation result and error results, apart from those of the
''' parent object.
''' </summary>
Public Interface ISIA262ResultHDBSValues
    Inherits ICalculationResult
    Inherits ICalculationErrorResult
    Inherits IResultHDBSValues

    ReadOnly Property kv As Double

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

End Interface
