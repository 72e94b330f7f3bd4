' Represents a straight corridor between two points and projects points onto it. The constructor
' caches the Normal of end minus start. GetPlumbPointOnSection returns the projection from
' VectorGeo together with that cached vector through its ByRef argument.
Imports SOLRITO.Contracts
Imports SellaVia.Math

Public Class TranslateCorridor
  Implements ITranslateCorridor, ICorridor

#Region "Properties"


  Private _StartVec As Vector2D
  Public Property StartVec As Vector2D Implements ITranslateCorridor.StartVec, ICorridor.StartVec
    Get
      Return _StartVec
    End Get
    Set(ByVal value As Vector2D)
      _StartVec = value
    End Set
  End Property

  Private _EndVec As Vector2D
  Public Property EndVec As Vector2D Implements ITranslateCorridor.EndVec, ICorridor.EndVec
    Get
      Return _EndVec
    End Get
    Set(ByVal value As Vector2D)
      _EndVec = value
    End Set
  End Property

  ''' <summary>
  ''' Computed once in the constructor; setting StartVec or EndVec later does not update it.
  ''' </summary>
  Private _studRailDirection As Vector2D
#End Region

#Region "Constructors"
  Public Sub New(startVec As Vector2D, endVec As Vector2D)

    _StartVec = startVec
    _EndVec = endVec

    ' With either end Nothing, the cached vector stays Nothing.
    If _StartVec IsNot Nothing And _EndVec IsNot Nothing Then
      _studRailDirection = (_EndVec - _StartVec).Normal
    End If

  End Sub
#End Region

#Region "Methods"

  Public Function GetPlumbPointOnSection(p As Vector2D, ByRef studRailDirectionPlumbPointToP As Vector2D) As Vector2D Implements ITranslateCorridor.GetPlumbPointOnSection, ICorridor.GetPlumbPointOnSection
    Dim plumbPoint As Vector2D = VectorGeo.GetPlumbPointOnSection(StartVec, EndVec, p)

    ' When VectorGeo finds no plumb point, the ByRef vector is set to Nothing, so callers get
    ' Nothing in both outputs.
    If plumbPoint IsNot Nothing Then
      studRailDirectionPlumbPointToP = _studRailDirection
      Return plumbPoint
    End If

    studRailDirectionPlumbPointToP = Nothing
    Return plumbPoint
  End Function

#End Region

End Class
