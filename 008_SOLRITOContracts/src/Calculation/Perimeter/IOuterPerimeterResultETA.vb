' Built on the EC2 outer perimeter, so it keeps the base required and available values. It adds
' ETA values, a second perimeter type for Acrit and a bottom-plate flag.
Namespace Calculation.Perimeter
Public Interface IOuterPerimeterResultETA(Of PerimeterTyp)
    Inherits IOuterPerimeterResultEC2(Of PerimeterTyp)

    ReadOnly Property PerimeterType_Acrit As PerimeterTyp
    ReadOnly Property CRdc_a As Double

    ReadOnly Property vRdc_a_m2 As Double

    ReadOnly Property vmin_a_m2 As Double

    ReadOnly Property VRdc_a As Double

    ReadOnly Property Acrit_lsw As Double

    ReadOnly Property VRdc_aAddDeltaVEd As Double
    ReadOnly Property UseBottomPlateWithBETA_red As Boolean

End Interface
End Namespace
