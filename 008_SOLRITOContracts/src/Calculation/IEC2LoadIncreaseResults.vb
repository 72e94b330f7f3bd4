' Read-only contract of four doubles, marked with ExpandableObjectConverter so a property grid can
' expand it in place.
Namespace Calculation
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IEC2LoadIncreaseResults
    ReadOnly Property W1x As Double
    ReadOnly Property W1y As Double
    ReadOnly Property kx As Double


    ReadOnly Property ky As Double


End Interface
End Namespace
