Imports System.Windows.Forms

Public Interface IMouseOver
    Function MouseOver(ByVal e As MouseEventArgs) As Boolean
    Sub SetHightLighting(ByVal g As System.Drawing.Graphics, ByVal hightLighting As Boolean)
    ''' <summary>
    ''' Tag is typed Object, so readers must cast it to the expected type.
    ''' </summary>
    Property Tag() As Object
End Interface
