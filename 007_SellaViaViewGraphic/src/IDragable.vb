' Declares a draggable item that hit-tests the mouse, follows drag moves, and can be released.
Imports System.Windows.Forms

Public Interface IDragable
    Function IsMouseOver(ByVal e As MouseEventArgs) As Boolean
    Sub OnMouseMove(sender As Object, e As MouseDragArgs)
    Sub release()
End Interface
