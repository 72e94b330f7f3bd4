' Declares a hover-aware item that hit-tests the mouse, supports highlighting through
' IHightLighting, and carries an ID and a tag.
Imports System.Windows.Forms

Public Interface IMouseOver
    Inherits IHightLighting
    Function MouseOver(ByVal e As MouseEventArgs) As Boolean
    Property allowMouseOver() As Boolean
    Property ID() As String
    Property Tag() As Object
End Interface
