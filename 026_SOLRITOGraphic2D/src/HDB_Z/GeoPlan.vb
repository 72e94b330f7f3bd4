' Assembles a composite plan from slab, support, openings and arrangement sub-drawings plus a
' title and three footnotes, and shifts the whole group to a requested offset. Init stores the
' position, re-adds the children in a fixed order and initialises each one. Modify passes property
' changes on to slab, support and openings. With event handling, the Calculated event decides
' whether a usable HDB-Z arrangement exists, which gates Visible and refreshes the texts, while
' Cleared hides the plan again. The inner ArrangementPlan listens to the same events itself and
' receives the same offset.
Imports System.Drawing

Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.ViewGraphic
Imports SellaVia.Measurement
Namespace HDB_Z
Public Class GeoPlan
    Inherits AGraphicItem

#Region "Fields"

    Private m_Support As SupportPlan = Nothing
    Private m_Slab As SlabPlan = Nothing
    Private m_Arrangement As ArrangementPlan = Nothing
    Private m_OffSet As PointF
    Private m_Visible As Boolean = False

    Private m_calculationService As SOLRITO.Contracts.ICalculationService = Nothing
    Private m_withEventHandling As Boolean = False

#End Region

#Region " Konstruktor "

    Public Sub New(Viewport As vp_Viewport, serviceProvider As IServiceProvider, withEventHandling As Boolean)

        MyBase.New(Viewport, serviceProvider)

        m_withEventHandling = withEventHandling
        m_calculationService = ServiceContainer.GetService(Of SOLRITO.Contracts.ICalculationService)()

        SharedConstructorLogic()

    End Sub

#End Region

    Private m_position As SOLRITO.Project.HDBPosition

#Region "Properties"

    ''' <summary>
    ''' Reset to False by every Cleared and Calculated event, and set True only when Calculated
    ''' finds an arrangement.
    ''' </summary>
    Private m_IsCalculated As Boolean = False
    Private m_openingList As OpeningsList = Nothing
    Private m_TitleText As vp_Text, m_Footnote1 As vp_Text, m_Footnote2 As vp_Text, m_Footnote3 As vp_Text

    Private _BasePoint As New PointF(0, 0)
    Public Property BasePoint As PointF
        Get
            Return _BasePoint
        End Get
        Set(value As PointF)
            _BasePoint = value
        End Set
    End Property

    Public Property OffSet As PointF
        Get
            Return m_OffSet
        End Get
        Set(value As PointF)
            Me.m_OffSet = value
            ' Forwarding keeps the inner arrangement's offset in step, so its rebuild after a
            ' later calculation lands in the same place.
            Me.m_Arrangement.OffSet = Me.m_OffSet

            Me.MoveToOffset()

        End Set
    End Property

    ''' <summary>
    ''' Returns True only when visibility was requested and the last calculation produced an
    ''' arrangement.
    ''' </summary>
    Public Overrides Property Visible As Boolean
        Get
            Return m_IsCalculated AndAlso m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
        End Set
    End Property

#End Region

    Public Overrides Sub Init(ByRef position As SOLRITO.Project.HDBPosition)

        m_position = position

        Me.Clear()

        ' The text items are added empty and get content only when a calculation refreshes them.
        Me.Add(Me.m_Slab)
        Me.Add(Me.m_Support)
        Me.Add(Me.m_openingList)
        Me.Add(Me.m_Arrangement)
        Me.Add(Me.m_TitleText)
        Me.Add(Me.m_Footnote1)
        Me.Add(Me.m_Footnote2)
        Me.Add(Me.m_Footnote3)

        Me.m_Slab.Init(position)

        Me.m_Slab.SetSlabContourBlackAndFillTransparent()
        Me.m_openingList.Init(position)

        Me.m_Support.Init(position)

        Me.m_Arrangement.Init(position)
        ' Resetting BasePoint to the origin makes the next OffSet move by the full offset rather
        ' than by a difference.
        Me.BasePoint = New PointF

    End Sub
    Public Overrides Sub InitPrinting(specification As String)
        Throw New NotImplementedException
    End Sub
    Public Overrides Sub Modify(changedProperty As String)

        Me.m_Slab.Modify(changedProperty)
        Me.m_Slab.SetSlabContourBlackAndFillTransparent()
        Me.m_Support.Modify(changedProperty)
        Me.m_openingList.Modify(changedProperty)

        Me.BasePoint = New PointF


    End Sub

    Private Sub SharedConstructorLogic()

        Me.m_Slab = New SlabPlan(Me.Viewport, ServiceContainer)
        Me.m_Support = New SupportPlan(Me.Viewport, ServiceContainer)
        Me.m_openingList = New OpeningsList(Me.Viewport, ServiceContainer, False)
        Me.m_Arrangement = New ArrangementPlan(Me.Viewport, Me.m_serviceProvider, True)

        m_TitleText = New vp_Text

        m_Footnote1 = New vp_Text
        m_Footnote1.VerticalAlignment = StringAlignment.Near

        m_Footnote2 = New vp_Text
        m_Footnote2.VerticalAlignment = StringAlignment.Near

        m_Footnote3 = New vp_Text
        m_Footnote3.VerticalAlignment = StringAlignment.Near

        If Me.m_withEventHandling AndAlso m_calculationService IsNot Nothing Then
            AddHandler m_calculationService.Cleared, AddressOf Me.calculationService_Cleared
            AddHandler m_calculationService.Calculated, AddressOf Me.calculationService_Calculated
        End If

    End Sub

    ''' <summary>
    ''' Moves by the difference between the new offset and the last applied one, then records it.
    ''' With BasePoint (0,0) and OffSet (100,50) it moves (100,50). A following OffSet of (120,50)
    ''' moves (20,0).
    ''' </summary>
    Private Sub MoveToOffset()

        Me.Reset()

        Dim offsetX As Double = Me.OffSet.X - Me.BasePoint.X
        Dim offsetY As Double = Me.OffSet.Y - Me.BasePoint.Y

        Me.Move(offsetX, offsetY)
        Me.BasePoint = Me.OffSet

    End Sub

    ''' <summary>
    ''' Disposes the inner arrangement and openings first, then detaches this plan's own handlers if
    ''' they were attached.
    ''' </summary>
    Public Sub Dispose()

        If Me.m_Arrangement IsNot Nothing Then
            Me.m_Arrangement.Dispose()
        End If

        If Me.m_openingList IsNot Nothing Then
            Me.m_openingList.Dispose()
        End If


        If Me.m_withEventHandling AndAlso m_calculationService IsNot Nothing Then
            RemoveHandler m_calculationService.Cleared, AddressOf Me.calculationService_Cleared
            RemoveHandler m_calculationService.Calculated, AddressOf Me.calculationService_Calculated
        End If

    End Sub

    Private Sub calculationService_Cleared(sender As Object, e As System.EventArgs)
        m_IsCalculated = False
    End Sub

    Private Sub calculationService_Calculated(sender As Object, e As System.EventArgs)
        m_IsCalculated = False
        ' Uses the same eligibility test and result-type lookup as
        ' ArrangementPlan.CreateArrangement, but here it only sets m_IsCalculated. Texts refresh
        ' whenever results exist and the status is OK, even without an arrangement.
        If (Me.m_position.Common.Product = EProduct.HDB Or m_calculationService.PririraCalculationStrategy Is Nothing) AndAlso _
            Me.m_position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ Then

            If Me.m_position.Results Is Nothing Or Not Me.m_calculationService.Status.OK Then Return
            Dim arrangement As HdbZ.Contracts.IHDBZArrangement = Nothing
            If TypeOf Me.m_position.Results Is HdbZ.Results.ETADResults Then
                arrangement = DirectCast(Me.m_position.Results, HdbZ.Results.ETADResults).StaticResults.Arrangement
            ElseIf TypeOf Me.m_position.Results Is HdbZ.Results.ETAResults Then
                arrangement = DirectCast(Me.m_position.Results, HdbZ.Results.ETAResults).Arrangement
            End If

            If arrangement IsNot Nothing Then m_IsCalculated = True

            RefershText()
        End If

    End Sub

    Private Sub RefershText()

        ' The title sits 20 units from the slab bounds' Bottom, and the footnotes sit 20, 40 and
        ' 60 units from Top.
        Me.m_TitleText.SetValue(Me.m_Slab.Bounds.X, Me.m_Slab.Bounds.Bottom + 20, My.Resources.StructuralDrawingInstallationRows)
        Me.m_Footnote1.SetValue(Me.m_Slab.Bounds.X, Me.m_Slab.Bounds.Top - 20, $"{My.Resources.RecommendedWidthOfInstallationRows10Cm} 10 cm")
        ' Half the slab dm in cm minus 10. For dm = 30 cm this gives 5, formatted with a leading
        ' space and at most one decimal.
        Me.m_Footnote2.SetValue(Me.m_Slab.Bounds.X, Me.m_Slab.Bounds.Top - 40, $"{My.Resources.DistanceBetweenInstallationRows} {((m_position.Geometry.Slab.dm.Value(Linear.cm) / 2) - 10).ToString(" 0.#")} cm")

        Dim aktP = m_position.Geometry.Slab.dm.Value(Linear.cm)
        ' For Footnote3, dm = 30 cm gives length 9. If the factory offset is 50, dividing by 10
        ' gives 5, so the text shows 9 - 10 + 5 = 4.
        Dim length = aktP * 0.3

        Dim offsetPosition = HdbZ.Graphic2D.GraphicFactory.GetOffsetVibrationChannels(Me.m_position) / 10.0
        Me.m_Footnote3.SetValue(Me.m_Slab.Bounds.X, Me.m_Slab.Bounds.Top - 60, $"{My.Resources.DistanceBetweenColumnAndFirstInstallationRow} {((length) - 10 + offsetPosition).ToString(" 0.#")} cm")

    End Sub

End Class
End Namespace
