' Lays out HDB-S studrail insert points on both sides of a profile of width t and registers
' matching straight motion corridors. CreatePositions resets the supplied list to a single "HDB-S"
' group, fills the positive-x side and clears the service's corridors. AddPositions then appends
' the negative-x side to that first group and adds a second corridor, so it is meant to follow
' CreatePositions. Plumb alignment stacks ny rails along y at spacing sb, while Parallel spreads
' rails along x at spacing sa.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Math

Public Class DefaultStudrailPositionsStrategyHDBS
  Implements IStudrailPositionsStrategyHDBS


#Region " >members "
  Private m_serviceContainer As IApplicationService
  Private m_Position As IPositionHDBS
#End Region

#Region "Constructor"
  Public Sub New(serviceContainer As IApplicationService)
    m_serviceContainer = serviceContainer
  End Sub

#End Region

#Region "Methods"


  Public Sub Init(position As IPositionHDBS) Implements IStudrailPositionsStrategyHDBS.Init
    m_Position = position
  End Sub

  ''' <summary>
  ''' Holds the list last passed in, so both methods modify the caller's list in place.
  ''' </summary>
  Private _ListOfStudrailPositions As List(Of IStudrailPositions)
  Public Sub CreatePositions(ByVal listOfStudrailPositions As List(Of IStudrailPositions), arrangementHDBS As HDBS.EAnchorAlignment, t As Double, sa As Double, sb As Double, lA As Double, beff As Double, sumAnchorCounts As Integer, ny As Integer) Implements IStudrailPositionsStrategyHDBS.CreatePositions
    _ListOfStudrailPositions = listOfStudrailPositions
    ' Existing groups are discarded, so the list ends with exactly one group.
    _ListOfStudrailPositions.Clear()
    Dim positions As New StudrailPositions("HDB-S")
    _ListOfStudrailPositions.Add(positions)


    Select Case arrangementHDBS
      Case EAnchorAlignment.Plumb
        Dim studrailDistance As Double = sb
        Dim count As Integer = ny
        ' Starts one step below the first rail so that the pre-increment in the loop lands on it;
        ' e.g. ny=3, sb=200 gives y = -200, 0, 200, centred on zero.
        Dim posY As Double = -(count - 1) * studrailDistance / 2 - studrailDistance
        ' Rails sit on the right face at x=t/2 and point in +x.
        Dim posX As Double = t / 2
        For i As Integer = 1 To count
          posY += studrailDistance
          Dim newPosition As New StudrailPosition(New Vector2D(posX, posY), New Vector2D(1, 0))
          positions.PositionList.Add(newPosition)
        Next
      Case EAnchorAlignment.Parallel
        Dim anchorDistance As Double = sa
        ' The count is RoundUp((lA - sa/2)/sa) + 1, and Math.Max keeps at least one rail.
        Dim count As Integer = Math.Max(1, MathPlus.RoundUp(Of Integer)((lA - anchorDistance / 2) / anchorDistance) + 1)
        ' All Parallel rails share one y, set below zero by half of sumAnchorCounts*sb, and all
        ' point in +y.
        Dim posY As Double = -sumAnchorCounts * sb / 2
        ' Begins half a spacing before t/2 so that, after the pre-increment, the first rail sits
        ' at t/2 + sa/2.
        Dim posX As Double = t / 2 - anchorDistance / 2
        For i As Integer = 1 To count
          posX += anchorDistance
          Dim newPosition As New StudrailPosition(New Vector2D(posX, posY), New Vector2D(0, 1))
          positions.PositionList.Add(newPosition)
        Next
    End Select


    'Ein mal mit Service 
    Dim studrailPositionService As IStudrailPositionService = m_serviceContainer.GetService(Of IStudrailPositionService)
    If studrailPositionService IsNot Nothing Then
      ' Corridors from earlier layouts are dropped here; AddPositions later appends without
      ' clearing.
      studrailPositionService.MotionCorridors.CorridorList.Clear()

      Select Case arrangementHDBS
        Case EAnchorAlignment.Plumb
          ' The Plumb corridor runs vertically at x=t/2 from the first rail to the last. It
          ' indexes PositionList(0), so ny must be at least 1.
          studrailPositionService.MotionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(t / 2, positions.PositionList(0).InsertPoint.Y), New Vector2D(t / 2, positions.PositionList(positions.PositionList.Count - 1).InsertPoint.Y)))
        Case EAnchorAlignment.Parallel

          ' The Parallel corridor lies at y=(beff - sumAnchorCounts*sb)/2 and runs from the last
          ' rail's x back to the first rail's x.
          Dim linePosition As Double = (beff - sumAnchorCounts * sb) / 2
          studrailPositionService.MotionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(positions.PositionList(positions.PositionList.Count - 1).InsertPoint.X, linePosition), New Vector2D(positions.PositionList(0).InsertPoint.X, linePosition)))
      End Select
    End If
  End Sub

  Public Sub AddPositions(ByVal listOfStudrailPositions As List(Of IStudrailPositions), ByVal arrangementHDBS As HDBS.EAnchorAlignment, ByVal t As Double, ByVal sa As Double, ByVal sb As Double, ByVal lA As Double, ByVal beff As Double, ByVal sumAnchorCounts As Integer, ByVal ny As Integer) Implements IStudrailPositionsStrategyHDBS.AddPositions
    _ListOfStudrailPositions = listOfStudrailPositions

    Dim positions As StudrailPositions
    ' An empty list gets a fresh group; otherwise the first group is cast to StudrailPositions and
    ' extended.
    If _ListOfStudrailPositions.Count = 0 Then
      positions = New StudrailPositions("HDB-S")
      _ListOfStudrailPositions.Add(positions)
    Else
      positions = DirectCast(_ListOfStudrailPositions(0), StudrailPositions)
    End If
    ' The count taken before adding is the index of the first rail this call appends, and it is
    ' used for the corridor endpoints.
    Dim listcount As Integer = positions.PositionList.Count

    Select Case arrangementHDBS
      Case EAnchorAlignment.Plumb
        Dim studrailDistance As Double = sb
        Dim count As Integer = ny
        Dim posY As Double = -(count - 1) * studrailDistance / 2 - studrailDistance
        ' Mirrors CreatePositions: rails sit on the left face at x=-t/2 and point in -x.
        Dim posX As Double = -t / 2
        For i As Integer = 1 To count
          posY += studrailDistance
          Dim newPosition As New StudrailPosition(New Vector2D(posX, posY), New Vector2D(-1, 0))
          positions.PositionList.Add(newPosition)
        Next
      Case EAnchorAlignment.Parallel
        Dim anchorDistance As Double = sa
        ' Unlike CreatePositions, there is no Math.Max floor here, so the count follows the
        ' formula directly.
        Dim count As Integer = MathPlus.RoundUp(Of Integer)((lA - anchorDistance / 2) / anchorDistance) + 1
        Dim posY As Double = -sumAnchorCounts * sb / 2
        ' Mirrored start: the first rail lands at -(t/2 + sa/2) and later ones step further in -x,
        ' while the direction stays +y.
        Dim posX As Double = -(t / 2 - anchorDistance / 2)
        For i As Integer = 1 To count
          posX -= anchorDistance
          Dim newPosition As New StudrailPosition(New Vector2D(posX, posY), New Vector2D(0, 1))
          positions.PositionList.Add(newPosition)
        Next
    End Select

    Dim studrailPositionService As IStudrailPositionService = m_serviceContainer.GetService(Of IStudrailPositionService)
    If studrailPositionService IsNot Nothing Then
      Select Case arrangementHDBS
        Case EAnchorAlignment.Plumb
          ' The corridor spans from the last appended rail to the first rail this call added, at
          ' x=-t/2. Corridors already in the list are kept.
          studrailPositionService.MotionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(-t / 2, positions.PositionList(positions.PositionList.Count - 1).InsertPoint.Y), New Vector2D(-t / 2, positions.PositionList(listcount).InsertPoint.Y)))
        Case EAnchorAlignment.Parallel
          Dim linePosition As Double = (beff - sumAnchorCounts * sb) / 2
          studrailPositionService.MotionCorridors.CorridorList.Add(New TranslateCorridor(New Vector2D(positions.PositionList(listcount).InsertPoint.X, linePosition), New Vector2D(positions.PositionList(positions.PositionList.Count - 1).InsertPoint.X, linePosition)))
      End Select
    End If
  End Sub

#End Region


End Class
