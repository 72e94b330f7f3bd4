' Adds only the perimeter type to the base outer perimeter, the same shape as the EC2 one.
Namespace Calculation.Perimeter
Public Interface IOuterPerimeterResultHDBDIN10451(Of PerimeterTyp)
    Inherits IOuterPerimeterResultBase

    ReadOnly Property PerimeterType As PerimeterTyp
End Interface
End Namespace
