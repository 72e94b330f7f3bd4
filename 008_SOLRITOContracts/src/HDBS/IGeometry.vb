' The HDBS geometry extends IBaseGeometry with a slab and a support, and adds a typed Equals
' overload.
Namespace HDBS
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IGeometry
    Inherits IBaseGeometry

    ReadOnly Property Slab As ISlab

    ReadOnly Property Support As ISupport

#Region "Comparison"

    Overloads Function Equals(ByVal geometry As IGeometry) As Boolean

#End Region
End Interface

End Namespace
