Imports SellaVia.Math

Namespace Geometry
''' <summary>
''' Only OpeningType and Opening are settable; shape, index, center and sizes are read-only.
''' </summary>
Public Interface IOpeningModel

    ReadOnly Property Shape() As EOpeningShape

    ReadOnly Property Index() As Integer


    ReadOnly Property Center() As Vector2D


    ReadOnly Property dx() As Double


    ReadOnly Property dy() As Double


    Property OpeningType() As EOpeningType


    ''' <summary>
    ''' The given Opening from the Calculation Module
    ''' </summary>
    Property Opening() As IOpening
End Interface
End Namespace
