Namespace Calculation.Perimeter
''' <summary>
''' Base for the EC2 and SOLRITO DIN inner perimeters; the ETA, SIA and SWE variants do not inherit
''' it.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IInnerPerimeterResultBase
    ReadOnly Property UCrit As Double

    ReadOnly Property VEdM As Double

    ReadOnly Property VRdCtM As Double

    ReadOnly Property VRdMaxM As Double

    ReadOnly Property ACrit As Double

End Interface
End Namespace
