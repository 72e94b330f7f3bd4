''' <summary>A hover element that the viewport also reports when it is clicked.</summary>
Public Interface IMouseClick
    Inherits IMouseOver
    Property allowMouseClick() As Boolean
End Interface
