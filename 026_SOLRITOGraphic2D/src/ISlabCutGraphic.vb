' Slab cut graphic initialized from an HDBPosition through IGraphic.Init. It exposes slab and
' support bounds as rectangles, a view element and a legend insert point. It takes bars, lattice
' girders and HDBZ cuts to move or dimension. LatticeGirderDirection lists four compass
' directions.
Imports SOLRITO.Project
Imports SellaVia.ViewGraphic

Public Interface ISlabCutGraphic
    Inherits IGraphic

    ReadOnly Property SlabPoints As System.Drawing.RectangleF
    ReadOnly Property SupportPoints As System.Drawing.RectangleF

    Function AsVp_Element() As vp_ViewBase

    ReadOnly Property Position As HDBPosition
    ReadOnly Property LegendInsertPoint As vp_Point
    Sub MoveBar(ByRef bar As BarCutCollection)
    Sub SetLatticeGirderDimLines(ByRef latticeGirder As Pririra.Graphic2D.LatticeGirderCut, status As Boolean)
    Sub SetHdbZDimesnionLines(ByRef hdbz As HDBZCutCollection)
End Interface

Public Enum LatticeGirderDirection
    North = 0
    South = 1
    East = 2
    West = 3
End Enum
