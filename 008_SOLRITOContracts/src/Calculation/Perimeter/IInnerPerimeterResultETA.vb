' A standalone ETA inner perimeter that declares ACrit itself instead of inheriting it. It carries
' two perimeter types, a plain one and one for ACrit, and a VRdcAddDeltaVEd value beside VRdc.
Namespace Calculation.Perimeter
Public Interface IInnerPerimeterResultETA(Of PerimeterTyp)
    ReadOnly Property PerimeterType As PerimeterTyp
    ReadOnly Property PerimeterType_Acrit As PerimeterTyp

    ReadOnly Property u0 As Double
    ReadOnly Property u1 As Double


    ReadOnly Property ls_ACrit As Double

    ReadOnly Property ucrit_ls_ACrit As Double


    ReadOnly Property vRdc1_m2 As Double
    ReadOnly Property vmin_m2 As Double
    ReadOnly Property vmin_Factor As Double

    ReadOnly Property VRdc As Double
    ReadOnly Property VRdmax As Double

    ReadOnly Property CRdc As Double

    ReadOnly Property CRdc_VRdMax As Double
    ReadOnly Property ACrit As Double
    ReadOnly Property VRdcAddDeltaVEd As Double

End Interface
End Namespace
