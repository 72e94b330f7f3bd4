Imports System.ComponentModel
Imports System.Drawing
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.Geometry
Imports ASFrame.Extensions
Imports SellaVia.Measurement
Imports SellaVia.Math

''' <summary> One sided line in a perimeter </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IPerimeterLine
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Property StartPoint() As PointD

    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Property EndPoint() As PointD

    ''' <summary>
    ''' Default property, so line(unit) reads the length in the requested unit without naming
    ''' the member.
    ''' </summary>
    Default ReadOnly Property length(unit As MeasurementUnit(Of Linear)) As Double
End Interface

''' <summary> Global geometry object of an obstacle or a calculation perimeter. </summary>

<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IPerimeterLineArcs
    Inherits IRefresh

    Sub Clear()

    ''' <summary> <see cref="IPerimeterLine"/> basis of the following points. </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    ReadOnly Property LineList() As List(Of IPerimeterLine)

    ''' <summary> <see cref="IPerimeterArc"/> when no arc exists the list is empty. </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    ReadOnly Property ArcList() As List(Of IPerimeterArc)

    ''' <summary> Perimeter length </summary>
    Default ReadOnly Property length(unit As MeasurementUnit(Of Linear)) As Double

    ''' <summary>
    ''' Nested lists: each inner list is one point sequence, and an empty outer list holds no
    ''' points at all.
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    ReadOnly Property PointsLists() As List(Of List(Of PointD))

    ''' <summary>
    ''' RectangleF stores Single values while the points are PointD; Single keeps about 7
    ''' significant digits, so 12345.678 comes back as about 12345.68.
    ''' </summary>
    ReadOnly Property Bounds As RectangleF


End Interface

''' <summary> An observer and factory for the global perimeter, obstacle and ... perimeter ... </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IPerimeterService
    Inherits IService
    Inherits System.ComponentModel.INotifyPropertyChanged

    Sub Clear()

    ''' <summary>
    ''' ReadOnly fixes only the reference; callers can still add or remove perimeters in the
    ''' returned List.
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    ReadOnly Property PerimeterList As List(Of IPerimeter)

    ReadOnly Property PerimeterCalculation As IPerimeterCalculation

    ''' <summary>
    ''' Default property: service(id) looks up a perimeter by its string id.
    ''' </summary>
    Default ReadOnly Property Item(id As String) As IPerimeter
End Interface
