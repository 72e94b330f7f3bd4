Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

Namespace HDBS

    ''' <summary>
    ''' The line and point loads of an HDB-S position in the plan, in cm, where the cut draws
    ''' them (LoadsCut): a line load as a dashed line across the slab width at its distance a from
    ''' the support face, a point load as a line of its width b centred on the slab axis. The left
    ''' side is drawn for a continuous beam only; loads are drawn for the input of V and Q only.
    ''' </summary>
    Public Class LoadsPlan
        Inherits AGraphicItemHDBS

        Private _pos As IPositionHDBS = Nothing
        Private ReadOnly _linearUnit As MeasurementUnit(Of Linear) = Linear.cm

        Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)
            MyBase.New(_Viewport, serviceContainer)
        End Sub

        Public Overrides Sub Init(ByRef position As IPositionHDBS)
            _pos = position
            InitLoads()
        End Sub

        Public Overrides Sub InitPrinting(specification As String)
            InitLoads()
        End Sub

        Public Overrides Sub Modify(changedProperty As String)
            InitLoads()
        End Sub

        Private Sub InitLoads()
            Clear()
            If _pos.Common.ShearReinforcementInputType <> EShearReinforcementInputType.InputVd Then Return

            AddLoad(_pos.Loads.Right, 1)
            If _pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports) Then AddLoad(_pos.Loads.Left, -1)
            SetBounds()
        End Sub

        Private Sub AddLoad(ByVal loads As ILoadValues, ByVal side As Integer)
            Dim face As Double = _pos.Geometry.Support.T.Value(_linearUnit) / 2
            If loads.LoadOption.Equals(ELoadOption.LineLoad) AndAlso loads.LineGdQd.Value(SellaVia.Measurement.Lineload.kN_m) <> 0 Then
                Dim halfWidth As Double = SlabHelper.GetSlabWidth(ServiceContainer, _pos) / 2
                Dim x As Double = side * (face + loads.LineA.Value(_linearUnit))
                Dim line As New vp_Line(Viewport)
                Add(line)
                line.SetValue(x, -halfWidth, x, halfWidth)
                line.LineDashPattern = New Single() {5, 5}
            ElseIf loads.LoadOption.Equals(ELoadOption.PointLoad) AndAlso loads.PointGdQd.Value(Pointload.kN) <> 0 Then
                Dim halfWidth As Double = loads.PointB.Value(_linearUnit) / 2
                Dim x As Double = side * (face + loads.PointA.Value(_linearUnit))
                Dim line As New vp_Line(Viewport)
                Add(line)
                line.SetValue(x, -halfWidth, x, halfWidth)
            End If
        End Sub

    End Class

End Namespace
