' Contract that turns calculation results into a rail list through a single Create call.
Imports SOLRITO.Contracts

Public Interface IArrangement

    Function Create(ByVal Results As ICalculationResults) As IRailList


End Interface
