' A read-only indexed list whose default Item lets callers write list(i). The constraint admits
' only types built on IMultiPerimeterResultBase.
Namespace Calculation.Perimeter
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IMultiPerimeterResultListBase(Of MultiPerimeterType As IMultiPerimeterResultBase)
    Default ReadOnly Property Item(ByVal index As Integer) As MultiPerimeterType
    ReadOnly Property Count As Integer
End Interface
End Namespace
