Imports SellaVia.Math

Namespace Geometry
''' <summary>
''' Links the plan drawing to both the calculation opening and the geometry model. Both links are
''' settable; the rest is read-only.
''' </summary>
Public Interface IOpeningPlanGeometry

    ReadOnly Property Shape() As EOpeningShape

    ReadOnly Property Index() As Integer


    ReadOnly Property Contour() As IPolygon


    ReadOnly Property InnerShadow() As IPolygon


    ReadOnly Property DimensionLines() As List(Of IDimensionLineGeometry)

    ''' <summary>
    ''' The given Opening from the Calculation Module
    ''' </summary>
    Property Opening() As IOpening

    ''' <summary>
    ''' The given OpeningModel from the Geometry Module
    ''' </summary>
    Property Model() As IOpeningModel
End Interface

End Namespace
