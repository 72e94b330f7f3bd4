Imports SOLRITO.Contracts.Geometry

''' <summary>The arrangement part of IGeometry3D; each element family has its own kind.</summary>
Public Interface IArrangement3DGeometry
End Interface

Public Interface IArrangementPlanGeometry
    ReadOnly Property Rails As List(Of IRailPlanGeometry)
End Interface

Public Interface IAnchorGeometry
    Property AnchorDiameter As Double
    Property AnchorHeaderDiameter As Double
    Property AnchorHeight As Double
End Interface
