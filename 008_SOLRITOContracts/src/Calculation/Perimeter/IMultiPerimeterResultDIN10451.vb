' An entry type for a multi-perimeter list that adds eight values to IMultiPerimeterResultBase.
' Its ExpandableObjectConverter lets a property grid expand each entry in place.
Namespace Calculation.Perimeter
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IMultiPerimeterResultDIN10451
    Inherits IMultiPerimeterResultBase

    ReadOnly Property LsReq As Double


    ReadOnly Property U As Double

    ReadOnly Property VEd As Double

    ReadOnly Property Asw As Double


    ReadOnly Property VEda As Double

    ReadOnly Property VRdCtA As Double

    ReadOnly Property IsMinAsw As Boolean


    ReadOnly Property BetaRed As Double
End Interface
End Namespace
