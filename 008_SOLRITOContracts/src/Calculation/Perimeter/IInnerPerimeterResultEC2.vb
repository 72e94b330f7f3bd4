' Adds the perimeter type and three more doubles to the base inner perimeter values.
Namespace Calculation.Perimeter
Public Interface IInnerPerimeterResultEC2(Of PerimeterTyp)
    Inherits IInnerPerimeterResultBase

    ReadOnly Property PerimeterType As PerimeterTyp

    ReadOnly Property U0 As Double
    ReadOnly Property ls_ACrit As Double

    ReadOnly Property ucrit_ls_ACrit As Double

End Interface
End Namespace
