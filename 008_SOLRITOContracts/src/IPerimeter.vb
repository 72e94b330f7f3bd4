' Perimeter identified by ID. Its length and deltaU are read in a caller-chosen linear unit, and
' it has gross and net outlines as line-arc sets plus a collision flag. Clear and the inherited
' Refresh act on it.
Imports System.ComponentModel
Imports SellaVia.Common
Imports SellaVia.Measurement

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IPerimeter
    Inherits IRefresh

    ReadOnly Property ID As String
    Sub Clear()

    ''' <summary>
    ''' Default indexer: perimeter(unit) returns length.
    ''' </summary>
    Default ReadOnly Property length(ByVal unit As MeasurementUnit(Of Linear)) As Double
    ReadOnly Property deltaU(ByVal unit As MeasurementUnit(Of Linear)) As Double

    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property Gross As IPerimeterLineArcs
    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property Net As IPerimeterLineArcs

    ReadOnly Property HasCollisions As Boolean
End Interface
