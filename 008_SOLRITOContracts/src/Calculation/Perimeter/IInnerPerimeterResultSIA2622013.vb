' A standalone inner perimeter like the SIA262 one, with a perimeter length added.
Namespace Calculation.Perimeter
Public Interface IInnerPerimeterResultSIA2622013(Of PerimeterTyp)
    ReadOnly Property UCrit As Double
    ReadOnly Property PerimeterType As PerimeterTyp
    ReadOnly Property PerimeterLength As Double

End Interface
End Namespace
