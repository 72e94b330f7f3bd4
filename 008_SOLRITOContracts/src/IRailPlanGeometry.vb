Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts.Geometry
Imports SellaVia.Math

''' <summary> Properties defining a plan geometry in 2D/ Plan </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IRailPlanGeometry

    ReadOnly Property Contour As IPolygon

    ''' <summary>
    ''' One diameter covers every entry in AnchorPositions; per-anchor diameters cannot be
    ''' expressed.
    ''' </summary>
    ReadOnly Property AnchorDiameter As Double

    ReadOnly Property AnchorPositions As List(Of Vector2D)

    Property Rail As IStudRail

End Interface
