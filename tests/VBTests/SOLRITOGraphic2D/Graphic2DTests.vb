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
    ''' the program's services: a 400 x 300 mm column, and four stud rails of one element
    ''' "HDB 10/125-2/250" placed 300 mm from its centre by a finished calculation. The viewport
    ''' draws into a bitmap, as the 2D window has it draw into its picture box.
    ''' </summary>
    Public Class Graphic2DTests

        ''' <summary>
        ''' The calculation service the graphics listen to; its part (005) is not in the build, so
        ''' the test brings one that reports a finished or cleared calculation.
        ''' </summary>
        Private Class Calculation
            Implements ICalculationService, IStatus
            Private m_results As ICalculationStrategy
            Public ReadOnly Property Status As IStatus Implements ICalculationService.Status
                Get
                    Return Me
                End Get
            End Property
            Public ReadOnly Property OK As Boolean = True Implements IStatus.OK
            Public ReadOnly Property IsBusy As Boolean Implements ICalculationService.IsBusy
            Public ReadOnly Property CalculationStrategy As ICalculationStrategy Implements ICalculationService.CalculationStrategy
                Get
                    Return m_results
                End Get
            End Property
            Public ReadOnly Property PririraCalculationStrategy As ICalculationStrategy Implements ICalculationService.PririraCalculationStrategy
            Public Event Calculated(sender As Object, e As EventArgs) Implements ICalculationService.Calculated
            Public Event Started As EventHandler Implements ICalculationService.Started
            Public Event Cleared As EventHandler Implements ICalculationService.Cleared
            Public Event Requesting(sender As Object, e As RequestEventArgs) Implements IRequesting.Requesting
            Public Sub Finish(results As ICalculationStrategy)
                m_results = results
                RaiseEvent Calculated(Me, EventArgs.Empty)
            End Sub
            Public Sub Clear() Implements ICalculationService.Clear
                m_results = Nothing
                RaiseEvent Cleared(Me, EventArgs.Empty)
            End Sub
            Public Sub Start() Implements ICalculationService.Start
            End Sub
            Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
                Return Nothing
            End Function
            Public Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
            End Sub
            Public Sub Dispose() Implements IDisposable.Dispose
            End Sub
        End Class

        ''' <summary>Results of an HDB calculation: one rail per place, pointing away from the column.</summary>
        Private Class Results
            Implements ICalculationResultsHDB, ICalculationStrategy
            Private ReadOnly m_positions As New StudrailPositions("HDB")
            Public Sub New(ParamArray places As Vector2D())
                For Each place In places
                    m_positions.PositionList.Add(New StudrailPosition(place, place / place.Length))
                Next
            End Sub
            Public ReadOnly Property IsReinforcementNessessary As Boolean = True Implements ICalculationResults.IsReinforcementNessessary
            Public ReadOnly Property StudrailPositions As IStudrailPositions Implements ICalculationResults.StudrailPositions
                Get
                    Return m_positions
                End Get
            End Property
            Public ReadOnly Property StudrailType As String = "HDB" Implements ICalculationResults.StudrailType
            Public ReadOnly Property StudrailTypeInside As String = "HDB 10/125-2/250" Implements ICalculationResultsHDB.StudrailTypeInside
            Public ReadOnly Property StudrailTypeOutside As String Implements ICalculationResultsHDB.StudrailTypeOutside
            Public ReadOnly Property StudrailTypeBetween As String Implements ICalculationResultsHDB.StudrailTypeBetween
            Public ReadOnly Property PermissibleAnchorDistanceInSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceInSide
            Public ReadOnly Property PermissibleAnchorDistanceOutSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceOutSide
            Public ReadOnly Property Status As IStatus Implements ICalculationStrategy.Status
            Public Sub Start() Implements ICalculationStrategy.Start
            End Sub
            Public Sub Refresh() Implements ICalculationStrategy.Refresh
            End Sub
            Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
                Return Nothing
            End Function
        End Class

        Private Shared ReadOnly Directions As Vector2D() = {New Vector2D(1, 0), New Vector2D(0, 1), New Vector2D(-1, 0), New Vector2D(0, -1)}

        Private ReadOnly m_calculation As New Calculation()
        Private ReadOnly m_app As New ApplicationServices(ApplicationRuntime.Production)
        Private ReadOnly m_controller As IViewController
        Private ReadOnly m_position As HDBPosition
        Private ReadOnly m_bitmap As New Bitmap(1000, 1700)
        Private m_graphic As Graphic2D

        Public Sub New()
            m_app.AddService(m_calculation)
            m_app.LoadServices({GetType(ApplicationServices).Assembly, GetType(ArrangementService).Assembly, GetType(SOLRITO.Perimeter.PerimeterService).Assembly,
                                GetType(SOLRITO.Extended.VarNameService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, GetType(Graphic2D).Assembly})
            m_controller = DirectCast(m_app.GetService(GetType(IViewController)), IViewController)
            m_position = DirectCast(m_controller.Model, HDBPosition)
            m_position.Common.UnitCase = 1
            m_position.Geometry.Column.a(Linear.mm) = 400
            m_position.Geometry.Column.b(Linear.mm) = 300
        End Sub

        ''' <summary>The graphic on the controller's position, shown, after a calculation placed the rails.</summary>
        Private Sub Show(Optional calculate As Boolean = True)
            m_graphic = New Graphic2D(New GraphicProviderFactory().GetGraphicProvider(m_app))
            m_graphic.Picture.Viewport.SetPictureControls(m_bitmap)
            m_graphic.Picture.Viewport.Enabled = True
            m_controller.Refresh()
            If calculate Then m_calculation.Finish(New Results(Directions.Select(Function(d) d * 300).ToArray()))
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
            ' Each rail's strip runs on its axis from 30 cm out, (250 - 2) / 10 = 24.8 cm long: drawn
            ' over the slab there, the slab showing beyond its end.
            Dim strips = Parts(Of StudRailPlan)(Plan()).Select(Function(r) Parts(Of vp_Rectangle)(r).Single().Bounds).ToList()
            Assert.Equal(4, strips.Count)
            For Each direction In Directions
                Dim startPoint = centre + direction * 30, endPoint = centre + direction * 54.8
                Assert.Contains(strips, Function(s) Math.Abs(s.Left - Math.Min(startPoint.X, endPoint.X)) < 0.01 AndAlso Math.Abs(s.Right - Math.Max(startPoint.X, endPoint.X)) < 0.01 AndAlso
                                    Math.Abs(s.Top - Math.Min(startPoint.Y, endPoint.Y)) < 0.01 AndAlso Math.Abs(s.Bottom - Math.Max(startPoint.Y, endPoint.Y)) < 0.01)
                Assert.NotEqual(Color.LightGray.ToArgb(), ColorAt(centre + direction * 42.4))
                Assert.Equal(Color.LightGray.ToArgb(), ColorAt(centre + direction * 57))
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
            ' The strip of the rail to the right: 30 to 54.8 cm from the centre, about its axis.
            Assert.Contains(rectangles, Function(r) Math.Abs(r.Left - (c.X + 30)) < 0.01 AndAlso Math.Abs(r.Right - (c.X + 54.8)) < 0.01 AndAlso Math.Abs((r.Top + r.Bottom) / 2 - c.Y) < 0.01)
        End Sub

        <Fact>
        Public Sub ChangedColumnColourOptionRecoloursTheDrawing()
            Show()
            Dim options = DirectCast(m_app.GetService(GetType(IOptionsService)), IOptionsService)
            options.SetValue(options.Options2D.ColumnColorOption, Color.Blue)
            Render()

            Assert.Equal(Color.Blue.ToArgb(), ColorAt(ColumnCentre() + New Vector2D(-12, -8)))
        End Sub

        <Fact>
        Public Sub ClearedCalculationTakesTheRailsOffThePlan()
            Show()
            m_calculation.Clear()
            Render()

            Assert.Empty(Parts(Of StudRailPlan)(Plan()))
            Assert.Equal(Color.LightGray.ToArgb(), ColorAt(ColumnCentre() + Directions(0) * (30 + 12.4)))
        End Sub

        <Fact>
        Public Sub HdbsPositionShowsItsWallWithTheSlabBesideIt()
            ' An HDB-S position (unit case 101) on a wall T = 250 mm under a slab H = 250 mm, 1000 mm
            ' wide: without rails the slab reaches 6 H = 150 cm beyond the wall face.
            m_position.Common.UnitCase = 101
            m_position.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.FullSlab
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
