Imports SellaVia
Imports SellaVia.ViewGraphic
Imports SellaVia.Math
Imports SellaVia.Data
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Angle marker with its vertex at (x0, y0). The sign of the angle gives the sweep direction.
''' Elements are added in a fixed order: start leg, end leg, two circles, arc, two arrow strokes,
''' label.
''' </summary>
Friend Class vp_AngleSegment
    Inherits vp_PartPicture


    Private text As vp_Text
    Private m_AngleSegment As AngleSegment

    Public Sub New(ByVal viewPort As vp_Viewport, ByVal x0 As Double, ByVal y0 As Double, ByVal startAngle As Double, ByVal angle As Double)
        ' The data must exist before the graphic is built, because the graphic reads every point
        ' from m_AngleSegment. The default line width is 1, and with no font the label keeps its
        ' default font.
        CreateAngleSegmentData(x0, y0, startAngle, angle)
        CreateAngleSegmentGraphic(viewPort, m_AngleSegment, angle, 1.0F, Nothing)
    End Sub

    Private Class AngleSegment
        Public Property StartLine As ILineSection
        Public Property EndLine As ILineSection
        Public Property Arc As IArcSection
        Public Property IntersectionArcStartLine As Vector2D
        Public Property IntersectionArcEndLine As Vector2D
        Public Property TextVector As Vector2D
        Public Property ArrowLine1 As ILineSection
        Public Property ArrowLine2 As ILineSection
    End Class

    Private Sub CreateAngleSegmentGraphic(ByVal viewPort As vp_Viewport, ByVal angleSegment As AngleSegment, ByVal angle As Double, ByVal lineWidth As Single, ByVal textFont As Font)
        Me.Viewport = viewPort
        m_AngleSegment = angleSegment
        Dim line As vp_Line

        'Erste Linie StartLine
        line = New vp_Line()
        Me.Add(line)
        line.LineColor = Color.Blue
        ' The printer width is one fifth of the screen width, e.g. 1.0 gives 0.2.
        line.SetLineWidth(lineWidth, lineWidth / 5.0F)
        line.SetValue(angleSegment.StartLine.StartVector.X, angleSegment.StartLine.StartVector.Y, angleSegment.StartLine.EndVector.X, angleSegment.StartLine.EndVector.Y)

        'Zweite Linie EndLine
        line = New vp_Line()
        Me.Add(line)
        line.LineColor = Color.Blue
        line.SetLineWidth(lineWidth, lineWidth / 5.0F)
        line.SetValue(angleSegment.EndLine.StartVector.X, angleSegment.EndLine.StartVector.Y, angleSegment.EndLine.EndVector.X, angleSegment.EndLine.EndVector.Y)

        Dim circle As vp_Circle

        'Erster Kreis am Endpunkt der ersten Linie
        circle = New vp_Circle()
        Me.Add(circle)
        circle.LineColor = Color.Blue
        circle.SetLineWidth(lineWidth, lineWidth / 5.0F)
        ' A small circle of radius 1 marks where the arc meets each leg.
        circle.SetValue(angleSegment.IntersectionArcStartLine.X, angleSegment.IntersectionArcStartLine.Y, 1.0R)

        'Zweiter Kreis am Endpunkt der zweiten Linie
        circle = New vp_Circle()
        Me.Add(circle)
        circle.LineColor = Color.Blue
        circle.SetLineWidth(lineWidth, lineWidth / 5.0F)
        circle.SetValue(angleSegment.IntersectionArcEndLine.X, angleSegment.IntersectionArcEndLine.Y, 1.0R)

        Dim arcSection As vp_Arc

        'Bogen zwischen den beiden Kreisen
        arcSection = New vp_Arc()
        Me.Add(arcSection)
        arcSection.LineColor = Color.Blue
        arcSection.SetLineWidth(lineWidth, lineWidth / 5.0F)
        ' For a negative rotation the start and end angles are passed swapped, so the arc covers
        ' the same sweep in either direction.
        If angleSegment.Arc.Rotation = EMathDirection.Positive Then
            arcSection.SetValue(angleSegment.Arc.CenterVector.X, angleSegment.Arc.CenterVector.Y, angleSegment.Arc.Radius, angleSegment.Arc.StartAngle, angleSegment.Arc.EndAngle)
        Else
            arcSection.SetValue(angleSegment.Arc.CenterVector.X, angleSegment.Arc.CenterVector.Y, angleSegment.Arc.Radius, angleSegment.Arc.EndAngle, angleSegment.Arc.StartAngle)
        End If

        'Erste Strich oberhalb der Bemaßungslinie
        line = New vp_Line()
        Me.Add(line)
        line.LineColor = Color.Blue
        line.SetLineWidth(lineWidth, lineWidth / 5.0F)
        line.SetValue(angleSegment.ArrowLine1.StartVector.X, angleSegment.ArrowLine1.StartVector.Y, angleSegment.ArrowLine1.EndVector.X, angleSegment.ArrowLine1.EndVector.Y)

        'Zweite Strich oberhalb der Bemaßungslinie
        line = New vp_Line()
        Me.Add(line)
        line.LineColor = Color.Blue
        line.SetLineWidth(lineWidth, lineWidth / 5.0F)
        line.SetValue(angleSegment.ArrowLine2.StartVector.X, angleSegment.ArrowLine2.StartVector.Y, angleSegment.ArrowLine2.EndVector.X, angleSegment.ArrowLine2.EndVector.Y)


        'Text in der Mitte vp_Arc
        text = New vp_Text()
        Me.Add(text)
        text.Color = Color.Blue
        If textFont IsNot Nothing Then
            text.Font = textFont
        End If
        ' The label shows the absolute angle with at most one decimal, e.g. -90 gives "90°" and
        ' 12.34 gives "12.3°".
        text.SetValue(angleSegment.TextVector.X, angleSegment.TextVector.Y, String.Format("{0:0.#}°", System.Math.Abs(angle)))
        text.VerticalAlignment = StringAlignment.Center
        Dim helperVector As Vector2D = angleSegment.TextVector - angleSegment.Arc.CenterVector
        ' Labels right of the vertex are aligned Near and labels left of it Far, so the text
        ' extends away from the vertex.
        If helperVector.Angle <= 90 Then
            text.HorizontalAlignment = StringAlignment.Near
        ElseIf helperVector.Angle <= 180 Then
            text.HorizontalAlignment = StringAlignment.Far
        ElseIf helperVector.Angle <= 270 Then
            text.HorizontalAlignment = StringAlignment.Far
        Else
            text.HorizontalAlignment = StringAlignment.Near
        End If

    End Sub
    Private Sub CreateAngleSegmentData(ByVal x0 As Double, ByVal y0 As Double, ByVal startAngle As Double, ByVal angle As Double)
        ' The arc and both marker circles lie 20 from the vertex. The legs reach 5 beyond the arc
        ' (length 25), and the arrow strokes are 3 long.
        Dim radius_Circle As Double = 20.0R
        Dim distance_Arrow As Double = 5.0R
        Dim arrowLength As Double = 3.0R

        m_AngleSegment = New AngleSegment()
        Dim point0 As New Vector2D(x0, y0)


        '################# Startlinie #############################

        'StartLine: Startvector von der Linie
        Dim startLine As New LineSection()
        startLine.StartVector = New Vector2D(x0, y0)

        'Liefert den Einheitsvektor (1,0), gedreht um den StartAngle
        Dim lineVector As New Vector2D(1.0R, 0.0R)
        ' Example: vertex (0,0) and startAngle 0 put the start marker at (20,0) and the start leg
        ' end at (25,0).
        lineVector.Rotate(startAngle)

        'IntersectionArcStartLine: Zeichnet eine Kreis um die Start Position
        m_AngleSegment.IntersectionArcStartLine = New Vector2D(x0, y0)
        'Die neue Position wird mit dem Radius des Kreises bestimmt
        m_AngleSegment.IntersectionArcStartLine += lineVector * radius_Circle

        'Endvector der Linie wird aus dem Startvector + Einheitvektor * Radius+Distance
        startLine.EndVector = startLine.StartVector + lineVector * (radius_Circle + distance_Arrow)

        'StartLine speichern
        m_AngleSegment.StartLine = startLine

        '################# Endlinie #############################
        'EndLine: Startvector bei (x0,y0)
        Dim endline As New LineSection()
        endline.StartVector = New Vector2D(x0, y0)

        'Endvector wird um den Winkel gedreht
        endline.EndVector = New Vector2D(startLine.EndVector.X, startLine.EndVector.Y)
        ' The end leg is the start leg turned by angle about the vertex. With angle 90 in the
        ' example above it ends at (0,25).
        endline.EndVector.RotateAt(angle, point0)

        'EndLine speichern
        m_AngleSegment.EndLine = endline

        'Zeichnet einen Kreis um die End Position
        m_AngleSegment.IntersectionArcEndLine = New Vector2D(m_AngleSegment.IntersectionArcStartLine.X, m_AngleSegment.IntersectionArcStartLine.Y)
        'Roteiert einen Kreis um den Winkel
        m_AngleSegment.IntersectionArcEndLine.RotateAt(angle, point0)
        '################# Bogen #############################
        'Bogen
        Dim arc As New ArcSection()
        m_AngleSegment.Arc = arc

        'Mittelpunkt bei (x0,y0)
        arc.CenterVector = New Vector2D(point0.X, point0.Y)
        arc.Radius = radius_Circle

        'Startvector des Bogens bei der ersten IntersectionArc
        arc.StartVector = New Vector2D(m_AngleSegment.IntersectionArcStartLine.X, m_AngleSegment.IntersectionArcStartLine.Y)
        'Endvector des Bogens bei der zweiten IntersectionArc
        arc.EndVector = New Vector2D(m_AngleSegment.IntersectionArcEndLine.X, m_AngleSegment.IntersectionArcEndLine.Y)

        ' An angle of exactly 0 counts as negative.
        arc.Rotation = IIf(angle > 0, EMathDirection.Positive, EMathDirection.Negative)


        '################# Arrow #############################        
        'Zwei Einheitsvektor zuerst nach oben gerichtete
        Dim arrowLine1 As New LineSection
        Dim arrowLine2 As New LineSection
        m_AngleSegment.ArrowLine1 = arrowLine1
        m_AngleSegment.ArrowLine2 = arrowLine2

        'Startvector zeigt in Richtung (x0,y0) + radius_Circle                          Raus aus der Mitte
        arrowLine1.StartVector = point0 + New UnitVector2D(1, 0) * radius_Circle
        arrowLine2.StartVector = New Vector2D(arrowLine1.StartVector.X, arrowLine1.StartVector.Y)
        If angle < 0 Then
            ' Endvector zeigt in Richtung  (X0,Y0) + (radius_Circle +distance_Arrow)       Raus aus der Probe (P1) hinter der NK- Linie
            arrowLine1.EndVector = arrowLine1.StartVector + New UnitVector2D(1, 1) * arrowLength
            arrowLine2.EndVector = arrowLine2.StartVector + New UnitVector2D(-1, 1) * arrowLength

        Else
            arrowLine1.EndVector = arrowLine1.StartVector + New UnitVector2D(1, -1) * arrowLength
            arrowLine2.EndVector = arrowLine2.StartVector + New UnitVector2D(-1, -1) * arrowLength
        End If

        'Rotieren der Srichlinien im Uhrzeigersinn um den Winkel von Endposition 
        Dim rotationAngle As Double = (arc.EndVector - arc.CenterVector).Angle
        arrowLine1.StartVector.RotateAt(rotationAngle, point0)
        arrowLine1.EndVector.RotateAt(rotationAngle, point0)
        arrowLine2.StartVector.RotateAt(rotationAngle, point0)
        arrowLine2.EndVector.RotateAt(rotationAngle, point0)


        Dim bisectorsOfAnAngleVector As Vector2D = VectorGeo.BisectorsOfAnAngle(startLine.EndVector - startLine.StartVector, endline.EndVector - endline.StartVector)
        ' A near-zero bisector has no direction to normalise. The start direction turned 90°
        ' toward the arc's rotation is used instead.
        If bisectorsOfAnAngleVector.Length < 0.001 Then
            'Bisector hat 0
            'Test um den Winkel wegen richtige Winkel von x0,y0 weg:  von 90  weg,  bis -90 weg
            bisectorsOfAnAngleVector = arc.StartVector - arc.CenterVector
            bisectorsOfAnAngleVector.Rotate(IIf(arc.Rotation = EMathDirection.Positive, 90.0R, -90.0R))
        End If

        bisectorsOfAnAngleVector.Normalize()
        ' The label sits 25 from the vertex, level with the leg ends and 5 beyond the arc.
        bisectorsOfAnAngleVector *= radius_Circle + distance_Arrow
        ' Above 180° the arc sweeps the larger side, so the bisector is flipped to point into it.
        If System.Math.Abs(angle) > 180 Then
            'fur elliptischen Zeichen ändert sich bei großeren Winkel die Richtung von zeichnen
            bisectorsOfAnAngleVector.Negate()
        End If
        bisectorsOfAnAngleVector = point0 + bisectorsOfAnAngleVector

        m_AngleSegment.TextVector = bisectorsOfAnAngleVector
    End Sub

    ''' <summary>
    ''' Replaces the width of lines, arcs and circles, including the 1/5 printer ratio set at
    ''' construction. The label is not affected.
    ''' </summary>
    Public Sub SetLineWidth(screenWidth As Single, printerWidth As Single)

        'Holt alle Linien        
        Collection.OfType(Of vp_Line).ToList.ForEach(Sub(n) n.SetLineWidth(screenWidth, printerWidth))

        'Holt alle Bögen      
        Collection.OfType(Of vp_Arc).ToList.ForEach(Sub(n) n.SetLineWidth(screenWidth, printerWidth))

        'Holt alle Kreise       
        Collection.OfType(Of vp_Circle).ToList.ForEach(Sub(n) n.SetLineWidth(screenWidth, printerWidth))

    End Sub

End Class
