' A minimal SIA262 inner perimeter with its own UCrit; it does not inherit the base interface.
Namespace Calculation.Perimeter
Public Interface IInnerPerimeterResultSIA262(Of PerimeterTyp)
    ReadOnly Property UCrit As Double
    ReadOnly Property PerimeterType As PerimeterTyp

End Interface
End Namespace
