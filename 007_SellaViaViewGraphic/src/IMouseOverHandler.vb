''' <summary>
''' Declares a hover dispatcher: items register through Add/Remove, observers through Attach/Detach,
''' and hover changes are raised as MouseOverChanged.
''' </summary>
Public Interface IMouseOverHandler

    Sub Add(ByVal mouseOver As IMouseOver)
    Sub Remove(ByVal mouseOver As IMouseOver)

    Sub Attach(ByVal observer As IMouseOverObserver)
    Sub Detach(ByVal observer As IMouseOverObserver)

    Event MouseOverChanged(ByVal sender As Object, ByVal e As MouseOverEventArgs)

End Interface
