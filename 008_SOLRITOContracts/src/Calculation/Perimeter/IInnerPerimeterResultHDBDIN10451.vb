' Adds only the perimeter type to the base inner perimeter values.
Namespace Calculation.Perimeter
Public Interface IInnerPerimeterResultHDBDIN10451(Of PerimeterTyp)
    Inherits IInnerPerimeterResultBase
    ReadOnly Property PerimeterType As PerimeterTyp
End Interface
End Namespace
