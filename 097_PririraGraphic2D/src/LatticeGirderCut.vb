Imports Pririra.Contracts
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports SOLRITO.Project

''' <summary>
''' The lattice girders of a calculated position in the slab cut, in cm: each girder as the
''' outline of its elevation between its ends projected on the cut axis (x), hanging from the
''' upper concrete cover (y = h/2 - co) down by its height. Nothing is drawn without results
''' with lattice girders or with a calculation error.
''' </summary>
Public Class LatticeGirderCut
    Inherits AbstractBindingPartPicture

    Private m_position As HDBPosition

    Public Sub New(ByVal viewport As vp_Viewport, ByVal serviceProvider As IServiceProvider)
        MyBase.New(viewport, serviceProvider)
    End Sub

    Public Sub Init(ByVal position As HDBPosition)
        m_position = position
        Modify()
    End Sub

    Public Sub Modify()
        Clear()
        Dim results As IResults = LatticeGirderResults(m_position)
        If results Is Nothing OrElse results.ErrorID <> 0 OrElse results.Arrangement Is Nothing OrElse results.Arrangement.LatticeGirders Is Nothing Then Return

        Dim top As Double = m_position.Geometry.Slab.h.Value(Linear.cm) / 2 - m_position.Geometry.Slab.Co.Value(Linear.cm)
        For Each girder As ILatticeGirder In results.Arrangement.LatticeGirders
            If girder Is Nothing Then Continue For
            Dim x1 As Double = girder.BasePoint.X / 10
            Dim x2 As Double = (girder.BasePoint.X + girder.Direction.X * girder.Length) / 10
            Dim outline As New vp_Polygon(Viewport)
            Add(outline)
            outline.NewPoint(Math.Min(x1, x2), top)
            outline.NewPoint(Math.Max(x1, x2), top)
            outline.NewPoint(Math.Max(x1, x2), top - girder.Height / 10)
            outline.NewPoint(Math.Min(x1, x2), top - girder.Height / 10)
        Next
        SetBounds()
    End Sub

    ''' <summary>The static results of a seismic calculation, else the results themselves.</summary>
    Friend Shared Function LatticeGirderResults(ByVal position As HDBPosition) As IResults
        If position Is Nothing Then Return Nothing
        If TypeOf position.Results Is IETADResults Then Return DirectCast(position.Results, IETADResults).StaticResults
        Return TryCast(position.Results, IResults)
    End Function

End Class
