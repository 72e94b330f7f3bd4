' Arc of a perimeter defined by MPoint, a radius and start and end angles, each read or set in a
' caller-chosen unit. Angle, length and the two end points are read-only.
Imports System.ComponentModel
Imports SellaVia
Imports SellaVia.Measurement
Imports SellaVia.Math

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IPerimeterArc
    Property MPoint As PointD

    ''' <summary>
    ''' Default indexer: arc(unit) is the Radius.
    ''' </summary>
    Default Property Radius(ByVal unit As MeasurementUnit(Of Linear)) As Double

    Property StartAngle(ByVal unit As MeasurementUnit(Of Degree)) As Double
    Property EndAngle(ByVal unit As MeasurementUnit(Of Degree)) As Double
    ReadOnly Property Angle(ByVal unit As MeasurementUnit(Of [Degree])) As Double

    ''' <summary>
    ''' Lower-case length matches IPerimeter; VB is case-insensitive, so callers may write Length.
    ''' </summary>
    ReadOnly Property length(ByVal unit As MeasurementUnit(Of Linear)) As Double

    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property StartPoint As PointD
    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property EndPoint As PointD

End Interface
