''' <summary>
''' Plane and space geometry on the points of the viewport. Angles are in degrees, positive
''' counter-clockwise; the rotating and moving members change the given point in place.
''' </summary>
Public NotInheritable Class Geo

    Private Const Eps As Double = 0.000000001

    Private Sub New()
    End Sub

    Public Shared Function Distance(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Return System.Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
    End Function

    ''' <summary>Distance in space, so Z counts too.</summary>
    Public Shared Function Distance(p1 As vp_Point, p2 As vp_Point) As Double
        Return System.Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2 + (p2.Z - p1.Z) ^ 2)
    End Function

    Public Shared Sub Move(p As vp_Point, dx As Double, dy As Double)
        Move(p, dx, dy, 0)
    End Sub

    Public Shared Sub Move(p As vp_Point, dx As Double, dy As Double, dz As Double)
        p.X += dx
        p.Y += dy
        p.Z += dz
    End Sub

    ''' <summary>Turns p in the XY plane about center by angle; Z stays.</summary>
    Public Shared Sub DrivePoint_DEG(p As vp_Point, center As vp_Point, angle As Double)
        Dim x As Double = p.X, y As Double = p.Y
        Rotate(x, y, center.X, center.Y, angle)
        p.X = x
        p.Y = y
    End Sub

    Public Shared Sub DrivePoint_DEG(ByRef p As PointF, center As PointF, angle As Double)
        Dim x As Double = p.X, y As Double = p.Y
        Rotate(x, y, center.X, center.Y, angle)
        p = New PointF(CSng(x), CSng(y))
    End Sub

    ''' <summary>Turns p about the axes through center: first about X, then Y, then Z.</summary>
    Public Shared Sub DrivePointXYZ_DEG(p As vp_Point, center As vp_Point, angleX As Double, angleY As Double, angleZ As Double)
        Dim x As Double = p.X, y As Double = p.Y, z As Double = p.Z
        Rotate(y, z, center.Y, center.Z, angleX)
        Rotate(z, x, center.Z, center.X, angleY)
        Rotate(x, y, center.X, center.Y, angleZ)
        p.X = x
        p.Y = y
        p.Z = z
    End Sub

    ''' <summary>Mirrors p at the line through basePoint with the direction angle.</summary>
    Public Shared Sub Mirror(p As vp_Point, basePoint As vp_Point, angle As Double)
        Dim r As Double = 2 * angle * System.Math.PI / 180
        Dim dx As Double = p.X - basePoint.X, dy As Double = p.Y - basePoint.Y
        p.X = basePoint.X + dx * System.Math.Cos(r) + dy * System.Math.Sin(r)
        p.Y = basePoint.Y + dx * System.Math.Sin(r) - dy * System.Math.Cos(r)
    End Sub

    ''' <summary>
    ''' Intersection of the lines 1-2 and 3-4, or Nothing when they are parallel or, where
    ''' asked, when it lies outside a section.
    ''' </summary>
    Public Shared Function CutLines(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                    x3 As Double, y3 As Double, x4 As Double, y4 As Double,
                                    onSection1 As Boolean, onSection2 As Boolean) As vp_Point
        Dim d As Double = (x2 - x1) * (y4 - y3) - (y2 - y1) * (x4 - x3)
        If System.Math.Abs(d) < Eps Then Return Nothing
        Dim t As Double = ((x3 - x1) * (y4 - y3) - (y3 - y1) * (x4 - x3)) / d
        Dim u As Double = ((x3 - x1) * (y2 - y1) - (y3 - y1) * (x2 - x1)) / d
        If onSection1 AndAlso (t < -Eps OrElse t > 1 + Eps) Then Return Nothing
        If onSection2 AndAlso (u < -Eps OrElse u > 1 + Eps) Then Return Nothing
        Return New vp_Point(x1 + t * (x2 - x1), y1 + t * (y2 - y1))
    End Function

    ''' <summary>True when (px, py) lies on the section from (x1, y1) to (x2, y2).</summary>
    Public Shared Function IsPointOfLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, px As Double, py As Double) As Boolean
        Return System.Math.Abs(Distance(x1, y1, px, py) + Distance(px, py, x2, y2) - Distance(x1, y1, x2, y2)) < 0.000001
    End Function

    ''' <summary>
    ''' True when p, seen from center, lies within the arc that runs from startPoint through
    ''' midPoint to endPoint.
    ''' </summary>
    Public Shared Function IsPointOnArc(center As vp_Point, startPoint As vp_Point, midPoint As vp_Point, endPoint As vp_Point, p As vp_Point) As Boolean
        Dim startAngle As Double = AngleOf(center, startPoint)
        Dim sweepToEnd As Double = Normalize(AngleOf(center, endPoint) - startAngle)
        Dim sweepToP As Double = Normalize(AngleOf(center, p) - startAngle)
        ' The mid point tells whether the arc runs counter-clockwise or clockwise from the start.
        If Normalize(AngleOf(center, midPoint) - startAngle) <= sweepToEnd Then
            Return sweepToP <= sweepToEnd + Eps
        End If
        Return sweepToP + Eps >= sweepToEnd OrElse sweepToP < Eps
    End Function

    ''' <summary>Centroid of the area of a closed polygon; for a degenerate one, the mean of its points.</summary>
    Public Shared Sub CentroidXY(points As List(Of PointF), ByRef cX As Double, ByRef cY As Double)
        Dim area As Double = 0, sx As Double = 0, sy As Double = 0
        For i As Integer = 0 To points.Count - 1
            Dim a As PointF = points(i), b As PointF = points((i + 1) Mod points.Count)
            Dim cross As Double = CDbl(a.X) * b.Y - CDbl(b.X) * a.Y
            area += cross
            sx += (CDbl(a.X) + b.X) * cross
            sy += (CDbl(a.Y) + b.Y) * cross
        Next
        If System.Math.Abs(area) < Eps Then
            cX = points.Average(Function(q) q.X)
            cY = points.Average(Function(q) q.Y)
        Else
            cX = sx / (3 * area)
            cY = sy / (3 * area)
        End If
    End Sub

    ''' <summary>The point on the line from p1 towards p2 at the given distance from p1.</summary>
    Public Shared Function GetPointOnLineWithDistance(p1 As vp_Point, p2 As vp_Point, distance As Double) As vp_Point
        Dim length As Double = Geo.Distance(p1, p2)
        If length < Eps Then Return p1.Clone
        Dim f As Double = distance / length
        Return New vp_Point(p1.X + (p2.X - p1.X) * f, p1.Y + (p2.Y - p1.Y) * f, p1.Z + (p2.Z - p1.Z) * f)
    End Function

    Private Shared Sub Rotate(ByRef a As Double, ByRef b As Double, centerA As Double, centerB As Double, angle As Double)
        Dim r As Double = angle * System.Math.PI / 180
        Dim da As Double = a - centerA, db As Double = b - centerB
        a = centerA + da * System.Math.Cos(r) - db * System.Math.Sin(r)
        b = centerB + da * System.Math.Sin(r) + db * System.Math.Cos(r)
    End Sub

    Private Shared Function AngleOf(center As vp_Point, p As vp_Point) As Double
        Return System.Math.Atan2(p.Y - center.Y, p.X - center.X) * 180 / System.Math.PI
    End Function

    Private Shared Function Normalize(angle As Double) As Double
        angle = angle Mod 360
        Return If(angle < 0, angle + 360, angle)
    End Function

End Class
