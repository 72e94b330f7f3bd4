' A standalone SWE inner perimeter with its own UCrit, perimeter type and four more doubles,
' sharing no base.
Namespace Calculation.Perimeter
Public Interface IInnerPerimeterResultSWE(Of PerimeterTyp)

    ReadOnly Property UCrit As Double

    ReadOnly Property DIdBHB As Double

    ReadOnly Property UBHB As Double

    ReadOnly Property FV1Id As Double

    ReadOnly Property FV1 As Double

    ReadOnly Property PerimeterType As PerimeterTyp

End Interface
End Namespace
