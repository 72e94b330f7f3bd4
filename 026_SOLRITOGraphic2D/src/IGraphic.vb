' Graphic set up from a project HDBPosition, passed ByRef so Init may replace the caller's
' reference.
Imports SOLRITO.Project

Public Interface IGraphic
    Inherits IGraphicBase

    Sub Init(ByRef position As HDBPosition)

End Interface
