''' <summary>
''' Declares a drag coordinator that registers draggable items through Add/Remove and Attach/Detach,
''' and reports drags through the MouseDrag event.
''' </summary>
Public Interface IDragHandler
    Sub Add(ByVal dragable As IDragable)
    Sub Remove(ByVal dragable As IDragable)

    Sub Attach(ByVal dragable As IDragable)
    Sub Detach(ByVal dragable As IDragable)

    Event MouseDrag(ByVal sender As Object, ByVal e As MouseDragArgs)
End Interface
