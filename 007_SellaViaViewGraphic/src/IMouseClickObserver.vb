''' <summary>
''' Declares a callback for mouse-click notifications, in the form an IMouseClickHandler accepts
''' through Attach.
''' </summary>
Public Interface IMouseClickObserver
    Sub MouseClick(ByVal sender As Object, ByVal e As MouseClickEventArgs)
End Interface
