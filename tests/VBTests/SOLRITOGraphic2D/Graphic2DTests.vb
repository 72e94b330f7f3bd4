Imports System.Drawing
Imports System.IO
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports SOLRITO.Arrangement
Imports SOLRITO.Contracts
Imports SOLRITO.Graphic2D
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOGraphic2DTests

    ''' <summary>
    ''' The program's 2D graphic as its graphic service makes it, on an application container with
    ''' the program's services: a 400 x 300 mm column in a slab h = 250 mm, d = 210 mm, C30/37,
    ''' rho = 1.0 %, VEd = 800 kN + 5 %, whose stud rails the program's calculation service places
    ''' (EC2FRA). The viewport draws into a bitmap, as the 2D window has it draw into its picture box.
    ''' </summary>
    Public Class Graphic2DTests

        ''' <summary>
        ''' The side rails of the A12 arrangement the calculation takes (cm from the column centre):
        ''' on the faces, at the middle of each half side, pointing away from the column.
        ''' </summary>
        Private Shared ReadOnly SideRails As (Start As Vector2D, Direction As Vector2D)() = {
            (New Vector2D(20, 7.5), New Vector2D(1, 0)), (New Vector2D(20, -7.5), New Vector2D(1, 0)), (New Vector2D(-20, 7.5), New Vector2D(-1, 0)), (New Vector2D(-20, -7.5), New Vector2D(-1, 0)),
            (New Vector2D(10, 15), New Vector2D(0, 1)), (New Vector2D(-10, 15), New Vector2D(0, 1)), (New Vector2D(10, -15), New Vector2D(0, -1)), (New Vector2D(-10, -15), New Vector2D(0, -1))}

        Private ReadOnly m_calculation As ICalculationService
        Private ReadOnly m_app As New ApplicationServices(ApplicationRuntime.Production)
        Private ReadOnly m_controller As IViewController
        Private ReadOnly m_position As HDBPosition
        Private ReadOnly m_bitmap As New Bitmap(1000, 1700)
        Private m_graphic As Graphic2D

        Public Sub New()
            m_app.LoadServices({GetType(ApplicationServices).Assembly, GetType(ArrangementService).Assembly, GetType(SOLRITO.Perimeter.PerimeterService).Assembly,
                                GetType(SOLRITO.Extended.VarNameService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, GetType(Graphic2D).Assembly,
                                GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            m_calculation = DirectCast(m_app.GetService(GetType(ICalculationService)), ICalculationService)
            m_controller = DirectCast(m_app.GetService(GetType(IViewController)), IViewController)
            m_position = DirectCast(m_controller.Model, HDBPosition)
            m_position.Common.UnitCase = 1
            m_position.Geometry.Column.a(Linear.mm) = 400
            m_position.Geometry.Column.b(Linear.mm) = 300
            m_position.Geometry.Slab.h(Linear.mm) = 250
            m_position.Geometry.Slab.dm(Linear.mm) = 210
            m_position.Geometry.Slab.Concrete = "C30/37"
            m_position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(m_position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            m_position.Loads.StaticLoad.VEd(Pointload.kN) = 800
            m_position.Loads.StaticLoad.LoadIncreasePercent = 5
            m_position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            m_position.Common.DesignCode = "EC2FRA"
        End Sub

        ''' <summary>The graphic on the controller's position, shown, after a calculation placed the rails.</summary>
        Private Sub Show(Optional calculate As Boolean = True)
            m_graphic = New Graphic2D(New GraphicProviderFactory().GetGraphicProvider(m_app))
            m_graphic.Picture.Viewport.SetPictureControls(m_bitmap)
            m_graphic.Picture.Viewport.Enabled = True
            m_controller.Refresh()
            If calculate Then m_calculation.Start()
        End Sub

        Private Sub Render()
            m_graphic.Picture.Reset()
            m_graphic.Picture.Viewport.Size(0, 0, m_bitmap.Width, m_bitmap.Height, True)
        End Sub

        ''' <summary>The colour drawn at a point of the drawing (cm): the viewport's pixel mapping inverted.</summary>
        Private Function ColorAt(point As Vector2D) As Integer
            Dim viewport = m_graphic.Picture.Viewport
            Dim scale As Double = 1 / (viewport(1) - viewport(0))
            Return m_bitmap.GetPixel(CInt((point.X - viewport(0)) * scale), CInt((viewport.Y_phys(0) - point.Y) * scale)).ToArgb()
        End Function

        Private Function Plan() As GeoPlan
            Return m_graphic.Picture.Collection.OfType(Of GeoPlan).Single()
        End Function

        Private Shared Function Parts(Of T As vp_ViewBase)(picture As vp_PartPicture) As IEnumerable(Of T)
            Return picture.Collection.OfType(Of T).Concat(picture.Collection.OfType(Of vp_PartPicture).SelectMany(Function(p) Parts(Of T)(p)))
        End Function

        Private Function ColumnCentre() As Vector2D
            Dim bounds = Parts(Of SupportPlan)(Plan()).Single().Bounds
            Return New Vector2D(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2)
        End Function

        <Fact>
        Public Sub PlanShowsTheColumnAndTheRailsAtTheirPlaces()
            Show()
            Render()
            Dim centre = ColumnCentre()

            ' The column 400 x 300 mm is drawn in cm, filled in the column colour of the options (its
            ' centre holds the coordinate arrows).
            Dim column = Parts(Of SupportPlan)(Plan()).Single().Bounds
            Assert.Equal(New SizeF(40, 30), column.Size)
            Assert.Equal(Color.Gray.ToArgb(), ColorAt(centre + New Vector2D(-12, -8)))
            ' 1.05 * 800 kN lies above VRd,c = 0.12 k (rho fck)^(1/3) d u1 = 625 kN, u1 = 2 (a + b) + 4 pi d:
            ' the kernel takes A12 of "HDB-12/195-3/450", three anchors 150 mm apart from 75 mm. Each
            ' strip runs from the face (450 - 2) / 10 = 44.8 cm out, its middle anchor 22.5 cm along
            ' over the slab, the slab showing beyond its end.
            Dim strips = Parts(Of StudRailPlan)(Plan()).Select(Function(r) Parts(Of vp_Rectangle)(r).Single().Bounds).ToList()
            Assert.Equal(12, strips.Count)
            For Each rail In SideRails
                Dim startPoint = centre + rail.Start, endPoint = startPoint + rail.Direction * 44.8
                Assert.Contains(strips, Function(s) Math.Abs(s.Left - Math.Min(startPoint.X, endPoint.X)) < 0.01 AndAlso Math.Abs(s.Right - Math.Max(startPoint.X, endPoint.X)) < 0.01 AndAlso
                                    Math.Abs(s.Top - Math.Min(startPoint.Y, endPoint.Y)) < 0.01 AndAlso Math.Abs(s.Bottom - Math.Max(startPoint.Y, endPoint.Y)) < 0.01)
                Assert.NotEqual(Color.LightGray.ToArgb(), ColorAt(startPoint + rail.Direction * 22.5))
                Assert.Equal(Color.LightGray.ToArgb(), ColorAt(startPoint + rail.Direction * 47))
            Next
        End Sub

        <Fact>
        Public Sub DimensionLinesOfTheColumnShowItsSidesInTheDisplayUnit()
            Show()
            Dim texts = Parts(Of vp_Dimensional_Line)(Plan()).Where(Function(l) l.ID = "a" OrElse l.ID = "b") _
                .ToDictionary(Function(l) l.ID, Function(l) l.Collection.OfType(Of vp_Text).First().Text)

            ' The variable name, then the length in cm with one decimal.
            Assert.Equal("a = 40.0", texts("a"))
            Assert.Equal("b = 30.0", texts("b"))
        End Sub

        <Fact>
        Public Sub DxfExportHoldsTheColumnAndTheRailsWhereTheyAreDrawn()
            Show()
            Dim file As String = Path.GetTempFileName()
            m_graphic.Picture.DXF(file)
            Dim lines As String() = IO.File.ReadAllLines(file).Select(Function(l) l.Trim()).ToArray()
            IO.File.Delete(file)

            ' Each POLYLINE lists its VERTEX entities up to SEQEND, x after group 10, y after 20.
            Dim polylines As New List(Of List(Of PointF))
            For i As Integer = 0 To lines.Length - 2
                If lines(i) = "0" AndAlso lines(i + 1) = "POLYLINE" Then polylines.Add(New List(Of PointF))
                If lines(i) = "0" AndAlso lines(i + 1) = "VERTEX" Then
                    Dim x As Integer = Array.IndexOf(lines, "10", i)
                    polylines.Last().Add(New PointF(CSng(Double.Parse(lines(x + 1), Globalization.CultureInfo.InvariantCulture)), CSng(Double.Parse(lines(x + 3), Globalization.CultureInfo.InvariantCulture))))
                End If
            Next
            Dim c = ColumnCentre()
            Dim rectangles = polylines.Where(Function(p) p.Count = 4).Select(Function(p) RectangleF.FromLTRB(p.Min(Function(q) q.X), p.Min(Function(q) q.Y), p.Max(Function(q) q.X), p.Max(Function(q) q.Y))).ToList()

            Assert.Contains(RectangleF.FromLTRB(CSng(c.X - 20), CSng(c.Y - 15), CSng(c.X + 20), CSng(c.Y + 15)), rectangles)
            ' The strip of the upper rail to the right: 20 to 64.8 cm from the centre, about its axis.
            Assert.Contains(rectangles, Function(r) Math.Abs(r.Left - (c.X + 20)) < 0.01 AndAlso Math.Abs(r.Right - (c.X + 64.8)) < 0.01 AndAlso Math.Abs((r.Top + r.Bottom) / 2 - (c.Y + 7.5)) < 0.01)
        End Sub

        <Fact>
        Public Sub ChangedColumnColourOptionRecoloursTheDrawing()
            Show()
            Dim options = DirectCast(m_app.GetService(GetType(IOptionsService)), IOptionsService)
            options.SetValue(options.Options2D.ColumnColorOption, Color.Blue)
            Render()

            Assert.Equal(Color.Blue.ToArgb(), ColorAt(ColumnCentre() + New Vector2D(-12, -8)))
            ' Options are kept in the program's settings: the next test's services start with the default again.
            options.SetValue(options.Options2D.ColumnColorOption, Color.Gray)
        End Sub

        <Fact>
        Public Sub ClearedCalculationTakesTheRailsOffThePlan()
            Show()
            m_calculation.Clear()
            Render()

            Assert.Empty(Parts(Of StudRailPlan)(Plan()))
            Assert.Equal(Color.LightGray.ToArgb(), ColorAt(ColumnCentre() + SideRails(0).Start + SideRails(0).Direction * 22.5))
        End Sub

        ''' <summary>A 600 x 600 mm column on the given slab type, h = 300 mm, d = 250 mm, VEd = 2300 kN + 10 %, HDB-Z under ETA.</summary>
        Private Sub EnterHdbZPosition(slabType As EnumDictionary.SlabTyp)
            m_position.Geometry.Column.a(Linear.mm) = 600
            m_position.Geometry.Column.b(Linear.mm) = 600
            m_position.Geometry.Slab.SlabType = slabType
            m_position.Geometry.Slab.h(Linear.mm) = 300
            m_position.Geometry.Slab.dm(Linear.mm) = 250
            m_position.Loads.StaticLoad.VEd(Pointload.kN) = 2300
            m_position.Loads.StaticLoad.LoadIncreasePercent = 10
            m_position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            m_position.Common.DesignCode = "ETA"
        End Sub

        <Fact>
        Public Sub HdbZPositionPlanDrawsTheElementsOfItsResults()
            ' A 600 x 600 mm column in a ground slab h = 300 mm, d = 250 mm, VEd = 2300 kN + 10 %,
            ' of element type HDB-Z under ETA: the calculation arranges its rings of elements.
            EnterHdbZPosition(EnumDictionary.SlabTyp.BottomPlate)
            Show()

            ' Each element of the results' arrangement is drawn once, and no stud rail.
            Assert.True(m_calculation.Status.OK)
            Dim elements = DirectCast(m_position.Results, HdbZ.Results.ETAResults).Arrangement.Elements
            Dim drawn = Parts(Of HdbZ.Graphic2D.PlanGraphic)(Plan()).Select(Function(g) g.Position).ToList()
            Assert.Equal(elements.Count(), drawn.Count)
            Assert.True(elements.All(Function(e) drawn.Contains(e)))
            Assert.Empty(Parts(Of StudRailPlan)(Plan()))
            ' The section draws one element per ring, from the column side a = 60 cm out by 0.3 dm,
            ' then by 0.5 dm each: bar, clamping plate and T-piece (circle, outline, two top lines).
            Dim cuts = Parts(Of HDBZCut)(m_graphic.Picture.Collection.OfType(Of GeoCut).Single()).ToList()
            Assert.Equal(Enumerable.Range(0, elements.Max(Function(e) e.RingNumber)).Select(Function(i) 67.5 + 12.5 * i), cuts.Select(Function(c) c.Distance))
            Assert.All(cuts, Sub(c) Assert.Equal(6, c.Collection.Count))
        End Sub

        <Fact>
        Public Sub HdbZSectionOfASingleFoundationSkipsARingWithoutElements()
            ' An HDB-Z position as above (ETA, 600 x 600 mm column, h = 300 mm, d = 250 mm) on a
            ' footing 2000 x 2000 mm. With the elements of its second ring taken out of the results,
            ' the section draws each other ring on both sides of the column.
            EnterHdbZPosition(EnumDictionary.SlabTyp.SingleFoundation)
            m_position.Geometry.Slab.SingleFoundationLX.Value(Linear.mm) = 2000
            m_position.Geometry.Slab.SingleFoundationLY.Value(Linear.mm) = 2000
            Show()
            Assert.True(m_calculation.Status.OK)
            Dim elements = DirectCast(m_position.Results, HdbZ.Results.ETAResults).Arrangement.Elements
            Dim rings = elements.Max(Function(e) e.RingNumber)
            elements.RemoveAll(Function(e) e.RingNumber = 2)
            Dim section = Parts(Of HDBZCutCollection)(m_graphic.Picture.Collection.OfType(Of GeoCut).Single()).Single()
            section.Modify()

            Assert.Equal(2 * (rings - 1), Parts(Of HDBZCut)(section).Count())
        End Sub

        <Fact>
        Public Sub SingleFoundationPlanShowsTheFootingWithItsSides()
            m_position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation
            m_position.Geometry.Slab.SingleFoundationLX.Value(Linear.mm) = 1200
            m_position.Geometry.Slab.SingleFoundationLY.Value(Linear.mm) = 1000
            Show(False)

            ' The footing LX x LY, in cm about the column, takes the place of the slab around it,
            ' and its two sides get the dimension lines Lx and Ly.
            Assert.Equal(New SizeF(120, 100), Plan().Slab.Bounds.Size)
            Dim texts = Parts(Of vp_Dimensional_Line)(Plan()).Where(Function(l) l.ID = "Lx" OrElse l.ID = "Ly") _
                .ToDictionary(Function(l) l.ID, Function(l) l.Collection.OfType(Of vp_Text).First().Text)
            Assert.Equal("Lx = 120.0", texts("Lx"))
            Assert.Equal("Ly = 100.0", texts("Ly"))
        End Sub

        <Fact>
        Public Sub HdbsPositionShowsItsWallWithTheSlabBesideIt()
            ' An HDB-S position (unit case 101) on a wall T = 250 mm under a slab H = 250 mm, 1000 mm
            ' wide: without rails the slab reaches 6 H = 150 cm beyond the wall face.
            m_position.Common.UnitCase = 101
            m_position.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab
            Show(False)
            Render()

            Dim plan = m_graphic.Picture.Collection.OfType(Of HDBS.GeoPlan).Single()
            Dim wall = Parts(Of HDBS.WallPlan)(plan).Single().Bounds
            Dim slab = Parts(Of HDBS.StructuralComponentPlan)(plan).Single().Bounds
            Assert.Equal(New SizeF(25, 100), wall.Size)
            Assert.Equal(New SizeF(25 + 150, 100), slab.Size)
            Assert.Equal(wall.Left, slab.Left)
            Assert.Equal(Color.LightGray.ToArgb(), ColorAt(New Vector2D(wall.Left + 5, wall.Bottom - 5)))
            Assert.Empty(m_graphic.Picture.Collection.OfType(Of GeoPlan))
        End Sub

    End Class

End Namespace
