Imports SOLRITO.Contracts
Imports SellaVia.Math

''' <summary>
''' An arc of a circle around Midpoint from StartAngle to EndAngle in degrees, counter-clockwise;
''' with no angles given it is the full circle. Rails in it point outward from the midpoint.
''' </summary>
Public Class RotateCorridor
  Implements IRotateCorridor

  Private _Midpoint As Vector2D
  Private _Radius As Double
  Private _StartAngle As Double
  Private _EndAngle As Double

  ' The start wrapped into [0, 360) and the sweep; a sweep of exactly 360 stays a full circle.
  Private _calStartAngle As Double
  Private _calSweep As Double

  Public Sub New(midpoint As Vector2D, radius As Double)
    Me.New(midpoint, radius, 0, 360)
  End Sub

  Public Sub New(midpoint As Vector2D, radius As Double, startAngle As Double, endAngle As Double)
    _Midpoint = midpoint
    _Radius = radius
    _StartAngle = startAngle
    _EndAngle = endAngle
    SetCalAngles()
    SetStartEndVec()
  End Sub

  Public Property StartVec As Vector2D Implements ICorridor.StartVec
  Public Property EndVec As Vector2D Implements ICorridor.EndVec

  Public Property Midpoint As Vector2D Implements IRotateCorridor.Midpoint
    Get
      Return _Midpoint
    End Get
    Set(value As Vector2D)
      _Midpoint = value
      SetStartEndVec()
    End Set
  End Property

  Public Property Radius As Double Implements IRotateCorridor.Radius
    Get
      Return _Radius
    End Get
    Set(value As Double)
      _Radius = value
      SetStartEndVec()
    End Set
  End Property

  Public Property StartAngle As Double Implements IRotateCorridor.StartAngle
    Get
      Return _StartAngle
    End Get
    Set(value As Double)
      _StartAngle = value
      SetCalAngles()
      SetStartEndVec()
    End Set
  End Property

  Public Property EndAngle As Double Implements IRotateCorridor.EndAngle
    Get
      Return _EndAngle
    End Get
    Set(value As Double)
      _EndAngle = value
      SetCalAngles()
      SetStartEndVec()
    End Set
  End Property

  ''' <summary>
  ''' Projects p radially onto the circle; the point counts only inside the arc. The direction
  ''' handed back points outward from the midpoint, Nothing when there is no point.
  ''' </summary>
  Public Function GetPlumbPointOnSection(p As Vector2D, ByRef studRailDirectionPlumbPointToP As Vector2D) As Vector2D Implements ICorridor.GetPlumbPointOnSection
    Dim result As Vector2D = VectorGeo.GetPointOnLineWithDistance(_Midpoint, p, _Radius)
    If result IsNot Nothing AndAlso IsPointInSector(result) Then
      studRailDirectionPlumbPointToP = result - _Midpoint
      studRailDirectionPlumbPointToP.Normalize()
      Return result
    End If
    studRailDirectionPlumbPointToP = Nothing
    Return Nothing
  End Function

  Private Sub SetCalAngles()
    _calStartAngle = _StartAngle
    _calSweep = _EndAngle - _StartAngle
    If _calStartAngle <> 360 Then _calStartAngle = _calStartAngle Mod 360
    If _calSweep <> 360 Then _calSweep = _calSweep Mod 360
    If _calStartAngle < 0 Then _calStartAngle += 360
    If _calSweep < 0 Then _calSweep += 360
  End Sub

  Private Sub SetStartEndVec()
    If _Midpoint Is Nothing Then Return
    StartVec = New Vector2D(_Radius, 0)
    StartVec.Rotate(_StartAngle)
    StartVec.Translate(_Midpoint.X, _Midpoint.Y)
    EndVec = New Vector2D(_Radius, 0)
    EndVec.Rotate(_EndAngle)
    EndVec.Translate(_Midpoint.X, _Midpoint.Y)
  End Sub

  Private Function IsPointInSector(p As Vector2D) As Boolean
    Dim angle As Double = ((p - _Midpoint).Angle - _calStartAngle) Mod 360.0
    If angle < 0 Then angle += 360
    Return angle <= _calSweep
  End Function

End Class
