''' <summary>
''' A single parameterless Refresh method; IPerimeterLineArcs inherits it.
''' </summary>
Public Interface IRefresh
    Sub Refresh()
End Interface
