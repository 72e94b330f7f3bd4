Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

Namespace HDBS

    ''' <summary>
    ''' The slab of an HDB-S position in the cut, in cm: from the far end of the left slab part
    ''' to the end of the right one (SlabHelper.GetSlabPartsLength, the support axis at x = 0),
    ''' from y = 0 up to the slab height H, outlined in the slab colour.
    ''' </summary>
    Public Class StructuralComponentCut
        Inherits AGraphicItemHDBS

        Protected pos As IPositionHDBS = Nothing
        Protected outline As vp_Rectangle = Nothing

        Public Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceContainer As IApplicationService)
            MyBase.New(_Viewport, serviceContainer)
        End Sub

        Public Overrides Sub Init(ByRef position As IPositionHDBS)
            Clear()
            pos = position
            InitSlab()
        End Sub

        Public Overrides Sub InitPrinting(specification As String)
            InitSlab()
        End Sub

        Public Overrides Sub Modify(changedProperty As String)
            InitSlab()
        End Sub

        Protected Overridable Function Bottom() As Double
            Return 0
        End Function

        Protected Overridable Function Top() As Double
            Return pos.Geometry.Slab.H.Value(Linear.cm)
        End Function

        Private Sub InitSlab()
            Dim lengthLeft, lengthRight, t As Double
            SlabHelper.GetSlabPartsLength(ServiceContainer, pos, lengthLeft, lengthRight, t)
            If outline Is Nothing Then
                outline = New vp_Rectangle()
                Add(outline)
                Dim colorController = m_serviceProvider.GetService(Of ColorProxyController)()
                If colorController IsNot Nothing Then
                    m_bindings.AddOneWay(Function() colorController.SlabColor, Function() outline.LineColor).ForceTargetUpdate()
                End If
            End If
            outline.SetValue(-t / 2 - lengthLeft, Bottom(), t / 2 + lengthRight, Top())
            SetBounds()
        End Sub

        Public Overrides Sub Clear()
            MyBase.Clear()
            outline = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' The slab of an HDB-S position in the plan: as in the cut along x, across the slab width
    ''' (SlabHelper.GetSlabWidth) centred on y = 0.
    ''' </summary>
    Public Class StructuralComponentPlan
        Inherits StructuralComponentCut

        Public Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceContainer As IApplicationService)
            MyBase.New(_Viewport, serviceContainer)
        End Sub

        Protected Overrides Function Bottom() As Double
            Return -SlabHelper.GetSlabWidth(ServiceContainer, pos) / 2
        End Function

        Protected Overrides Function Top() As Double
            Return SlabHelper.GetSlabWidth(ServiceContainer, pos) / 2
        End Function

    End Class

End Namespace
