' Bundles the 3D geometry: slab and column contours with their heights, the opening contours, the
' arrangement and the reinforcement grid.
Imports SellaVia.Math

Namespace Geometry
Public Interface IGeometry3D
  
    ReadOnly Property SlabContour As IPolygon

    ReadOnly Property SlabHeight As Double


    ReadOnly Property OpeningContours As List(Of IPolygon)

    ReadOnly Property ColumnContour As IPolygon

    ReadOnly Property ColumnHeight As Double

    ReadOnly Property Arrangement As IArrangement3DGeometry

    ReadOnly Property ReinforcementGrid As IReinforcementGridResults

End Interface
End Namespace
