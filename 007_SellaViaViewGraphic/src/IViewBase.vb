''' <summary>Marks the elements of a viewport picture.</summary>
Public Interface IViewBase
End Interface
