' A straight section from StartVector to EndVector. DirectionVector is read-only and derived by
' implementers. The converter attributes let property grids expand the vectors.
Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Friend Interface ILineSection
    Inherits ISection

    <TypeConverter(GetType(ExpandableObjectConverter))>
    Property StartVector As SellaVia.Math.Vector2D
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Property EndVector As SellaVia.Math.Vector2D

    ReadOnly Property DirectionVector As SellaVia.Math.UnitVector2D

End Interface
