' Draws a position balloon: a white circle holding a position number, plus either a marking text
' to its right or a leader line to a reference point. Each SetValues overload clears the group
' first and rebuilds its child shapes, so it can be called repeatedly. For DXF export the circle
' is drawn at twice its screen radius, and the leader line is shortened to meet it using a point
' stored by the leader-line overload. The shapes are restored afterwards.
Imports System.Drawing
Imports SellaVia

Public Class PositionMarking
    Inherits ViewGraphic.vp_PartPicture
    Implements IMarking

    ''' <summary>
    ''' Circle radius in drawing units, which also sets the marking text offset and the leader-line
    ''' end points.
    ''' </summary>
    Protected radius As Double = 3.75
    Protected m_positionNumber As String = String.Empty
    ''' <summary>
    ''' Where the leader line must end when the circle is exported at doubled radius; only the
    ''' leader-line overload sets it.
    ''' </summary>
    Private dxfCirclePoint As ViewGraphic.vp_Point = Nothing

    Public Sub New()
        MyBase.New
    End Sub

    Public ReadOnly Property PositionNumber As String
        Get
            Return m_positionNumber
        End Get
    End Property

    Public Overloads Sub SetValues(ByVal insertPoint As ViewGraphic.vp_Point, ByVal posNumber As String, ByVal posMarking As String) Implements IMarking.SetValues
        SetValues(insertPoint.X, insertPoint.Y, posNumber, posMarking)
    End Sub

    Public Overloads Sub SetValues(ByVal x As Double, ByVal y As Double, ByVal posNumber As String, ByVal posMarking As String) Implements IMarking.SetValues
        Clear()

        m_positionNumber = posNumber

        'große Kreis
        Dim csys As New ViewGraphic.vp_Circle()
        Add(csys)
        csys.SetValue(0, 0, radius)
        csys.FillColor = Color.White
        csys.LineColor = Color.Black

        'Positionsnummer
        Dim number As New ViewGraphic.vp_Text()
        Add(number)
        number.SetValue(0, 0, posNumber, Viewport.Font)
        number.HorizontalAlignment = StringAlignment.Center
        number.VerticalAlignment = StringAlignment.Center

        'Positionskennung/Markierung
        Dim marking As New ViewGraphic.vp_Text()
        Add(marking)
        ' The marking starts 2 * radius from the circle center, one radius clear of the circle's
        ' right edge.
        marking.SetValue(2 * radius, 0, posMarking, Viewport.Font)
        marking.VerticalAlignment = StringAlignment.Center

        ' Shifts the whole group so the circle center sits at (x + radius, y), which puts its left
        ' edge on the insert point.
        Move(x + radius, y)
    End Sub


    Public Overloads Sub SetValues(ByVal insertPoint As ViewGraphic.vp_Point, ByVal referencePoint As ViewGraphic.vp_Point, ByVal posNumber As Integer)
        Clear()

        m_positionNumber = posNumber.ToString

        'große Kreis
        Dim csys As New ViewGraphic.vp_Circle()
        Add(csys)
        csys.SetValue(0, 0, radius)
        csys.FillColor = Color.White
        csys.LineColor = Color.Black


        'Positionsnummer
        Dim number As New ViewGraphic.vp_Text()
        Add(number)
        number.SetValue(0, 0, posNumber.ToString, Viewport.Font)
        number.HorizontalAlignment = StringAlignment.Center
        number.VerticalAlignment = StringAlignment.Center

        ' The group is moved before the leader line is added, so the line keeps the absolute
        ' coordinates it is given below.
        Move(insertPoint.X, insertPoint.Y)

        'Linie zur Referenz
        Dim refLine As New ViewGraphic.vp_Line()
        Add(refLine)
        ' p lies one radius from the insert point toward the reference, on the circle's edge, so
        ' the line stops at the circle rather than at its center.
        Dim p As ViewGraphic.vp_Point = ViewGraphic.Geo.GetPointOnLineWithDistance(insertPoint, referencePoint, radius)
        refLine.SetValue(referencePoint, p)

        dxfCirclePoint = ViewGraphic.Geo.GetPointOnLineWithDistance(insertPoint, referencePoint, radius * 2)
    End Sub

    Public Overrides Sub DXF()
        ' The first circle and first line in the collection are the ones created by SetValues.
        Dim circle As ViewGraphic.vp_Circle = TryCast(Collection.Where(Function(n) TypeOf n Is ViewGraphic.vp_Circle).FirstOrDefault(), ViewGraphic.vp_Circle)
        If circle IsNot Nothing Then
            circle.SetValue(circle.MPoint.X, circle.MPoint.Y, radius * 2)
        End If

        Dim line As ViewGraphic.vp_Line = TryCast(Collection.Where(Function(n) TypeOf n Is ViewGraphic.vp_Line).FirstOrDefault(), ViewGraphic.vp_Line)
        Dim endp As ViewGraphic.vp_Point = Nothing
        If line IsNot Nothing Then
            endp = line.EndPoint
            line.SetValue(line.StartPoint, dxfCirclePoint)
        End If
        ' The base export runs while the enlarged circle and the moved line end are in place. Both
        ' are reset afterwards, so the on-screen drawing is unchanged.
        MyBase.DXF()

        If circle IsNot Nothing Then
            circle.SetValue(circle.MPoint.X, circle.MPoint.Y, radius)
        End If

        If line IsNot Nothing Then
            line.SetValue(line.StartPoint, endp)
        End If
    End Sub
End Class
