' Describes contour segments keyed by a position x, with a straight subclass and an arc subclass
' that carry their geometry and compute their length. ConturPoint orders instances by x through
' IComparable, so a list of mixed segments can be sorted along the contour. LineConturPoint stores
' start and end points. ArcConturPoint stores a start point, a midpoint, a radius, and start and
' end angles in degrees.
Imports SellaVia.Math

''' <summary>
''' Contour point with x-position 0 to 2*C_h according to Figure 4‑2 from the Ankerfibel.
''' </summary>
Public Class ConturPoint
  Implements IComparable(Of ConturPoint)


#Region "Properties"

#Region "Properties x of Class ConturPoint"
  Private _x As Double
  Public Property x As Double
    Get
      Return _x
    End Get
    Set(ByVal value As Double)
      _x = value
    End Set
  End Property

#End Region

#End Region
#Region "IComparable Members"


  ''' <summary>
  ''' The comparison uses only x, so segments with equal x compare as equal whatever their geometry.
  ''' other must not be Nothing.
  ''' </summary>
  Function CompareTo(other As ConturPoint) As Integer Implements IComparable(Of ConturPoint).CompareTo
    Return Me._x.CompareTo(other.x)
  End Function
#End Region

#Region "Constructor"
  Public Sub New()
  End Sub

  Public Sub New(x As Double)
    Me.New()

    Me.x = x
  End Sub
#End Region


End Class
''' <summary>
''' Ausdehung eines geraden Teilstücks
''' </summary>
Public Class LineConturPoint
  Inherits ConturPoint
#Region "Properties"

#Region "Properties Startpoint Of Class LineConturPoint"
  Private _Startpoint As Vector2D
  ''' <summary>
  ''' The property is read-only, but the constructor writes X and Y through it, so the vector it
  ''' returns can still be changed.
  ''' </summary>
  Public ReadOnly Property Startpoint As Vector2D
    Get
      Return _Startpoint
    End Get
  End Property
#End Region

#Region "Properties Endpoint Of Class LineConturPoint"
  Private _Endpoint As Vector2D
  Public ReadOnly Property Endpoint As Vector2D
    Get
      Return _Endpoint
    End Get
  End Property
#End Region

#Region "Read only Property Length Of Class LineConturPoint"
  ''' <summary>
  ''' Euclidean distance between the points, e.g. (0,0) to (3,4) gives 5.
  ''' </summary>
  Public ReadOnly Property Length As Double
    Get
      Return Math.Sqrt((Me._Endpoint.X - Me._Startpoint.X) ^ 2 + (Me._Endpoint.Y - Me._Startpoint.Y) ^ 2)
    End Get
  End Property
#End Region
#End Region

#Region "Constructor"
  Public Sub New()
    MyBase.New()

    ' The vectors must exist before the five-argument constructor writes coordinates into them
    ' through the properties.
    _Startpoint = New Vector2D
    _Endpoint = New Vector2D
  End Sub
  Public Sub New(x As Double, startpointX As Double, startpointY As Double, endpointX As Double, endpointY As Double)
    MyBase.New()

    _Startpoint = New Vector2D
    _Endpoint = New Vector2D
    Me.x = x
    Me.Startpoint.X = startpointX
    Me.Startpoint.Y = startpointY
    Me.Endpoint.X = endpointX
    Me.Endpoint.Y = endpointY
  End Sub

#End Region

End Class

''' <summary>
''' Ausdehung eines gebogenen Teilstücks
''' </summary>
Public Class ArcConturPoint
  Inherits ConturPoint

#Region "Properties"
  Private _Startpoint As Vector2D
  ''' <summary>
  ''' Startpunkt des Bogen
  ''' </summary>
  Public ReadOnly Property Startpoint As Vector2D
    Get
      Return _Startpoint
    End Get
  End Property
  Private _Midpoint As Vector2D
  Public ReadOnly Property Midpoint As Vector2D
    Get
      Return _Midpoint
    End Get
  End Property
  ''' <summary>
  ''' Radius des Bogen
  ''' </summary>
  Private _Radius As Double
  Public Property Radius As Double
    Get
      Return _Radius
    End Get
    Set(ByVal value As Double)
      _Radius = value
    End Set
  End Property
  ''' <summary>
  ''' Starwinkel des Bogen
  ''' </summary>
  Private _StartAngleDEG As Double
  Public Property StartAngleDEG As Double
    Get
      Return _StartAngleDEG
    End Get
    Set(ByVal value As Double)
      _StartAngleDEG = value
    End Set
  End Property
  ''' <summary>
  ''' Winkel des Endpunkts in Grad auf der Mittellinie bezogen auf einen rechten winkel (Hochpunkt)
  ''' </summary>
  Private _EndAngleDEG As Double
  Public Property EndAngleDEG As Double
    Get
      Return _EndAngleDEG
    End Get
    Set(ByVal value As Double)
      _EndAngleDEG = value
    End Set
  End Property
#End Region

#Region "Read only Property Length Of Class ArcConturPoint"
  Public ReadOnly Property Length As Double
    Get
      ' Arc length from the angle span, e.g. radius 100 from 0 to 90 degrees gives 2π·100·90/360 ≈
      ' 157.08. VB Mod keeps the sign of the dividend, so an end angle below the start gives a
      ' negative value, and a span of exactly 360 gives 0.
      Return ((Math.PI * (2 * Me._Radius)) * ((Me._EndAngleDEG - Me._StartAngleDEG) Mod 360)) / 360
    End Get
  End Property
#End Region

#Region "Constructor"
  Public Sub New()
    MyBase.New()

    ' No end point is stored; the arc's extent comes only from its angles.
    _Startpoint = New Vector2D
    _Midpoint = New Vector2D
  End Sub
  Public Sub New(x As Double, startpointX As Double, startpointY As Double, radius As Double, midpointX As Double, midpointY As Double, startAngleDEG As Double, endAngleDEG As Double)
    MyBase.New()

    _Startpoint = New Vector2D
    _Midpoint = New Vector2D
    Me.x = x
    Me.Startpoint.X = startpointX
    Me.Startpoint.Y = startpointY
    Me.Radius = radius
    Me.Midpoint.X = midpointX
    Me.Midpoint.Y = midpointY
    Me.StartAngleDEG = startAngleDEG
    Me.EndAngleDEG = endAngleDEG
  End Sub

#End Region

End Class
