' A standalone outer perimeter with the four required and available members, a perimeter length,
' DvOut, and the ke_req and ke_prov pair.
Namespace Calculation.Perimeter
Public Interface IOuterPerimeterResultSIA2622013(Of PerimeterTyp)

    ReadOnly Property PerimeterType As PerimeterTyp

    ReadOnly Property LsReq As Double
    ReadOnly Property LsAvailable As Double
    ReadOnly Property UReq As Double
    ReadOnly Property UAvailable As Double

    ReadOnly Property PerimeterLength As Double
    ReadOnly Property DvOut As Double

    ReadOnly Property ke_req As Double
    ReadOnly Property ke_prov As Double

End Interface
End Namespace
