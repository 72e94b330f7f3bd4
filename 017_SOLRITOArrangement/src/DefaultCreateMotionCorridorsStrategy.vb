' Fills the shared motion-corridor list with straight and circular corridors that trace the
' outline of a column or steel shear head, in millimetres and centred on the origin.
' CreateCorridors fetches the list once from the studrail position service and keeps it. Each call
' clears the list, reads the current model from the view controller, and then dispatches on the
' unit case or on the shear head. The private builders only append to the list and rely on
' m_position being set first, so they must be reached through CreateCorridors.
Imports ASFrame.Extensions
Imports SOLRITO.Project
Imports SOLRITO.Contracts
Imports SellaVia.Math
Imports SellaVia.Measurement

Public Class DefaultCreateMotionCorridorsStrategy
  Implements ICreateMotionCorridors
#Region " Members "
  Private m_viewController As IViewController = Nothing
  Private m_serviceContainer As IApplicationService = Nothing
  ''' <summary>
  ''' Set on the first successful lookup; later calls reuse and clear this same list instead of
  ''' asking the service again.
  ''' </summary>
  Private m_motionCorridors As IMotionCorridors(Of IStudRail) = Nothing
  Private m_position As HDBPosition = Nothing
#End Region

#Region "Constructors "
  ''' <summary>
  ''' The view controller is resolved once here. CreateCorridors later casts its Model to
  ''' HDBPosition, so the model must be of that type when corridors are built.
  ''' </summary>
  Public Sub New(serviceContainer As IApplicationService)
    m_serviceContainer = serviceContainer
    m_viewController = serviceContainer.GetService(Of IViewController)
  End Sub
#End Region

#Region "Methods"

  Public Sub CreateCorridors() Implements ICreateMotionCorridors.CreateCorridors
    ' With no shear head given, the column's unit case alone decides the corridor shape.
    CreateCorridors(Nothing)
  End Sub

  Public Sub CreateCorridors(steelShearHead As ISSHProperties) Implements ICreateMotionCorridors.CreateCorridors
    If m_motionCorridors Is Nothing Then
      Dim studrailPositionService As IStudrailPositionService = m_serviceContainer.GetService(Of IStudrailPositionService)

      If studrailPositionService IsNot Nothing Then
        m_motionCorridors = studrailPositionService.MotionCorridors
      End If

      ' Without a service or a corridor list there is nowhere to write, so nothing is built.
      If m_motionCorridors Is Nothing Then Return

    End If
    ' Clearing first makes each call replace the corridors rather than add to them.
    m_motionCorridors.CorridorList.Clear()

    m_position = DirectCast(m_viewController.Model, HDBPosition)


    If steelShearHead Is Nothing Then
      ' Unit cases not listed here leave the list empty after the clear.
      Select Case m_position.Common.UnitCase
        Case EUnitCase.Typ_1, EUnitCase.Typ_2, EUnitCase.Typ_3, EUnitCase.Typ_4, EUnitCase.CRF4, EUnitCase.Typ_10
          CreateRectangleColumnCorridors()
        Case EUnitCase.Typ_5, EUnitCase.Typ_6, EUnitCase.Typ_7
          CreateCircleColumnCorridors()
        Case EUnitCase.Typ_11
          CreateOvalColumnCorridors()
      End Select
    Else
      CreateSteelShearHeadCorridors(steelShearHead)
    End If
  End Sub

#Region "privat"
  Private Sub CreateRectangleColumnCorridors()

    Dim sx As Double = m_position.Geometry.Column.a(Linear.mm) / 2
    Dim sy As Double = m_position.Geometry.Column.b(Linear.mm) / 2
    ' For CRF4 the column is treated as a square of side a, and b is ignored.
    If m_position.Common.UnitCase = EUnitCase.CRF4 Then
      sy = sx
    End If
    ' Typ_10 on a left or right edge swaps the half-widths, e.g. a=400, b=300 gives sx=150,
    ' sy=200.
    If m_position.Common.UnitCase = EUnitCase.Typ_10 And (m_position.Geometry.Column.IsEdgeLeft Or m_position.Geometry.Column.IsEdgeRight) Then
      Dim h As Double = sx
      sx = sy
      sy = h
    End If

    ' Sides are added counter-clockwise (bottom, right, top, left), and any side lying on a slab
    ' edge is skipped, so an edge column yields fewer than four corridors.
    If Not m_position.Geometry.Column.IsEdgeDown Then
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-sx, -sy), New Vector2D(sx, -sy)))
    End If


    If Not m_position.Geometry.Column.IsEdgeRight Then
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(sx, -sy), New Vector2D(sx, sy)))
    End If
    If Not m_position.Geometry.Column.IsEdgeUp Then
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(sx, sy), New Vector2D(-sx, sy)))
    End If
    If Not m_position.Geometry.Column.IsEdgeLeft Then
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-sx, sy), New Vector2D(-sx, -sy)))
    End If
  End Sub

  Private Sub CreateCircleColumnCorridors()

    Dim radius As Double = m_position.Geometry.Column.a(Linear.mm) / 2
    ' A single corridor around the origin with radius a/2; b is not used.
    m_motionCorridors.CorridorList.Add(New RotateCorridor(New Vector2D(), radius))

  End Sub

  ''' <summary>
  ''' The head is treated as a square of side A, so sx equals sy, and all four sides are always
  ''' added.
  ''' </summary>
  Private Sub CreateSteelShearHeadCorridors(steelShearHead As ISSHProperties)
    Dim sx As Double = steelShearHead.A(Linear.mm) / 2
    Dim sy As Double = steelShearHead.A(Linear.mm) / 2

    m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-sx, -sy), New Vector2D(sx, -sy)))
    m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(sx, -sy), New Vector2D(sx, sy)))
    m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(sx, sy), New Vector2D(-sx, sy)))
    m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-sx, sy), New Vector2D(-sx, -sy)))

  End Sub

  Private Sub CreateOvalColumnCorridors()
    ' Axes within 0.001 mm of each other count as equal and produce a plain circle.
    If Math.Abs(m_position.Geometry.Column.a(Linear.mm) - m_position.Geometry.Column.b(Linear.mm)) < 0.001 Then
      CreateCircleColumnCorridors()
      Return
    End If

    ' Wide oval, e.g. a=600, b=400 gives x=100, y=200. The corridors are a bottom straight from
    ' (-100,-200) to (100,-200), an arc of radius 200 centred at (100,0) from 270 to 90 degrees,
    ' the top straight back, and an arc centred at (-100,0) from 90 to 270.
    If m_position.Geometry.Column.a(Linear.mm) >= m_position.Geometry.Column.b(Linear.mm) Then
      Dim x As Double = (m_position.Geometry.Column.a(Linear.mm) - m_position.Geometry.Column.b(Linear.mm)) / 2
      Dim y As Double = m_position.Geometry.Column.b(Linear.mm) / 2

      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-x, -y), New Vector2D(x, -y)))
      m_motionCorridors.CorridorList.Add(New RotateCorridor(New Vector2D(x, 0), m_position.Geometry.Column.b(Linear.mm) / 2, 270, 90))
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(x, y), New Vector2D(-x, y)))
      m_motionCorridors.CorridorList.Add(New RotateCorridor(New Vector2D(-x, 0), m_position.Geometry.Column.b(Linear.mm) / 2, 90, 270))
    Else
      ' Tall oval: the straights run vertically at x=±a/2, and the arcs of radius a/2 sit at
      ' (0,±y), the lower one from 180 to 0 degrees and the upper one from 0 to 180.
      Dim x As Double = m_position.Geometry.Column.a(Linear.mm) / 2
      Dim y As Double = (m_position.Geometry.Column.b(Linear.mm) - m_position.Geometry.Column.a(Linear.mm)) / 2

      m_motionCorridors.CorridorList.Add(New RotateCorridor(New Vector2D(0, -y), m_position.Geometry.Column.a(Linear.mm) / 2, 180, 0))
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(x, -y), New Vector2D(x, y)))
      m_motionCorridors.CorridorList.Add(New RotateCorridor(New Vector2D(0, y), m_position.Geometry.Column.a(Linear.mm) / 2, 0, 180))
      m_motionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-x, y), New Vector2D(-x, -y)))
    End If
  End Sub

#End Region

#End Region


End Class
