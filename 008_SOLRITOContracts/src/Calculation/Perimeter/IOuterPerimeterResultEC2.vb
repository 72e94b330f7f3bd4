' Adds only the perimeter type to the base outer perimeter values.
Namespace Calculation.Perimeter
Public Interface IOuterPerimeterResultEC2(Of PerimeterTyp)
    Inherits IOuterPerimeterResultBase


    ReadOnly Property PerimeterType As PerimeterTyp

End Interface
End Namespace
