Namespace Calculation
''' <summary>Marks the SIA 262 results that print as a table.</summary>
Public Interface ISIA262ResultTable
End Interface
End Namespace

Namespace Calculation.Perimeter
''' <summary>Base of the per-perimeter results of a multi-perimeter design.</summary>
Public Interface IMultiPerimeterResultBase
End Interface
End Namespace
