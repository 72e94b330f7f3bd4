' The shared column contract behind the circle, rectangle, wall-end and internal-corner models. It
' extends IGeometryModel with bounds, two edge models, foundation sizes, shape, location, openings
' and slab type.
Imports SellaVia.Math

Namespace Geometry
Public Interface IColumnGeometryModel
    Inherits IGeometryModel


    ReadOnly Property ColumnBounds() As System.Drawing.RectangleF


    Property EdgeX() As IEdgeModel


    Property EdgeY() As IEdgeModel


    ReadOnly Property dm() As Double
    ReadOnly Property SingleFoundationLX() As Double
    ReadOnly Property SingleFoundationLY() As Double

    ReadOnly Property ColumnType() As EColumnShape


    Property EdgeType() As EColumnLocation


    ''' <summary>
    ''' The Editor attribute lets a property grid edit this list with the standard collection
    ''' editor.
    ''' </summary>
    <System.ComponentModel.Editor(GetType(System.ComponentModel.Design.CollectionEditor), GetType(System.Drawing.Design.UITypeEditor))>
    ReadOnly Property Openings() As List(Of IOpeningModel)

    Property SlabType As EnumDictionary.SlabTyp

End Interface
End Namespace
