Imports System.ComponentModel

''' <summary>
''' Every numeric result is a bare Double with no unit parameter, unlike IBondProofValues. Callers
''' must know which unit the calculation wrote.
''' </summary>
Public Interface IEC2ResultHDBSValues
	Inherits ICalculationResult
    Inherits ICalculationErrorResult
    Inherits IResultHDBSValues

    ''' <summary>
    ''' Gets the ultimate bond stress of the reinforcement.
    ''' </summary>
    ReadOnly Property TauCd As Double

    ''' <summary>
    ''' Gets the design value of the concrete compressive strength.
    ''' </summary>
    ReadOnly Property fcd As Double

    ''' <summary>
    ''' Gets the design value for the maximum shear resistance.
    ''' </summary>
    ReadOnly Property VRdc_max As Double


	''' <summary>
	''' Gets the required capacity calculated with the (7.3) 
	''' </summary>
	ReadOnly Property VRds As Double

	ReadOnly Property VRdc As Double

	''' <summary>
	''' A String, while SumElementsCount is the separate Integer member.
	''' </summary>
	ReadOnly Property SumElements As String

	ReadOnly Property SumElementsCount As Integer

	ReadOnly Property AsVd As Double

	ReadOnly Property VEdc As Double

	ReadOnly Property VEdmax As Double

	ReadOnly Property Vda As Double

	''' <summary>
	''' Declared here on its own, because this interface does not inherit ICalculationResults.
	''' </summary>
	ReadOnly Property IsReinforcementNessessary As Boolean

	ReadOnly Property IsShearReinforcementRequiredOutsideOfTheArea As Boolean

	ReadOnly Property a_sw_prov As Double

	ReadOnly Property z As Double

	''' <summary>
	''' Read out of code: "VRdcc" needed cot(theta) when
	''' </summary>
	ReadOnly Property cotTheta As Double

	ReadOnly Property cotThetaHDBS As Double

	ReadOnly Property CRdc As Double

	ReadOnly Property k As Double

	ReadOnly Property c As Double

	ReadOnly Property VRdcc As Double

	ReadOnly Property V1 As Double

	ReadOnly Property V2 As Double

	ReadOnly Property a_sw_req As Double


	''' <summary>
	''' Surface area of shear reinforcement bars orthogonal to the plate plane 1.day construction stage
	''' </summary>
	ReadOnly Property req_As_sw_m2 As Double


	''' <summary>
	''' Minimum surface of reinforcement bars orthogonal to the plate plane 1.day construction stage
	''' </summary>
	ReadOnly Property min_As_sw_m2 As Double

End Interface
