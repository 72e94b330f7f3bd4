' Describes the 3D geometry of a stud rail as a list of element records. Each element gives a
' sheet contour with its thickness and Z offset, and its anchors as 2D positions together with
' Integer geometry entries.
Imports SOLRITO.Contracts.Geometry
Imports SellaVia.Math
Imports System.ComponentModel

''' <summary> Properties defining a plan geometry in 3D/ Plan </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IRail3DGeometry

    ReadOnly Property StudRailElements As List(Of IStudRailElement3DGeometry)


End Interface

<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IStudRailElement3DGeometry

    ReadOnly Property SheetContour As IPolygon

    ReadOnly Property SheetThickness As Double

    ReadOnly Property SheetOffsetZ As Double

    ''' <summary>
    ''' Anchor positions are only 2D vectors; each element has one AnchorOffsetZ for the height of
    ''' all its anchors.
    ''' </summary>
    ReadOnly Property AnchorPositions As List(Of Vector2D)

    ReadOnly Property AnchorGeometries As List(Of Integer)

    ReadOnly Property AnchorOffsetZ As Double


End Interface
