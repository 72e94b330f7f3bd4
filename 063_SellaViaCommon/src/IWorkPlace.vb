''' <summary>
''' The current work place ("Project", "Component", "Position", ...).
''' </summary>
Public Interface IWorkPlace
    Property WorkPlace As String
    Event WorkPlaceChanged(ByVal sender As Object, ByVal e As EventArgs)
End Interface
