' A standalone SWE outer perimeter: the four required and available members plus FV1A and the
' perimeter type.
Namespace Calculation.Perimeter
Public Interface IOuterPerimeterResultSWE(Of PerimeterTyp)

    ReadOnly Property LsReq As Double

    ReadOnly Property LsAvailable As Double

    ReadOnly Property UReq As Double

    ReadOnly Property UAvailable As Double


    ReadOnly Property FV1A As Double

    ReadOnly Property PerimeterType As PerimeterTyp

End Interface
End Namespace
