Imports ASFrame.Extensions
Imports SellaVia.Common
Imports SellaVia.Math
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Project

''' <summary>
''' The stud rail positions of the current position, by name, as the strategies of the factory
''' make them for the calculation: the default arrangement by name, a fixed count of rails, the
''' arrangement the user changed by hand, and the HDB-S rows. It also holds the breakpoints of
''' direct editing and the motion corridors the rails are moved in.
''' </summary>
Public Class StudrailPositionService
    Implements IStudrailPositionService

    Private ReadOnly m_strategieFactory As IStudrailPositionsStrategieFactory
    Private m_serviceContainer As IApplicationService
    Private m_viewController As IViewController
    Private ReadOnly m_listOfStudrailPositions As New List(Of IStudrailPositions)
    Private ReadOnly m_listOfBreakpointPosition As New List(Of IBreakpointPosition)
    Private ReadOnly m_motionCorridors As New MotionCorridors

    Public Sub New(strategieFactory As IStudrailPositionsStrategieFactory)
        m_strategieFactory = strategieFactory
    End Sub

#Region "IService"
    Public Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements SOLRITO.Contracts.IService.OnApplicationServiceLoadFinished
        m_serviceContainer = sender
        m_viewController = sender.GetService(Of IViewController)()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
#End Region

    ''' <summary>
    ''' Diagonal rails per column corner of the default arrangements: 2, as the kernels set it
    ''' before Create, also for those that set none (SIA 262, SIA 262:2013).
    ''' </summary>
    Public Property MaxDiagonalsCount As Integer = 2 Implements IStudrailPositionService.MaxDiagonalsCount

    ''' <summary>
    ''' The position's arrangement was changed by hand (moved, inserted or removed rails): the
    ''' arrangement service stores that as IsSafeArrangement of the position.
    ''' </summary>
    Public ReadOnly Property IsArrangementManipulated As Boolean Implements IStudrailPositionService.IsArrangementManipulated
        Get
            Dim position As HDBPosition = CurrentPosition()
            Return position IsNot Nothing AndAlso position.Arrangement.IsSafeArrangement
        End Get
    End Property

    Public ReadOnly Property ListOfStudrailPositions As List(Of IStudrailPositions) Implements IStudrailPositionService.ListOfStudrailPositions
        Get
            Return m_listOfStudrailPositions
        End Get
    End Property

    Public ReadOnly Property ListOfBreakpointPosition As List(Of IBreakpointPosition) Implements IStudrailPositionService.ListOfBreakpointPosition
        Get
            Return m_listOfBreakpointPosition
        End Get
    End Property

    Public ReadOnly Property MotionCorridors As IMotionCorridors(Of IStudRail) Implements IStudrailPositionService.MotionCorridors
        Get
            Return m_motionCorridors
        End Get
    End Property

    ''' <summary>
    ''' The largest gap between neighbouring rails, measured between the points at
    ''' distanceFromInsertPoint along each rail; rails are taken around the column in the order of
    ''' their angle, and a breakpoint between two rails splits that gap.
    ''' </summary>
    Public Function GetMaxTangentialDistance(studrailPositions As IStudrailPositions, distanceFromInsertPoint As Double) As Double Implements IStudrailPositionService.GetMaxTangentialDistance
        Dim distances As List(Of Double) = TangentialDistances(studrailPositions, distanceFromInsertPoint)
        Return If(distances.Count = 0, 0, distances.Max())
    End Function

    Public Function GetMinTangentialDistance(studrailPositions As IStudrailPositions, distanceFromInsertPoint As Double) As Double Implements IStudrailPositionService.GetMinTangentialDistance
        Dim distances As List(Of Double) = TangentialDistances(studrailPositions, distanceFromInsertPoint)
        Return If(distances.Count = 0, 0, distances.Min())
    End Function

    Private Function TangentialDistances(studrailPositions As IStudrailPositions, distanceFromInsertPoint As Double) As List(Of Double)
        Dim positions As New List(Of IStudrailPosition)(studrailPositions.PositionList)
        positions.AddRange(m_listOfBreakpointPosition)
        positions.Sort()
        Dim distances As New List(Of Double)
        If positions.Count < 2 Then Return distances
        For i As Integer = 0 To positions.Count - 1
            Dim actual As IStudrailPosition = positions(i)
            Dim following As IStudrailPosition = positions((i + 1) Mod positions.Count)
            If TypeOf actual Is IBreakpointPosition OrElse TypeOf following Is IBreakpointPosition Then Continue For
            Dim p1 As Vector2D = actual.InsertPoint + distanceFromInsertPoint * actual.Direction / actual.Direction.Abs
            Dim p2 As Vector2D = following.InsertPoint + distanceFromInsertPoint * following.Direction / following.Direction.Abs
            distances.Add((p2 - p1).Abs)
        Next
        Return distances
    End Function

    ''' <summary> Starts a new set of positions and corridors. </summary>
    Public Sub Init() Implements IStudrailPositionService.Init
        m_listOfStudrailPositions.Clear()
        m_motionCorridors.CorridorList.Clear()
        m_listOfBreakpointPosition.Clear()
    End Sub

#Region "Create"
    Public Sub Create() Implements IStudrailPositionService.Create
        Create(String.Empty, 0, 0, Nothing)
    End Sub

    Public Sub Create(studrailLength As Double, maxStudRailDistance As Double) Implements IStudrailPositionService.Create
        Create(String.Empty, studrailLength, maxStudRailDistance, Nothing)
    End Sub

    Public Sub Create(studrailLength As Double, maxStudRailDistance As Double, steelShearHead As ISSHProperties) Implements IStudrailPositionService.Create
        Create(String.Empty, studrailLength, maxStudRailDistance, steelShearHead)
    End Sub

    Public Sub Create(arrangementName As String) Implements IStudrailPositionService.Create
        Create(arrangementName, 0, 0, Nothing)
    End Sub

    Public Sub Create(arrangementName As String, studrailLength As Double, maxStudRailDistance As Double) Implements IStudrailPositionService.Create
        Create(arrangementName, studrailLength, maxStudRailDistance, Nothing)
    End Sub

    ''' <summary>
    ''' The arrangement named by the design code; once the user changed the arrangement by hand,
    ''' his arrangement instead.
    ''' </summary>
    Public Sub Create(arrangementName As String, studrailLength As Double, maxStudRailDistance As Double, steelShearHead As ISSHProperties) Implements IStudrailPositionService.Create
        Dim strategy As IStudrailPositionsStrategySOLRITO
        If IsArrangementManipulated Then
            strategy = m_strategieFactory.CreateUserArrangementStudrailPositionsStrategy(m_serviceContainer)
        Else
            strategy = m_strategieFactory.CreateDefaultStudrailPositionsStrategy(m_serviceContainer)
        End If
        strategy.Init(CurrentPosition(), If(arrangementName, String.Empty), studrailLength, MaxDiagonalsCount, maxStudRailDistance)
        CreatePositions(strategy, steelShearHead)
    End Sub

    Public Sub Create(count As Integer) Implements IStudrailPositionService.Create
        Create(count, 0, 0, Nothing)
    End Sub

    Public Sub Create(count As Integer, studrailLength As Double, maxStudRailDistance As Double) Implements IStudrailPositionService.Create
        Create(count, studrailLength, maxStudRailDistance, Nothing)
    End Sub

    ''' <summary> Exactly count rails, where the geometry allows. </summary>
    Public Sub Create(count As Integer, studrailLength As Double, maxStudRailDistance As Double, steelShearHead As ISSHProperties) Implements IStudrailPositionService.Create
        Dim strategy As IStudrailPositionsStrategySOLRITO = m_strategieFactory.CreateManualStudrailPositionsStrategy(m_serviceContainer)
        strategy.Init(CurrentPosition(), count, studrailLength, MaxDiagonalsCount, maxStudRailDistance)
        CreatePositions(strategy, steelShearHead)
    End Sub

    Private Sub CreatePositions(strategy As IStudrailPositionsStrategySOLRITO, steelShearHead As ISSHProperties)
        If steelShearHead Is Nothing Then
            strategy.CreatePositions(m_listOfStudrailPositions)
        Else
            strategy.CreatePositions(m_listOfStudrailPositions, steelShearHead)
        End If
        Call New DefaultCreateMotionCorridorsStrategy(m_serviceContainer).CreateCorridors(steelShearHead)
        CreateBreakpoints()
    End Sub

    ''' <summary>
    ''' Each corridor end that no corridor continues is a breakpoint: the rails on either side of
    ''' it are no neighbours, e.g. across the free slab edge of an edge or corner column.
    ''' </summary>
    Private Sub CreateBreakpoints()
        m_listOfBreakpointPosition.Clear()
        For Each corridor As ICorridor In m_motionCorridors.CorridorList
            If Not m_motionCorridors.CorridorList.Any(Function(n) (n.EndVec - corridor.StartVec).Abs < 0.001) Then m_listOfBreakpointPosition.Add(New BreakpointPosition(New Vector2D(corridor.StartVec)))
            If Not m_motionCorridors.CorridorList.Any(Function(n) (n.StartVec - corridor.EndVec).Abs < 0.001) Then m_listOfBreakpointPosition.Add(New BreakpointPosition(New Vector2D(corridor.EndVec)))
        Next
    End Sub

    ''' <summary> The HDB-S rows of the support on the right side; Add puts the left side's to them. </summary>
    Public Sub Create(arrangementHDBS As EAnchorAlignment, t As Double, sa As Double, sb As Double, lA As Double, beff As Double, sumAnchorCounts As Integer, ny As Integer) Implements IStudrailPositionService.Create
        CreateStrategyHDBS().CreatePositions(m_listOfStudrailPositions, arrangementHDBS, t, sa, sb, lA, beff, sumAnchorCounts, ny)
    End Sub

    Public Sub Add(arrangementHDBS As EAnchorAlignment, t As Double, sa As Double, sb As Double, lA As Double, beff As Double, sumAnchorCounts As Integer, ny As Integer) Implements IStudrailPositionService.Add
        CreateStrategyHDBS().AddPositions(m_listOfStudrailPositions, arrangementHDBS, t, sa, sb, lA, beff, sumAnchorCounts, ny)
    End Sub

    Private Function CreateStrategyHDBS() As IStudrailPositionsStrategyHDBS
        Dim strategy As IStudrailPositionsStrategyHDBS = m_strategieFactory.CreateDefaultStudrailPositionsStrategyHDBS(m_serviceContainer)
        strategy.Init(TryCast(CurrentPosition(), IPositionHDBS))
        Return strategy
    End Function
#End Region

    Private Function CurrentPosition() As HDBPosition
        If m_viewController Is Nothing Then Return Nothing
        Return TryCast(DirectCast(m_viewController, IController).Model, HDBPosition)
    End Function

End Class
