''' <summary>
''' Calculation results split into left and right value sets, each of which is a full
''' ICalculationResults.
''' </summary>
Public Interface ICalculationResultsHDBS
    Inherits ICalculationResults

	ReadOnly Property LeftResults As ICalculationResultsHDBSValues
	ReadOnly Property RightResults As ICalculationResultsHDBSValues

End Interface
