' Draws the HDB-Z arrangement for one position. When calculation results carry an arrangement, it
' clears itself, adds a vibration-channel group with dimension lines and one plan per arrangement
' element, then shifts everything by OffSet. Init must run before CreateArrangement, because the
' rebuild reads the stored position. When built with event handling, the calculation service's
' Cleared and Calculated events drive Clear and CreateArrangement, and Dispose detaches those same
' handlers.
Imports System.Drawing

Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.ViewGraphic
Namespace HDB_Z
Public Class ArrangementPlan
    Inherits AGraphicItem

    Private calculationService As SOLRITO.Contracts.ICalculationService = Nothing
    ''' <summary>
    ''' Set once in the constructor. Dispose checks it again so that handlers are removed only when
    ''' they were added.
    ''' </summary>
    Private m_withEventHandling As Boolean = False

    Public Sub New(Viewport As vp_Viewport, serviceProvider As IServiceProvider, withEventHandling As Boolean)
        MyBase.New(Viewport, serviceProvider)

        m_withEventHandling = withEventHandling
        calculationService = ServiceContainer.GetService(Of SOLRITO.Contracts.ICalculationService)()
        If Me.m_withEventHandling AndAlso calculationService IsNot Nothing Then
            AddHandler calculationService.Cleared, AddressOf Me.calculationService_Cleared
            AddHandler calculationService.Calculated, AddressOf Me.calculationService_Calculated
        End If

    End Sub

    Private _position As SOLRITO.Project.HDBPosition

#Region "Properties"

    ''' <summary>
    ''' Applied at the end of every CreateArrangement, including rebuilds that drew nothing.
    ''' </summary>
    Private _OffSet As New PointF(0, 0)
    Public Property OffSet As PointF
        Get
            Return _OffSet
        End Get
        Set(value As PointF)
            _OffSet = value
        End Set
    End Property

#End Region


    Public Overrides Sub Init(ByRef position As SOLRITO.Project.HDBPosition)
        _position = position

    End Sub
    Public Overrides Sub InitPrinting(specification As String)
        Throw New NotImplementedException
    End Sub
    Public Overrides Sub Modify(changedProperty As String)
        Throw New NotImplementedException
    End Sub


    Private Sub calculationService_Cleared(sender As Object, e As System.EventArgs)
        Me.Clear()
    End Sub

    Private Sub calculationService_Calculated(sender As Object, e As System.EventArgs)
        Me.CreateArrangement()
    End Sub

    Public Sub CreateArrangement()

        Me.Clear()
        ' Drawing goes ahead only for the HDBZ art, and only when the product is HDB or no
        ' strategy is set. Otherwise the plan stays cleared but is still moved by OffSet.
        If (_position.Common.Product = EProduct.HDB Or calculationService.PririraCalculationStrategy Is Nothing) AndAlso _position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ Then


            If _position.Results Is Nothing Or Not calculationService.Status.OK Then Return

            Dim arrangement As HdbZ.Contracts.IHDBZArrangement = Nothing
            ' ETAD results nest the arrangement inside StaticResults, while ETA results hold it
            ' directly. Any other result type leaves it Nothing, which ends the rebuild after
            ' Clear.
            If TypeOf _position.Results Is HdbZ.Results.ETADResults Then
                arrangement = DirectCast(_position.Results, HdbZ.Results.ETADResults).StaticResults.Arrangement
            ElseIf TypeOf _position.Results Is HdbZ.Results.ETAResults Then
                arrangement = DirectCast(_position.Results, HdbZ.Results.ETAResults).Arrangement
            End If

            If arrangement Is Nothing Then Return

            Dim planGroup As vp_PartPicture = HdbZ.Graphic2D.GraphicFactory.CreateVibrationChannelsWithDimensionlines(_position, Me.Viewport, arrangement)

            Me.Add(planGroup)

            For Each position In arrangement.Elements

                ' Each element plan gets the colour controller and a callback that starts
                ' stud-rail drag and drop through the arrangement service.
                Me.Add(HdbZ.Graphic2D.GraphicFactory.CreatePlan(Me.Viewport, position, Nothing, m_serviceProvider.GetService(Of ColorProxyController), Sub() m_serviceProvider.GetService(Of IArrangementService).DragDropStudRail()))
            Next


        End If

        Me.Move(Me.OffSet.X, Me.OffSet.Y)

    End Sub

    Public Sub Dispose()

        If Me.m_withEventHandling AndAlso calculationService IsNot Nothing Then
            RemoveHandler calculationService.Calculated, AddressOf Me.calculationService_Calculated
            RemoveHandler calculationService.Cleared, AddressOf Me.calculationService_Cleared
        End If

    End Sub

End Class
End Namespace
