' Draws a set of bar-cut graphics for one position, one BarCut for each element of the position's
' first rail, and builds matching legend lines. Init stores the position, and CreateArrangement
' then builds the bars and the legend. When event handling is enabled, the calculation service's
' Calculated event clears and rebuilds the set, and its Cleared event empties it. Dispose detaches
' those handlers. EnableLeft adds a mirrored second set, and MoveTo places right-running and
' left-running bars on opposite sides of the target point.
Imports System.ComponentModel
Imports System.IO
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports SOLRITO.Contracts
Imports System.Linq
Imports SOLRITO.Project
Imports ASFrame.Extensions

Public Class BarCutCollection : Inherits vp_PartPicture
    ''' <summary>
    ''' Element distances are converted from millimetres into this unit before bars are positioned,
    ''' so 150 mm becomes 15.
    ''' </summary>
    Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    Dim m_position As HDBPosition
    ''' <summary>
    ''' Set by cleared and reset by CreateArrangement after a successful build; while it is true,
    ''' MoveTo does nothing.
    ''' </summary>
    Dim m_isCleared As Boolean
    Dim m_calculationService As ICalculationService
    ''' <summary>
    ''' Handlers are attached only when withEventHandling is true and the container supplies a
    ''' calculation service, so without one the set is never rebuilt automatically.
    ''' </summary>
    Public Sub New(_Viewport As vp_Viewport,
                   serviceContainer As IApplicationService,
                   withEventHandling As Boolean)
        MyBase.New(_Viewport)
        Me.ServiceContainer = serviceContainer
        m_withEventHandling = withEventHandling
        m_calculationService = serviceContainer.GetService(Of ICalculationService)()
        If m_withEventHandling Then
            If m_calculationService IsNot Nothing Then
                AddHandler m_calculationService.Calculated, AddressOf calculated
                AddHandler m_calculationService.Cleared, AddressOf cleared
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks the same flag and service as the constructor, so it removes exactly the handlers that
    ''' were added.
    ''' </summary>
    Public Sub Dispose()
        If m_withEventHandling Then
            If m_calculationService IsNot Nothing Then
                RemoveHandler m_calculationService.Calculated, AddressOf calculated
                RemoveHandler m_calculationService.Cleared, AddressOf cleared
            End If
        End If
    End Sub

    Public Property Legend() As List(Of String)
        <DebuggerStepThrough>
        Get
            Return m_legend
        End Get
        <DebuggerStepThrough>
        Private Set(ByVal a As List(Of String))
            m_legend = a
        End Set
    End Property

    Dim m_isDown As Boolean = False
    Dim m_barList As New List(Of BarCut)
    Dim m_markingVisible As Boolean = True
    ''' <summary>
    ''' Changing the value pushes it to every existing bar's marking, and bars created later copy
    ''' the current value.
    ''' </summary>
    Public Property IsLegendVisible() As Boolean
        <DebuggerStepThrough>
        Get
            Return m_markingVisible
        End Get
        <DebuggerStepThrough>
        Set(ByVal value As Boolean)
            If m_markingVisible <> value Then
                m_markingVisible = value
                If m_barList IsNot Nothing Then
                    For Each bar In m_barList
                        bar.Marking.Visible = value
                    Next
                End If
            End If
        End Set
    End Property

    Private m_legend As List(Of String)
    Private m_leftRailsMargin As Double
    Private m_serviceContainer As IApplicationService
    Private m_withEventHandling As Boolean
    ''' <summary>
    ''' Indexes the internal bar list directly, so an index outside 0 to Count - 1 throws.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer) As BarCut
        Get
            Return m_barList(index)
        End Get
    End Property
    ReadOnly Property Count As Integer
        Get
            Return m_barList.Count
        End Get
    End Property

    Public Property ServiceContainer() As IApplicationService
        <DebuggerStepThrough>
        Get
            Return m_serviceContainer
        End Get
        Private Set(ByVal a As IApplicationService)
            m_serviceContainer = a
        End Set
    End Property


    ''' <summary>
    ''' Empties the graphics and bars but builds nothing; CreateArrangement must be called
    ''' afterwards to draw the new position.
    ''' </summary>
    Sub Init(ByRef position As HDBPosition)
        Clear()
        m_barList.Clear()
        m_position = position
    End Sub


    Private Sub calculated(sender As Object, e As EventArgs)
        ' Clearing first keeps the rebuild from adding a second copy of every bar and legend line.
        cleared(sender, e)
        CreateArrangement()
    End Sub

    Private Sub cleared(sender As Object, e As EventArgs)
        m_isCleared = True
        m_barList.Clear()
        If Legend IsNot Nothing Then Legend.Clear()
        Me.Clear()
    End Sub

    ''' <summary>
    ''' The argument is always read as millimetres.
    ''' </summary>
    Private Function ConvertLinear(arg As Double) As Linear
        Return Linear.Create(arg, Linear.mm)
    End Function


    ''' <summary>
    ''' Returns without drawing and leaves the cleared flag unchanged when there is no position or
    ''' no rails.
    ''' </summary>
    Public Sub CreateArrangement()
        If (m_position Is Nothing) Then Return
        If (m_position.RailList Is Nothing) Then Return
        If (m_position.RailList.Count <= 0) Then Return
        InitGraphic(m_position.RailList)
        m_isCleared = False
    End Sub

    Private Sub InitGraphic(ByRef railList As IRailList)
        ' Compared by name; a site with the rails below (DOWN, as for the anchors of AchorCut) sets
        ' m_isDown, which puts the rails on the lower face and selects bottom-up installation text.
        m_isDown = String.Equals(m_position.Arrangement.Combinations.Site.ToString(), EElementPlacing.DOWN.ToString())
        Legend = New List(Of String)

        ' Counts how often each marking occurs on the first rail, so markings A, B, A give A=2 and
        ' B=1. Each bar gets its key's position in the key list plus one.
        Dim Markings As New Dictionary(Of String, Integer)
        For i As Integer = 0 To railList(0).Elements.Count - 1
            Dim element As IStudRailElement = railList(0).Elements(i)
            If Not Markings.ContainsKey(element.Marking) Then
                Markings.Add(element.Marking, 1)
            Else
                Markings(element.Marking) += 1
            End If

            Dim Bar = New BarCut(Viewport, m_position, element,
                                 Markings.Keys.ToList().IndexOf(
                                 element.Marking) + 1, ServiceContainer)
            MyBase.Add(Bar)
            m_barList.Add(Bar)
            Bar.Marking.Visible = IsLegendVisible

            ' The distance is stored in centimetres, and the bar is shifted right by that amount.
            Bar.Distance = ConvertLinear(element.DistanceToInsertPoint).Value(measurementUnit)
            Bar.Move(Bar.Distance, 0)
        Next
        ' Runs once, after every bar has been added.
        SetBounds()


        ' Add Horizontal barcut legend
        For Each key As String In Markings.Keys
            ' With 4 rails and marking A found twice, the line starts "4x 2x A, " and ends with
            ' the bottom-up or top-down text chosen by m_isDown.
            Dim legendText As String = $"{m_position.RailList.Count}x {Markings(key)}x {key}, {IIf(m_isDown, My.Resources.BottomUpInstallation, My.Resources.TopDownInstallation)}"
            Me.Legend.Add(legendText)
        Next

    End Sub

    ReadOnly Property isDown As Boolean
        Get
            Return m_isDown
        End Get
    End Property

    ReadOnly Property Height As Double
        Get
            ' The height of the first bar, or 0 when there are no bars.
            Dim result As Double = 0
            If m_barList.Count > 0 Then
                result += m_barList(0).Height
            End If
            Return result
        End Get
    End Property

    Public Overrides Sub MoveTo(ByVal dx As Double, dy As Double)
        If m_isCleared Then Return
        If m_barList IsNot Nothing Then
            For Each barcut In m_barList
                ' A right-running bar lands at dx + distance. A left-running bar lands at dx -
                ' distance + margin, so with dx 10, distance 5 and margin 3 they land at 15 and 8.
                barcut.MoveTo(dx + CDbl(IIf(barcut.FromLeftToRight, barcut.Distance, -barcut.Distance)) +
                              CDbl(IIf(barcut.FromLeftToRight, 0, m_leftRailsMargin)), dy)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds bars without clearing the existing ones or adding legend lines, so calling it twice
    ''' adds a second left-running set.
    ''' </summary>
    Public Sub EnableLeft(marginX As Double)
        Dim railList As IRailList = m_position.RailList
        If m_position.RailList Is Nothing OrElse m_position.RailList.Count = 0 Then Exit Sub
        Dim BarCutMakings As New Dictionary(Of String, Integer)
        For i As Integer = 0 To railList(0).Elements.Count - 1
            Dim element As IStudRailElement = railList(0).Elements(i)
            If Not BarCutMakings.ContainsKey(element.Marking) Then
                BarCutMakings.Add(element.Marking, 1)
            Else
                BarCutMakings(element.Marking) += 1
            End If

            Dim Bar = New BarCut(Viewport, m_position, element,
                                 BarCutMakings.Keys.ToList().IndexOf(element.Marking) + 1, ServiceContainer)
            Bar.FromLeftToRight = False
            MyBase.Add(Bar)
            m_barList.Add(Bar)
            Bar.Marking.Visible = IsLegendVisible
            Bar.Distance = ConvertLinear(element.DistanceToInsertPoint).Value(measurementUnit)
            Bar.Move(-Bar.Distance, 0)
            ' Stores the margin that MoveTo later adds to every left-running bar.
            m_leftRailsMargin = marginX
        Next
    End Sub

End Class
