' Motion corridors are segments between StartVec and EndVec, collected in CorridorList. The
' generic variant adds moving or rotating an element of ElementType by dx and dy relative to a
' move point. Each of these calls returns a Boolean.
Imports System.ComponentModel

Public Interface IMotionCorridors

    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property CorridorList As List(Of ICorridor)

End Interface


<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IMotionCorridors(Of ElementType)
    Inherits IMotionCorridors

    Function MoveStudRail(ByVal studRail As ElementType, ByVal dx As Double, ByVal dy As Double, ByVal movePoint As SellaVia.Math.Vector2D) As Boolean
    Function RotateStudRail(ByVal studRail As ElementType, ByVal dx As Double, ByVal dy As Double, ByVal movePoint As SellaVia.Math.Vector2D) As Boolean

End Interface

Public Interface ICorridor
    Property StartVec As SellaVia.Math.Vector2D
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Property EndVec As SellaVia.Math.Vector2D
    ''' <summary>
    ''' Returns a Vector2D for point p and hands a second vector back through the ByRef argument, so
    ''' pass a variable to receive it.
    ''' </summary>
    Function GetPlumbPointOnSection(ByVal p As SellaVia.Math.Vector2D, ByRef studRailDirectionPlumbPointToP As SellaVia.Math.Vector2D) As SellaVia.Math.Vector2D
End Interface
