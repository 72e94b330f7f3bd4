' The same contract as IGraphic, except that Init takes a contracts-level IPositionHDBS, also
' ByRef.
Imports SOLRITO.Contracts.HDBS

Public Interface IGraphicHDBS
    Inherits IGraphicBase

    Sub Init(ByRef position As IPositionHDBS)

End Interface
