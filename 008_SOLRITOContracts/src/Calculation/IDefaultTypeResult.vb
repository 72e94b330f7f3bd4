' Read-only result contract giving inside and outside type names with matching element margins.
Namespace Calculation
Public Interface IDefaultTypeResult


    ReadOnly Property TypeIn As String
    ReadOnly Property TypeOut As String


    ReadOnly Property ElementMarginInside As Double

    ReadOnly Property ElementMarginOutside As Double


End Interface
End Namespace
