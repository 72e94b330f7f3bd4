Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.ViewGraphic

Namespace HDBS

    ''' <summary>
    ''' One stud rail of an HDB-S position in the cut, in cm: a rail along the cut (x) shows its
    ''' elements one after the other from its insert point; a rail across the cut shows the section
    ''' of its first element at the insert point. Rails placed inside hang from the upper face,
    ''' the others stand on the lower face. A rail pointing to -x is mirrored by the caller.
    ''' </summary>
    Public Class StudRailCut
        Inherits AbstractBindingPartPicture

        Private ReadOnly _studRail As IStudRail
        Private ReadOnly _offSet As PointF
        Private ReadOnly _inside As Boolean
        Private ReadOnly _serviceContainer As IApplicationService

        Public Sub New(ByVal viewPort As vp_Viewport, ByVal studRail As IStudRail, ByVal offSet As PointF, ByVal inside As Boolean, ByVal serviceContainer As IApplicationService)
            MyBase.New(viewPort, serviceContainer)
            _studRail = studRail
            _offSet = offSet
            _inside = inside
            _serviceContainer = serviceContainer
        End Sub

        Public Sub Init(ByVal position As IPositionHDBS)
            Clear()
            Dim isParallel As Boolean = Math.Abs(_studRail.Direction.Y) > Math.Abs(_studRail.Direction.X)
            For Each element As IStudRailElement In _studRail.Elements
                Dim elementCut As New StudRailElementCut(Viewport, element, Not _inside, isParallel, _serviceContainer)
                Add(elementCut)
                elementCut.Init(position)
                If isParallel Then
                    elementCut.Move(_studRail.InsertPoint.X / 10, 0)
                    Exit For
                End If
                elementCut.Move((_studRail.InsertPoint.X + element.DistanceToInsertPoint) / 10, 0)
            Next
            SetBounds()
        End Sub

    End Class

End Namespace
