''' <summary>
''' Declares a click dispatcher: clickable items register through Add/Remove, observers through
''' Attach/Detach, and clicks are raised as MouseClick or DoEdit events.
''' </summary>
Public Interface IMouseClickHandler

    Sub Add(ByVal mouseClick As IMouseClick)
    Sub Remove(ByVal mouseClick As IMouseClick)

    Sub Attach(ByVal observer As IMouseClickObserver)
    Sub Detach(ByVal observer As IMouseClickObserver)

    Event MouseClick(ByVal sender As Object, ByVal e As MouseClickEventArgs)
    Event DoEdit(ByVal sender As Object, ByVal e As MouseClickEventArgs)
End Interface
