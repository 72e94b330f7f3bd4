' The section values of an HEB profile: height, width, Ts, Tg and radius.
Namespace Geometry
Public Interface IHEBProfileValues

    ReadOnly Property Height() As Double

    ReadOnly Property Width() As Double

    ReadOnly Property Ts() As Double

    ReadOnly Property Tg() As Double

    ReadOnly Property Radius() As Double

End Interface
End Namespace
