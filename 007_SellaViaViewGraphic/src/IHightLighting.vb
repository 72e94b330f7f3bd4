''' <summary>An element that can be drawn highlighted while the mouse is over it.</summary>
Public Interface IHightLighting
    Sub SetHightLighting(ByVal g As System.Drawing.Graphics, ByVal hightLighting As Boolean)
    Property allowHightlighting() As Boolean
End Interface
