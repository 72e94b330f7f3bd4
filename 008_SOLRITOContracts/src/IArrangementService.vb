Imports System.ComponentModel
Imports SellaVia.Math
Imports SellaVia.Measurement

''' <summary>Arranges the stud rails of the current position and lets the user edit them.</summary>
Public Interface IArrangementService
    Inherits IService
    Inherits INotifyPropertyChanged

    ReadOnly Property Name As String
    Property Automatic As Boolean
    Property IsFrozen As Boolean
    ''' <summary>
    ''' Of the same IRailList type as a position's RailList.
    ''' </summary>
    ReadOnly Property StudRailList As IRailList

    ''' <summary>
    ''' MoveStudRail and RotateStudRail take the same arguments, an offset dx, dy and a point, and
    ''' report their outcome as a Boolean.
    ''' </summary>
    Function MoveStudRail(studRail As IStudRail, dx As Double, dy As Double, movePoint As Vector2D) As Boolean
    Function RotateStudRail(studRail As IStudRail, dx As Double, dy As Double, movePoint As Vector2D) As Boolean
    Sub DragDropStudRail()
    ''' <summary>
    ''' Elements are passed as Object, so the implementing service decides which kinds it handles.
    ''' </summary>
    Function RemoveElement(element As Object) As Boolean
    Function InsertElement(element As Object, referenceElement As Object) As Boolean
    ''' <summary>
    ''' The unit argument sets the linear unit in which the distance is returned.
    ''' </summary>
    Function GetMaxTangentialDistanceInSide(unit As MeasurementUnit(Of Linear)) As Double
    Function GetMaxTangentialDistanceOutSide(unit As MeasurementUnit(Of Linear)) As Double

End Interface
