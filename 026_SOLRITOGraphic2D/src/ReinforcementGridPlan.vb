' Shows the results of IReinforcementGridService as one ReinforcementBarPlan per bar. Init and
' Modify rebuild all bars from the current results, and so does the service's property-change
' event when event handling is on. The transparency event updates the existing bars without
' rebuilding them. Every bar is built with the current alpha and OffSet, so a new offset shows
' only after the next rebuild. Dispose detaches the handlers the constructor subscribed.
Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.ViewGraphic

Public Class ReinforcementGridPlan
    Inherits AGraphicItem

#Region "Fields"

    Private _position As HDBPosition
    Private _reinforcementGridService As IReinforcementGridService = Nothing
    Private _offSet As PointF = New PointF(0F, 0F)
    Private _alpha As Integer

    Private m_withEventHandling As Boolean

#End Region

#Region "Constructors"

    Public Sub New(viewport As vp_Viewport, serviceContainer As IApplicationService, withEventHandling As Boolean)
        MyBase.New(viewport, serviceContainer)

        ' Initial transparency comes from the GraphicOptions setting, with 120 passed as the
        ' default.
        _alpha = CType(Setting.GetValue("GraphicOptions", "ReinforcementGridAlpha", 120), Integer)

        m_withEventHandling = withEventHandling

        _reinforcementGridService = serviceContainer.GetService(Of IReinforcementGridService)()
        ' Handlers are attached only when requested and a service exists; Dispose checks the same
        ' condition, so it removes exactly what was added.
        If m_withEventHandling AndAlso _reinforcementGridService IsNot Nothing Then
            AddHandler CType(_reinforcementGridService, INotifyPropertyChanged).PropertyChanged, AddressOf _reinforcementGridService_ResultsChanged
            AddHandler _reinforcementGridService.TransparencyValueChanged, AddressOf _reinforcementGridService_TransparencyValueChanged
        End If

    End Sub

    Public Sub Dispose()
        If m_withEventHandling AndAlso _reinforcementGridService IsNot Nothing Then
            RemoveHandler CType(_reinforcementGridService, INotifyPropertyChanged).PropertyChanged, AddressOf _reinforcementGridService_ResultsChanged
            RemoveHandler _reinforcementGridService.TransparencyValueChanged, AddressOf _reinforcementGridService_TransparencyValueChanged
        End If
    End Sub

#End Region

    Public Property OffSet As PointF
        Get
            Return _offSet
        End Get
        Set(value As PointF)
            _offSet = value
        End Set
    End Property

#Region "Overrides"

    Public Overrides Sub Init(ByRef position As HDBPosition)
        _position = position
        SetReinforcementGrid()
    End Sub

    Public Overrides Sub InitPrinting(specification As String)

    End Sub

    Public Overrides Sub Modify(changedProperty As String)
        SetReinforcementGrid()
    End Sub

    ''' <summary>
    ''' Resets the offset along with the contents, so bars built after a Clear use a zero offset
    ''' until OffSet is set again.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        _offSet.X = 0F
        _offSet.Y = 0F
    End Sub

#End Region

    ''' <summary>
    ''' Clears the existing bars first, so each call fully rebuilds the grid. Upper-layer bars are
    ''' added before lower-layer bars, and each layer is a list of bar lists. With no results, or
    ''' with both layers empty, the picture is reset and refreshed empty. Without a service nothing
    ''' is drawn after the clear.
    ''' </summary>
    Private Sub SetReinforcementGrid()

        MyBase.Clear()

        If _reinforcementGridService IsNot Nothing Then

            Dim results = _reinforcementGridService.ReinforcementGridResults
            If results IsNot Nothing AndAlso (results.LowerReinforcementLayer.Count <> 0 Or results.UpperReinforcementLayer.Count <> 0) Then
                For Each item As List(Of IReinforcementBar) In results.UpperReinforcementLayer
                    DrawBars(item)
                Next
                For Each item As List(Of IReinforcementBar) In results.LowerReinforcementLayer
                    DrawBars(item)
                Next
                Viewport.Refresh()
                SetBounds()
            Else
                Reset()
                Viewport.Refresh()
                SetBounds()
            End If
        End If

    End Sub

    Private Sub DrawBars(layer As List(Of IReinforcementBar))
        For Each bar In layer
            Dim reinforcementBarPlan As ReinforcementBarPlan = New ReinforcementBarPlan(bar, _alpha, Viewport, OffSet)
            Add(reinforcementBarPlan)
        Next
    End Sub

#Region "Event Handler"

    ''' <summary>
    ''' Any property change on the service rebuilds the whole grid.
    ''' </summary>
    Private Sub _reinforcementGridService_ResultsChanged(sender As Object, e As EventArgs)
        MyBase.Clear()
        SetReinforcementGrid()
    End Sub

    ''' <summary>
    ''' Each item in Collection is cast to ReinforcementBarPlan, the only type DrawBars adds; the
    ''' new alpha is also kept for bars built later.
    ''' </summary>
    Private Sub _reinforcementGridService_TransparencyValueChanged(sender As Object, alpha As Integer)
        _alpha = alpha
        For Each bar As ReinforcementBarPlan In Collection
            bar.Alpa = _alpha
        Next
        Viewport.Refresh()
    End Sub

#End Region

End Class
