Imports SOLRITO.Contracts
Imports SellaVia.Math

''' <summary>
''' The corridors the stud rails are moved in: a rail dragged to a point goes to the nearest
''' point of a corridor and turns to the corridor's direction there.
''' </summary>
Public Class MotionCorridors
    Implements IMotionCorridors(Of IStudRail)

    Private ReadOnly m_corridorList As New List(Of ICorridor)

    Public ReadOnly Property CorridorList As List(Of ICorridor) Implements IMotionCorridors.CorridorList
        Get
            Return m_corridorList
        End Get
    End Property

    ''' <summary>
    ''' Moves the rail to the corridor point nearest to movePoint, or to the rail's insert point
    ''' shifted by dx, dy when no point is given. False when no corridor reaches the point.
    ''' </summary>
    Public Function MoveStudRail(studRail As IStudRail, dx As Double, dy As Double, movePoint As Vector2D) As Boolean Implements IMotionCorridors(Of IStudRail).MoveStudRail
        Dim target As Vector2D = If(movePoint, studRail.InsertPoint + New Vector2D(dx, dy))
        Dim distance As Double = Double.MaxValue
        Dim plumbPoint As Vector2D = Nothing
        Dim direction As Vector2D = Nothing
        For Each corridor As ICorridor In m_corridorList
            Dim directionInLoop As Vector2D = Nothing
            Dim pointInLoop As Vector2D = corridor.GetPlumbPointOnSection(target, directionInLoop)
            If pointInLoop IsNot Nothing AndAlso (pointInLoop - target).Abs < distance Then
                distance = (pointInLoop - target).Abs
                plumbPoint = pointInLoop
                direction = directionInLoop
            End If
        Next
        If plumbPoint Is Nothing Then Return False
        DirectCast(studRail, Studrail).MoveDrive(plumbPoint.X, plumbPoint.Y, If(direction, studRail.Direction).Angle)
        Return True
    End Function

    ''' <summary> Turns the rail about its insert point towards movePoint. </summary>
    Public Function RotateStudRail(studRail As IStudRail, dx As Double, dy As Double, movePoint As Vector2D) As Boolean Implements IMotionCorridors(Of IStudRail).RotateStudRail
        Dim target As Vector2D = If(movePoint, studRail.InsertPoint + studRail.Direction + New Vector2D(dx, dy))
        Dim direction As Vector2D = target - studRail.InsertPoint
        If direction.Abs < 0.0001 Then Return False
        DirectCast(studRail, Studrail).MoveDrive(studRail.InsertPoint.X, studRail.InsertPoint.Y, direction.Angle)
        Return True
    End Function

End Class
