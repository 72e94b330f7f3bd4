''' <summary>
''' Each side is itself an ICalculationResults, with its own flag and positions.
''' </summary>
Public Interface ICalculationResultsHDBSValues
    Inherits ICalculationResults

    ''' <summary>
    ''' Gets a list of all elements on the rail [Tooltip: LDB = hdb, GSS = stud rail, FSS = anchor].
    ''' </summary>
	ReadOnly Property ElementsOnRail As IList(Of String)

End Interface
