' Draws steel shear-head cross-sections as 2D polygons from HEB or U profile dimensions. Each
' class rebuilds its outline whenever its Profile is set. The rebuild converts every length to
' centimetres and adds a chain of absolute and relative points with fillet curves. It then runs
' Move, Drive and SetBounds on the finished outline.
Imports SellaVia.ViewGraphic
Imports SolritoZ.Graphic2D

Public Class SteelShearHeadHEBPolygonCut
    Inherits vp_Polygon

    Protected ReadOnly m_measurementUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear) = SellaVia.Measurement.Linear.cm

    ''' <summary>
    ''' The base constructor runs first so that init can test Me.Viewport; init leaves the polygon
    ''' empty if it is Nothing.
    ''' </summary>
    Public Sub New(ByVal viewPort As vp_Viewport, profile As SteelShearHeadHEBProfile)
        MyBase.New(viewPort)
        Me.Profile = profile
    End Sub

    Public WriteOnly Property Profile As SteelShearHeadHEBProfile
        Set(value As SteelShearHeadHEBProfile)
            init(value)
        End Set
    End Property
    ''' <summary>
    ''' Clear runs first, so assigning Profile again replaces the outline rather than appending to
    ''' it; a Nothing profile leaves it empty.
    ''' </summary>
    Private Sub init(ByVal profile As SteelShearHeadHEBProfile)
        Me.Clear()
        If Me.Viewport Is Nothing OrElse profile Is Nothing Then Exit Sub
        Dim H As Double = profile.H.Value(m_measurementUnit)
        Dim B As Double = profile.B.Value(m_measurementUnit)
        Dim TG As Double = profile.TG.Value(m_measurementUnit)
        Dim TS1 As Double = profile.TS.Value(m_measurementUnit)
        Dim TS2 As Double = profile.TS.Value(m_measurementUnit)
        Dim R As Double = profile.R.Value(m_measurementUnit)
        Dim R1 As Double = profile.R.Value(m_measurementUnit)
        Dim R2 As Double = profile.R.Value(m_measurementUnit)
        Dim alfa As Double = profile.Alfa
        Dim alfaRad As Double = profile.Alfa * Math.PI / 180

     ' The flanges are TG wide along x and the web is centred on y = 0. For H=20, TS=1, R=2, the
     ' step at the next-but-one line is -10+0.5+2 = -7.5, stopping at y=2.5 (TS/2+R), where the
     ' web fillet starts.
     NewPoint(-B / 2, 0)
     NewPointDelta(0, H / 2)
     NewPointDelta(TG, 0)
     NewPointDelta(0, -H / 2 + TS2 / 2 + R)
     CreateCurve(R, 0, 90, 8)
     NewPointDelta(B - 2 * R - 2 * TG, 0)
     CreateCurve(0, R, 90, 8)
     NewPointDelta(0, H / 2 - R - TS2 / 2)
     NewPointDelta(TG, 0)
     NewPointDelta(0, -H)
     NewPointDelta(-TG, 0)
     NewPointDelta(0, H / 2 - TS2 / 2 - R)
     CreateCurve(-R, 0, 90, 8)
     NewPointDelta(-B + 2 * R + 2 * TG, 0)
     CreateCurve(0, -R, 90, 8)
     NewPointDelta(0, -H / 2 + TS2 / 2 + R)
     NewPointDelta(-TG, 0)

     ' These calls come only after the last point is added, and SetBounds runs after them.
     Move(0, -H / 2)
     Drive(New vp_Point, -90)
     SetBounds()

  End Sub
  Private Function getRad(ByVal startArc As Double, ByVal endArc As Double) As Integer
     Return Math.Ceiling(Math.Abs(endArc - startArc)) / 9
  End Function

End Class


Public Class SteelShearHeadUPolygonCut
  Inherits vp_Polygon

  Protected ReadOnly m_measurementUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear) = SellaVia.Measurement.Linear.cm
  Public Sub New(ByVal viewPort As vp_Viewport, profile As SteelShearHeadUProfile)
     MyBase.New(viewPort)
     Me.Profile = profile
  End Sub

  Public WriteOnly Property Profile As SteelShearHeadUProfile
     Set(value As SteelShearHeadUProfile)
        init(value)
     End Set
  End Property
  Private Sub init(ByVal profile As SteelShearHeadUProfile)
     Me.Clear()
     If Me.Viewport Is Nothing OrElse profile Is Nothing Then Exit Sub
     Dim H As Double = profile.H.Value(m_measurementUnit)
     Dim B As Double = profile.B.Value(m_measurementUnit)
     Dim S As Double = profile.S.Value(m_measurementUnit)
     Dim T As Double = profile.T.Value(m_measurementUnit)
     Dim R1 As Double = profile.R1.Value(m_measurementUnit)
     Dim R2 As Double = profile.R2.Value(m_measurementUnit)
     Dim H1 As Double = profile.H1.Value(m_measurementUnit)
     Dim alfa As Double = profile.Alfa
     Dim alfaRad As Double = profile.Alfa * Math.PI / 180
     ' With alfa = 0 the first fillet point oMP works out to (-B/2+R2, S); a nonzero alfa shifts
     ' it along the inclined flange face.
     NewPoint(0, 0)
     NewPointDelta(-B / 2, 0)
     NewPointDelta(0, H)
     CreateCurve(0, -R2, alfa - 90, getRad(alfa, -90))
     Dim oMP As New vp_Point(-B / 2 + R2 * Math.Cos(alfaRad) + (R2 * Math.Sin(alfaRad) + H - R2 - S - R1) * Math.Tan(alfaRad) + Math.Tan(alfaRad) * R1 * Math.Sin(alfaRad), S + R1 - R1 * Math.Sin(alfaRad))
     NewPoint(oMP)
     CreateCurve(Math.Cos(alfaRad) * R1, Math.Sin(alfaRad) * R1, 90 - alfa, getRad(180 + alfa, 270))
     ' The last point lies at negative x, so a step of twice its magnitude lands on its mirror
     ' image across x = 0.
     NewPointDelta(Math.Abs(mPoint(Count - 1).X) * 2, 0)
     CreateCurve(0, R1, 90 - alfa, getRad(180 + alfa, 270))
     oMP = New vp_Point(B / 2 - R2 * Math.Cos(alfaRad), H - R2 + R2 * Math.Sin(alfaRad))
     NewPoint(oMP)
     CreateCurve(Math.Cos(alfaRad) * R2, -Math.Sin(alfaRad) * R2, -(90 - alfa), getRad(180 + alfa, 90))
     NewPointDelta(0, -H)

     Move(0, -H / 2)
     Drive(New vp_Point, -90)
     SetBounds()
  End Sub

  ''' <summary>
  ''' Result is Ceiling(|end-start|)/9 converted to Integer by rounding. For example, alfa=8 gives
  ''' getRad(8,-90) = 98/9 ≈ 10.9, which becomes 11.
  ''' </summary>
  Private Function getRad(ByVal startArc As Double, ByVal endArc As Double) As Integer
     Return Math.Ceiling(Math.Abs(endArc - startArc)) / 9
  End Function

End Class
