Namespace Geometry
''' <summary>Base of the models that the geometry strategies draw from.</summary>
Public Interface IGeometryModel
End Interface
End Namespace
