' Draws a shear-force diagram for one side of a support in a slab cut. The left and right
' subclasses set the span length, base offset and load set, compute a common height scale and draw
' the axis, then hand off to the shared RefreshPath. RefreshPath samples the shear at evenly
' spaced stations and inserts a before-and-after pair of values at a line or point load. Each
' value goes to AddValue, which draws a vertical ordinate, its rotated label and a segment joined
' to the previous ordinate, kept in the _Pre fields. Init must run first, because every refresh
' reads the stored position.
Imports ASFrame.Bindings.Common
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Data
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports Lineload = SellaVia.Measurement.Lineload
Imports Distributedload = SellaVia.Measurement.Distributedload
Imports SellaVia.ViewGraphic
Imports System.Drawing
Imports System.Windows.Forms

Namespace HDBS


    ''' <summary>
    ''' Base for the left and right diagrams; it is never drawn on its own, since m_length and
    ''' m_loads are only set by the subclasses' RefreshPath.
    ''' </summary>
    Public MustInherit Class ShearForcePathCut
        Inherits AGraphicItemHDBS

        ''' <summary>
        ''' Supplies geometry, support type and loads; set by Init and read on every refresh.
        ''' </summary>
        Protected _pos As IPositionHDBS = Nothing
        ''' <summary>
        ''' Number of sampling intervals; the loop visits m_ntel + 1 stations, so 11 by default.
        ''' </summary>
        Protected m_ntel As Integer = 10
        ''' <summary>
        ''' Stations within this distance (cm) of the load position are skipped, so they don't crowd
        ''' the pair of values drawn at the jump.
        ''' </summary>
        Protected m_minLineDistance As Integer = 5
        ''' <summary>
        ''' Drawing height that the largest load effect is scaled to by SetHeightFactor.
        ''' </summary>
        Dim m_maxHeight As Double = 50

        ''' <summary>
        ''' Drawing units per kN (or kN/m). SetHeightFactor recomputes it and Clear resets it to 1.
        ''' </summary>
        Protected m_HeightFactor As Double = 1
        ''' <summary>
        ''' Offset added to the whole path by Move at the end of RefreshPath; load positions
        ''' subtract it first so the jump still lands at the load.
        ''' </summary>
        Protected m_xBase As Double
        Protected m_length As Double
        Protected m_loads As ILoadValues
        ''' <summary>
        ''' State carried from one AddValue call to the next: the count of ordinates, plus the
        ''' previous line, label and value used to draw the joining segment.
        ''' </summary>
        Protected _LineCount As Integer = 0
        Protected _PreLine As vp_Line = Nothing
        Protected _PreText As vp_Text = Nothing
        Protected _PreValue As Double = 0

        ''' <summary>
        ''' Negative values are drawn in red and the others in blue, with matching DXF colour
        ''' indexes.
        ''' </summary>
        Protected mnLineColor As Color = Color.Red
        Protected mnDXFColor As Byte = 1

        Protected mpLineColor As Color = Color.Blue
        Protected mpDXFColor As Byte = 5
        ''' <summary>
        ''' Label alignments used where two ordinates share an X; the left subclass swaps them
        ''' because its drawing is mirrored.
        ''' </summary>
        Protected VerticalAlignmentFar As StringAlignment = StringAlignment.Far
        Protected VerticalAlignmentNear As StringAlignment = StringAlignment.Near

        ''' <summary>
        ''' When true, values are divided by the effective width and shown in kN/m; otherwise they
        ''' are shown as total force in kN.
        ''' </summary>
        Protected m_isLineLoad As Boolean

        Public Sub New(_Viewport As vp_Viewport, serviceContainer As SOLRITO.Contracts.IApplicationService, isLineLoad As Boolean)
            MyBase.New(_Viewport, serviceContainer)
            m_isLineLoad = isLineLoad
        End Sub

        Public ReadOnly Property maxHeight As Double
            Get
                Return m_maxHeight
            End Get
        End Property

        ''' <summary>
        ''' Resets the state AddValue chains on, so the first ordinate of a redraw starts a new path
        ''' instead of joining the old one.
        ''' </summary>
        Public Overrides Sub Clear()
            MyBase.Clear()
            m_HeightFactor = 1
            _LineCount = 0
            _PreLine = Nothing
            _PreValue = 0
        End Sub

        ''' <summary>
        ''' Stores the position before the first draw; InitPrinting and Modify redraw against
        ''' whatever position is already stored.
        ''' </summary>
        Public Overrides Sub Init(ByRef position As IPositionHDBS)
            _pos = position
            RefreshPath()
        End Sub

        Public Overrides Sub InitPrinting(specification As String)
            RefreshPath()
        End Sub


        Public Overrides Sub Modify(changedProperty As String)
            RefreshPath()
        End Sub


        ''' <summary>
        ''' Shear at station x (cm) is VEd·Beff − q·(x/100)·Beff − PointValue, in kN, where x/100
        ''' converts cm to m. XPoint stays at Double.MaxValue when there is no concentrated load, so
        ''' no station is skipped and the jump branch never fires.
        ''' </summary>
        Protected Overridable Sub RefreshPath()
            Dim x As Double
            Dim dx As Double = m_length / m_ntel
            Dim XPoint As Double = Double.MaxValue
            Dim PointValue As Double = 0

            Dim isSlab As Boolean
            ' Bottom plates and single foundations count as slabs here.
            isSlab = _pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            isSlab = isSlab Or _pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation

            x = 0
            ' Bottom plates and single foundations ignore line and point loads.
            If Not isSlab Then
                If m_loads.LoadOption = ELoadOption.LineLoad Then
                    If m_loads.LineGdQd.Value(Lineload.kN_m) <> 0 Then
                        ' Load position from the load distance plus half the support width, minus
                        ' the base shift applied later.
                        XPoint = m_loads.LineA.Value(Linear.cm) + _pos.Geometry.Support.T.Value(Linear.cm) / 2 - m_xBase
                    End If
                End If

                If m_loads.LoadOption = ELoadOption.PointLoad Then
                    If m_loads.PointGdQd.Value(Pointload.kN) <> 0 Then
                        XPoint = m_loads.PointA.Value(Linear.cm) + _pos.Geometry.Support.T.Value(Linear.cm) / 2 - m_xBase
                    End If
                End If
            End If
            Dim pointGdVEd As Double
            ' Support shear as a total force: the line value in kN/m times the effective width in
            ' m.
            pointGdVEd = m_loads.VEd.Value(Lineload.kN_m) * _pos.Geometry.Slab.Beff.Value(Linear.m)

            ' Example: m_length 200 and XPoint 55 give dx 20. At x=40 the station is drawn;
            ' because 40 ≤ 55 ≤ 60, the before and after values at 55 follow. At x=60 the station
            ' is skipped, since |60−55| is not above 5.
            For n As Integer = 0 To m_ntel
                If Math.Abs(x - XPoint) > m_minLineDistance Then
                    AddValue(x, pointGdVEd - m_loads.DistributedGdQd.Value(Distributedload.kN_m2) * x / 100 * _pos.Geometry.Slab.Beff.Value(Linear.m) - PointValue)
                End If

                If Not isSlab Then
                    ' Draws the value just before the load, then sets PointValue so that this and
                    ' every later station carry the drop.
                    If (m_loads.LoadOption = ELoadOption.LineLoad) And (x <= XPoint) And (XPoint <= x + dx) Then
                        AddValue(XPoint, pointGdVEd - m_loads.DistributedGdQd.Value(Distributedload.kN_m2) * XPoint / 100 * _pos.Geometry.Slab.Beff.Value(Linear.m) - PointValue)
                        PointValue = m_loads.LineGdQd.Value(Lineload.kN_m) * _pos.Geometry.Slab.Beff.Value(Linear.m)
                        AddValue(XPoint, pointGdVEd - m_loads.DistributedGdQd.Value(Distributedload.kN_m2) * XPoint / 100 * _pos.Geometry.Slab.Beff.Value(Linear.m) - PointValue)
                    End If

                    If (m_loads.LoadOption = ELoadOption.PointLoad) And (x <= XPoint) And (XPoint <= x + dx) Then
                        AddValue(XPoint, pointGdVEd - m_loads.DistributedGdQd.Value(Distributedload.kN_m2) * XPoint / 100 * _pos.Geometry.Slab.Beff.Value(Linear.m) - PointValue)
                        ' A point load is already a total force in kN, so unlike the line load it
                        ' is not multiplied by Beff.
                        PointValue = m_loads.PointGdQd.Value(Pointload.kN)
                        AddValue(XPoint, pointGdVEd - m_loads.DistributedGdQd.Value(Distributedload.kN_m2) * XPoint / 100 * _pos.Geometry.Slab.Beff.Value(Linear.m) - PointValue)

                    End If
                End If
                x += dx
            Next


            ' The last label is pushed to the outer side.
            If _PreText IsNot Nothing Then _PreText.VerticalAlignment = VerticalAlignmentFar

            Move(m_xBase, 0)
        End Sub


        ''' <summary>
        ''' Scales each diagram to the load set and length of its own side. For supports other than
        ''' end supports, it also scales to the left side and keeps the smaller factor, so both
        ''' halves share one scale. The lengths match those the subclasses use for m_length.
        ''' </summary>
        Protected Sub SetHeightFactor()
            Dim L As Double
            Dim length As Double
            Dim w As Double
            SlabHelper.GetSlabPartsLength(ServiceContainer, _pos, L, length, w)
            Dim loadLength As Double = length + _pos.Geometry.Support.T.Value(Linear.cm) / 2

            If _pos.Common.SupportType = ESupportType.EndSupport Then
                ' End supports use a third of the support width instead of half, as
                ' ShearForcePathCutRight does.
                loadLength = length + _pos.Geometry.Support.T.Value(Linear.cm) / 3
            End If

            Dim loads As ILoadValues = _pos.Loads.Right
            SetHeightFactor(loads, loadLength)

            If _pos.Common.SupportType <> ESupportType.EndSupport Then
                loadLength = L + _pos.Geometry.Support.T.Value(Linear.cm) / 2
                loads = _pos.Loads.Left
                Dim f1 As Double = m_HeightFactor
                SetHeightFactor(loads, loadLength)
                m_HeightFactor = Math.Min(m_HeightFactor, f1)
            End If
        End Sub

        ''' <summary>
        ''' Picks the factor that maps the largest of VEd, the distributed load over the length, the
        ''' line load and the point load to m_maxHeight. Zero terms are ignored, so all-zero loads
        ''' leave the factor at 1. Each term is in the same unit AddValue shows: kN/m in line-load
        ''' mode, kN otherwise. For example, VEd 25 kN/m in line-load mode gives 50/25 = 2.
        ''' </summary>
        Private Sub SetHeightFactor(loads As ILoadValues, length As Double)
            m_HeightFactor = 1
            If loads.VEd.Value(Lineload.kN_m) <> 0 Then
                If m_isLineLoad Then
                    m_HeightFactor = m_maxHeight / Math.Abs(loads.VEd.Value(Lineload.kN_m))
                Else
                    m_HeightFactor = m_maxHeight / (Math.Abs(loads.VEd.Value(Lineload.kN_m)) * _pos.Geometry.Slab.Beff.Value(Linear.m))
                End If

            End If

            If loads.DistributedGdQd.Value(Distributedload.kN_m2) <> 0 Then
                If m_isLineLoad Then
                    m_HeightFactor = Math.Min(m_HeightFactor, m_maxHeight / (Math.Abs(loads.DistributedGdQd.Value(Distributedload.kN_m2)) * length / 100))
                Else
                    m_HeightFactor = Math.Min(m_HeightFactor, m_maxHeight / (Math.Abs(loads.DistributedGdQd.Value(Distributedload.kN_m2)) * length / 100 * _pos.Geometry.Slab.Beff.Value(Linear.m)))
                End If

            End If

            If loads.LoadOption = ELoadOption.LineLoad Then
                If loads.LineGdQd.Value(Lineload.kN_m) <> 0 Then
                    If m_isLineLoad Then
                        m_HeightFactor = Math.Min(m_HeightFactor, m_maxHeight / Math.Abs(loads.LineGdQd.Value(Lineload.kN_m)))
                    Else
                        m_HeightFactor = Math.Min(m_HeightFactor, m_maxHeight / (Math.Abs(loads.LineGdQd.Value(Lineload.kN_m)) * _pos.Geometry.Slab.Beff.Value(Linear.m)))
                    End If

                End If
            End If

            If loads.LoadOption = ELoadOption.PointLoad Then
                If loads.PointGdQd.Value(Pointload.kN) <> 0 Then
                    If m_isLineLoad Then
                        ' In line-load mode the point load is spread over Beff to become kN/m.
                        m_HeightFactor = Math.Min(m_HeightFactor, m_maxHeight / Math.Abs(loads.PointGdQd.Value(Pointload.kN) / _pos.Geometry.Slab.Beff.Value(Linear.m)))
                    Else
                        m_HeightFactor = Math.Min(m_HeightFactor, m_maxHeight / Math.Abs(loads.PointGdQd.Value(Pointload.kN)))
                    End If

                End If
            End If
        End Sub


        ''' <summary>
        ''' Draws one ordinate from (X, 0) to (X, factor·value) and labels its tip with the value to
        ''' two decimals. It then links it to the previous tip. If the sign is unchanged, one
        ''' segment joins the tips. If the sign changes, the link is split at the zero crossing and
        ''' each part gets its own side's colour. If the two ordinates share an X, as at a jump, no
        ''' link is drawn and the two labels are aligned apart.
        ''' </summary>
        Protected Overridable Sub AddValue(X As Double, value As Double)
            _LineCount += 1

            Dim newLine As New vp_Line
            Add(newLine)
            newLine.LineWidth.Screen *= 2
            newLine.LineWidth.Printer *= 2

            Dim xValue As Double = X
            If m_isLineLoad Then
                ' Converts the total force to kN/m before it is scaled and labelled.
                value /= _pos.Geometry.Slab.Beff.Value(Linear.m)
            End If
            newLine.SetValue(xValue, 0, X, m_HeightFactor * value)

            If value < 0 Then
                newLine.LineColor = mnLineColor
                newLine.DXFColor = mnDXFColor
            Else
                newLine.LineColor = mpLineColor
                newLine.DXFColor = mpDXFColor
            End If

            Dim newText As New vp_Text
            Add(newText)

            newText.SetValue(newLine.EndPoint.X, newLine.EndPoint.Y, newLine.EndPoint.Z, value.ToString("N2"))
            newText.Angle = Math.PI / 2
            newText.Color = newLine.LineColor
            newText.VerticalAlignment = StringAlignment.Center
            If _LineCount = 1 Then
                newText.VerticalAlignment = VerticalAlignmentNear
            End If
            If value < 0 Then
                newText.HorizontalAlignment = StringAlignment.Far
            Else
                newText.HorizontalAlignment = StringAlignment.Near
            End If

            If _PreLine Is Nothing Then
            Else
                If Math.Abs(_PreLine.EndPoint.X - newLine.EndPoint.X) > 0.001 Then
                    If (value >= 0 And _PreValue >= 0) Or (value <= 0 And _PreValue <= 0) Then
                        Dim line1 As New vp_Line
                        Add(line1)
                        line1.LineWidth.Screen *= 2
                        line1.LineWidth.Printer *= 2
                        line1.SetValue(_PreLine.EndPoint.X, _PreLine.EndPoint.Y, _PreLine.EndPoint.Z, newLine.EndPoint.X, newLine.EndPoint.Y, newLine.EndPoint.Z)
                        line1.LineColor = newLine.LineColor
                        line1.DXFColor = newLine.DXFColor
                    Else
                        Dim line1 As New vp_Line
                        Add(line1)
                        line1.LineWidth.Screen *= 2
                        line1.LineWidth.Printer *= 2

                        ' Zero crossing by linear interpolation: a previous value of 30 and a new
                        ' value of −10 give a fraction of 30/40 = 0.75, so the crossing lies three
                        ' quarters of the way along.
                        Dim xx As Double = _PreLine.EndPoint.X + (Math.Abs(_PreValue) / (Math.Abs(_PreValue) + Math.Abs(value))) * (newLine.EndPoint.X - _PreLine.EndPoint.X)
                        Dim yy As Double = _PreLine.EndPoint.Y + (Math.Abs(_PreValue) / (Math.Abs(_PreValue) + Math.Abs(value))) * (newLine.EndPoint.Y - _PreLine.EndPoint.Y)
                        line1.SetValue(_PreLine.EndPoint.X, _PreLine.EndPoint.Y, _PreLine.EndPoint.Z, xx, yy, 0)
                        If _PreValue < 0 Then
                            line1.LineColor = mnLineColor
                            line1.DXFColor = mnDXFColor
                        Else
                            line1.LineColor = mpLineColor
                            line1.DXFColor = mpDXFColor
                        End If

                        line1 = New vp_Line
                        Add(line1)
                        line1.LineWidth.Screen *= 2
                        line1.LineWidth.Printer *= 2
                        line1.SetValue(xx, yy, 0, newLine.EndPoint.X, newLine.EndPoint.Y, newLine.EndPoint.Z)
                        If (value < 0) Then
                            line1.LineColor = mnLineColor
                            line1.DXFColor = mnDXFColor
                        Else
                            line1.LineColor = mpLineColor
                            line1.DXFColor = mpDXFColor
                        End If

                    End If
                Else
                    _PreText.VerticalAlignment = VerticalAlignmentFar
                    newText.VerticalAlignment = VerticalAlignmentNear
                End If
            End If


            _PreLine = newLine
            _PreText = newText
            _PreValue = value

        End Sub

    End Class

    ''' <summary>
    ''' Mirror of the right diagram for the span on the other side; it is shown only for
    ''' intermediate supports.
    ''' </summary>
    Public Class ShearForcePathCutLeft
        Inherits ShearForcePathCut

        Public Sub New(_Viewport As vp_Viewport, serviceContainer As SOLRITO.Contracts.IApplicationService, isLineLoad As Boolean)
            MyBase.New(_Viewport, serviceContainer, isLineLoad)
            VerticalAlignmentFar = StringAlignment.Near
            VerticalAlignmentNear = StringAlignment.Far
        End Sub


        Protected Overrides Sub RefreshPath()

            Visible = _pos.Common.SupportType = ESupportType.IntermediatesSupports
            ' Calls the base Clear so that the chaining state in AddValue restarts.
            MyBase.Clear()

            Dim L As Double
            Dim length As Double
            Dim w As Double
            SlabHelper.GetSlabPartsLength(ServiceContainer, _pos, L, length, w)


            m_xBase = 0
            m_length = L + _pos.Geometry.Support.T.Value(Linear.cm) / 2
            m_loads = _pos.Loads.Left

            SetHeightFactor()

            Dim newLine As New vp_Line
            Add(newLine)
            ' Axis line running in the negative X direction.
            newLine.SetValue(0, 0, -m_length, 0)

            MyBase.RefreshPath()
        End Sub

        ''' <summary>
        ''' Negates both position and value, which flips the diagram into the left half and reverses
        ''' the sign convention that drives its colours.
        ''' </summary>
        Protected Overrides Sub AddValue(X As Double, value As Double)
            MyBase.AddValue(-X, -value)
        End Sub

    End Class

    ''' <summary>
    ''' Diagram for the span to the right of the support, always visible, and carrying the axis
    ''' label for the unit.
    ''' </summary>
    Public Class ShearForcePathCutRight
        Inherits ShearForcePathCut

        Public Sub New(_Viewport As vp_Viewport, serviceContainer As SOLRITO.Contracts.IApplicationService, isLineLoad As Boolean)
            MyBase.New(_Viewport, serviceContainer, isLineLoad)
        End Sub


        Protected Overrides Sub RefreshPath()

            Visible = True
            MyBase.Clear()

            Dim L As Double
            Dim length As Double
            Dim w As Double
            SlabHelper.GetSlabPartsLength(ServiceContainer, _pos, L, length, w)


            m_xBase = 0
            m_length = length + _pos.Geometry.Support.T.Value(Linear.cm) / 2

            If _pos.Common.SupportType = ESupportType.EndSupport Then
                ' At an end support the path starts a sixth of the support width in and extends a
                ' third of it past the slab part length, matching the length used by
                ' SetHeightFactor.
                m_xBase = _pos.Geometry.Support.T.Value(Linear.cm) / 6
                m_length = length + _pos.Geometry.Support.T.Value(Linear.cm) / 3
            End If

            m_loads = _pos.Loads.Right

            SetHeightFactor()

            Dim newLine As New vp_Line
            Add(newLine)

            newLine.SetValue(0, 0, m_length, 0)

            Dim newText As New vp_Text
            Add(newText)
            If m_isLineLoad Then
                ' Axis label placed 20 units past the end of the axis, with a unit that matches
                ' the display mode.
                newText.SetValue(m_length + 20, 0, "VRd [kN/m]")
            Else
                newText.SetValue(m_length + 20, 0, "VRd [kN]")
            End If

            MyBase.RefreshPath()
        End Sub

    End Class

End Namespace
