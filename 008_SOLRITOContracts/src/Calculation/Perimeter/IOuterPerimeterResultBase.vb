Namespace Calculation.Perimeter
    ''' <summary>
    ''' Base for the EC2, ETA and SOLRITO DIN outer perimeters; it pairs required values with
    ''' available ones.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Interface IOuterPerimeterResultBase
    ReadOnly Property LsReq As Double

    ReadOnly Property LsAvailable As Double

    ReadOnly Property UReq As Double


    ReadOnly Property UAvailable As Double


    ReadOnly Property VEdM As Double


    ReadOnly Property VRdCtM As Double

End Interface
End Namespace
