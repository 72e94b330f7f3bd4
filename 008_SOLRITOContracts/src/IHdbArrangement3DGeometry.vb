' 3D geometry of an HDB arrangement: lists of rail and anchor geometries, plus a writable steel
' shear head geometry.
Imports System.ComponentModel
Imports SOLRITO.Contracts.Geometry

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IHdbArrangement3DGeometry
    Inherits IArrangement3DGeometry

    ''' <summary>
    ''' Only the list reference is read-only; callers can still add or remove entries in the
    ''' returned List.
    ''' </summary>
    ReadOnly Property Rails As List(Of IRail3DGeometry)
    ReadOnly Property AnchorGeometries As List(Of IAnchorGeometry)
    Property SteelShearhead As ISteelShearhead3DGeometry

End Interface
