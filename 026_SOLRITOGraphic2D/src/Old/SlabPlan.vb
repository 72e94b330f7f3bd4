' Draws the slab area around a column in plan as a khaki rectangle centered on the origin, plus a
' separate line along each side where the column has an edge flag set. Init stores the slab,
' column and case number from the position and builds the shapes. Modify rebuilds from those
' stored values, so Init must run first. initRectangle sizes the rectangle from slab.dm times
' hmMultiplicator and from the column dimensions, all read in centimeters. SetLines then places
' the edge lines on the rectangle's corners, so it must run after initRectangle.
Imports System.Windows.Media.Media3D
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

Namespace Old
Public Class SlabPlan
    Inherits AGraphicItem

    Private m_rectangle As vp_Rectangle = Nothing
    Private slab As Slab
    Private column As Column
    ''' <summary>
    ''' Case number from position.Common.UnitCase; it selects the sizing formula used in
    ''' initRectangle.
    ''' </summary>
    Private geoCase As Integer

    Private lineLeft As vp_Line
    Private lineRight As vp_Line
    Private lineUp As vp_Line
    Private lineBottom As vp_Line

    ''' <summary>
    ''' slab.dm times this factor is added once or twice to a column dimension to give each side of
    ''' the rectangle.
    ''' </summary>
    Public Shared ReadOnly hmMultiplicator As Integer = 6
    Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)

        MyBase.New(_Viewport, serviceContainer)

    End Sub

    Public Overrides Sub Init(ByRef position As HDBPosition)

        ' Clear discards the rectangle, so initRectangle creates a fresh one and adds it again.
        Clear()

        slab = position.Geometry.Slab
        column = position.Geometry.Column
        geoCase = position.Common.UnitCase

        initRectangle(geoCase)

        SetLines()

    End Sub

    ''' <summary>
    ''' Switches the rectangle to a transparent fill and a gray outline; the edge lines are left as
    ''' they are.
    ''' </summary>
    Public Overrides Sub InitPrinting(specification As String)
        m_rectangle.FillColor = Color.Transparent
        m_rectangle.LineColor = Color.Gray
    End Sub

    ''' <summary>
    ''' Ignores changedProperty and recomputes everything from the slab, column and case stored by
    ''' the last Init.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        initRectangle(geoCase)
        SetLines()
    End Sub

    Public Overrides Sub Clear()
        MyBase.Clear()
        m_rectangle = Nothing
    End Sub

    Private Sub initRectangle(geoCase As Integer)

        If m_rectangle Is Nothing Then
            m_rectangle = New vp_Rectangle()
            m_rectangle.FillColor = Color.Khaki
            m_rectangle.LineColor = Color.Khaki
            Add(m_rectangle)
        End If

        Dim wMx As Double
        Dim wMy As Double

            ' With h = dm*hmMultiplicator, each side is either two h plus a column dimension, or
            ' one h plus a column dimension plus c or e. Example for case 1 with dm 25, a 40 and b
            ' 30: h = 150, wMx = 340 and wMy = 330. Cases 6 and 9 use the one-h form only on an
            ' axis where an edge flag is set. A case outside 1 to 9 leaves both sides at zero and
            ' gives a zero-size rectangle.
            Select Case geoCase

                Case 1
                    wMx = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    wMy = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.b(measurementUnit)

                Case 2
                    wMx = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    wMy = slab.dm.Value(measurementUnit) * hmMultiplicator + column.b(measurementUnit) + column.e(measurementUnit)

                Case 3
                    wMx = slab.dm.Value(measurementUnit) * hmMultiplicator + column.a(measurementUnit) + column.c(measurementUnit)
                    wMy = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.b(measurementUnit)

                Case 4
                    wMx = slab.dm.Value(measurementUnit) * hmMultiplicator + column.a(measurementUnit) + column.c(measurementUnit)
                    wMy = slab.dm.Value(measurementUnit) * hmMultiplicator + column.b(measurementUnit) + column.e(measurementUnit)

                Case 5
                    ' Case 5 uses a for both sides, giving a square.
                    wMy = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    wMx = wMy

                Case 6

                    If column.IsEdgeLeft OrElse column.IsEdgeRight Then
                        wMx = slab.dm.Value(measurementUnit) * hmMultiplicator + column.a(measurementUnit) + column.c(measurementUnit)
                    Else
                        wMx = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    End If

                    If column.IsEdgeUp OrElse column.IsEdgeDown Then
                        wMy = slab.dm.Value(measurementUnit) * hmMultiplicator + column.a(measurementUnit) + column.e(measurementUnit)
                    Else
                        wMy = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    End If

                Case 7

                    wMx = slab.dm.Value(measurementUnit) * hmMultiplicator + column.a(measurementUnit) + column.c(measurementUnit)
                    wMy = slab.dm.Value(measurementUnit) * hmMultiplicator + column.a(measurementUnit) + column.e(measurementUnit)

                Case 8

                    ' Case 8 also gives a square, sized by the larger of a and b.
                    Dim cmax = System.Math.Max(column.a(measurementUnit), column.b(measurementUnit))

                    wMx = slab.dm.Value(measurementUnit) * hmMultiplicator + cmax
                    wMy = slab.dm.Value(measurementUnit) * hmMultiplicator + cmax

                Case 9

                    If column.IsEdgeLeft OrElse column.IsEdgeRight Then
                        wMx = slab.dm.Value(measurementUnit) * hmMultiplicator + column.b(measurementUnit)
                    Else
                        wMx = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    End If

                    If column.IsEdgeUp OrElse column.IsEdgeDown Then
                        wMy = slab.dm.Value(measurementUnit) * hmMultiplicator + column.b(measurementUnit)
                    Else
                        wMy = 2 * (slab.dm.Value(measurementUnit) * hmMultiplicator) + column.a(measurementUnit)
                    End If


            End Select

        ' The corners are placed symmetrically about the origin, so the rectangle is centered at
        ' (0,0).
        DirectCast(m_rectangle, vp_RectangleP).SetValue(-wMx / 2, -wMy / 2, wMx / 2, wMy / 2)
        DirectCast(m_rectangle, vp_Polygon).Reset()

    End Sub

    ''' <summary>
    ''' Each edge flag keeps, creates or removes one line. A set flag reuses the existing line, adds
    ''' it only if the collection does not already hold it, and places it on two rectangle corners:
    ''' left on 0 and 3, right on 1 and 2, bottom on 0 and 1, top on 2 and 3. A cleared flag removes
    ''' the line and drops the reference, so a later set flag creates a new one. SetBounds runs last
    ''' so the bounds cover the updated shapes.
    ''' </summary>
    Private Sub SetLines()

        If column.IsEdgeLeft Then
            If lineLeft Is Nothing Then lineLeft = New vp_Line
            If Not Collection.Contains(lineLeft) Then
                Add(lineLeft)
            End If
            lineLeft.SetValue(m_rectangle.Point(0), m_rectangle.Point(3))
        Else
            Remove(lineLeft)
            lineLeft = Nothing
        End If

        If column.IsEdgeRight Then
            If lineRight Is Nothing Then lineRight = New vp_Line
            If Not Collection.Contains(lineRight) Then
                Add(lineRight)
            End If
            lineRight.SetValue(m_rectangle.Point(1), m_rectangle.Point(2))
        Else
            Remove(lineRight)
            lineRight = Nothing
        End If

        If column.IsEdgeDown Then
            If lineBottom Is Nothing Then lineBottom = New vp_Line
            If Not Collection.Contains(lineBottom) Then
                Add(lineBottom)
            End If
            lineBottom.SetValue(m_rectangle.Point(0), m_rectangle.Point(1))
        Else
            Remove(lineBottom)
            lineBottom = Nothing
        End If

        If column.IsEdgeUp Then
            If lineUp Is Nothing Then lineUp = New vp_Line()
            If Not Collection.Contains(lineUp) Then
                Add(lineUp)
            End If
            lineUp.SetValue(m_rectangle.Point(2), m_rectangle.Point(3))
        Else
            Remove(lineUp)
            lineUp = Nothing
        End If

        SetBounds()

    End Sub

    ''' <summary>
    ''' After the base move, Reset is called on the rectangle, as initRectangle also does after
    ''' SetValue.
    ''' </summary>
    Public Overrides Sub MoveTo(x As Double, y As Double)
        MyBase.MoveTo(x, y)
        m_rectangle.Reset()
    End Sub

    ''' <summary>
    ''' Nothing after Clear until the next Init or Modify.
    ''' </summary>
    Public ReadOnly Property Rectangle As vp_Rectangle
        Get
            Return m_rectangle
        End Get
    End Property

End Class
End Namespace
