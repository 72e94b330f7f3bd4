''' <summary>
''' Declares a callback for hover changes, in the form an IMouseOverHandler accepts through Attach.
''' </summary>
Public Interface IMouseOverObserver
    Sub MouseOverChanged(ByVal sender As Object, ByVal e As MouseOverEventArgs)
End Interface
