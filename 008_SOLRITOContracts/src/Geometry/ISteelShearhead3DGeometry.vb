' A steel shear head in 3D: lists of U and HEB profiles, cross profiles given only as polygons, a
' Z offset and two heights.
Imports SellaVia.Math
Namespace Geometry
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface ISteelShearhead3DGeometry

    ReadOnly Property UProfiles() As List(Of IUProfile3DGeometry)

    ReadOnly Property HEBProfiles() As List(Of IHEBProfile3DGeometry)

    ReadOnly Property CrossProfiles() As List(Of IPolygon)


    ReadOnly Property OffsetZ() As Double

    ReadOnly Property Height() As Double


    ReadOnly Property Height_HT() As Double

End Interface
End Namespace
