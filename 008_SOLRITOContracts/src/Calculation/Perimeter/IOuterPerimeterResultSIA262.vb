' A standalone outer perimeter that repeats the base required and available members but not VEdM
' or VRdCtM.
Namespace Calculation.Perimeter
Public Interface IOuterPerimeterResultSIA262(Of PerimeterTyp)
    ReadOnly Property PerimeterType As PerimeterTyp
    ReadOnly Property LsReq As Double
    ReadOnly Property LsAvailable As Double
    ReadOnly Property UReq As Double
    ReadOnly Property UAvailable As Double

End Interface
End Namespace
