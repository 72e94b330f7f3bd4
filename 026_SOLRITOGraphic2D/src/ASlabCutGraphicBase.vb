' Base for 2D slab cross-section graphics: it holds the position being drawn and the rectangles
' and legend point derived from it, and exposes them through ISlabCutGraphic. Init stores the
' position, then calls the derived initPolygon with the position's unit case, then SetBounds;
' Modify repeats the last two steps on the stored position. Derived classes supply initPolygon,
' bar moving and HDBZ dimension lines, while printing and lattice girder dimension lines do
' nothing here.
Imports System.Drawing
Imports ASFrame
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.Resources
Imports SellaVia.ViewGraphic
Imports HdbZ.Geometry
Imports Pririra.Contracts
Imports Pririra
Imports Pririra.Graphic2D

Public MustInherit Class ASlabCutGraphicBase
    Inherits AGraphicItem
    Implements ISlabCutGraphic

    Protected m_measurementService As SOLRITO.Contracts.IMeasurementService = Nothing
    ''' <summary>
    ''' Fixed to centimetres for every instance.
    ''' </summary>
    Protected ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm
    ''' <summary>
    ''' Assigned only in Init, so Modify and SupportIsTop need Init to have run first.
    ''' </summary>
    Protected m_position As Project.HDBPosition

    ''' <summary>
    ''' Explicit interface members forward to the protected properties, so derived classes write the
    ''' values and outside callers read them through ISlabCutGraphic.
    ''' </summary>
    Private ReadOnly Property ISlabCutGraphic_SlabPoints As RectangleF Implements ISlabCutGraphic.SlabPoints
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return Me.SlabPoints
        End Get
    End Property

    Private ReadOnly Property ISlabCutGraphic_SupportPoints As RectangleF Implements ISlabCutGraphic.SupportPoints
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return Me.SupportPoints
        End Get
    End Property

    Private ReadOnly Property ISlabCutGraphic_Position As Project.HDBPosition Implements ISlabCutGraphic.Position
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return Me.m_position
        End Get
    End Property

    Private ReadOnly Property ISlabCutGraphic_LegendInsertPoint As vp_Point Implements ISlabCutGraphic.LegendInsertPoint
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return Me.LegendInsertPoint
        End Get
    End Property

    Public MustOverride Sub SetHdbZDimesnionLines(ByRef hdbz As HDBZCutCollection) Implements ISlabCutGraphic.SetHdbZDimesnionLines

    Public MustOverride Sub MoveBar(ByRef bar As BarCutCollection) Implements ISlabCutGraphic.MoveBar

    Protected ReadOnly Property SupportIsTop As Boolean
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            ' Support lies on top for the two foundation slab types (bottom plate, single
            ' foundation), or for Fighter products with an upward load (as in the 3D view). Every
            ' other combination means bottom support.
            Return m_position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate OrElse
                m_position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation OrElse
                (m_position.Common.Product = EProduct.Fighter And m_position.Pririra.DirectionOfLoad = EDirectionOfLoad.UpwardLoad)
        End Get
    End Property

    ''' <summary>
    ''' Set by derived classes; the interface returns whatever was stored last.
    ''' </summary>
    Protected Property SlabPoints As RectangleF

    Protected Property SupportPoints As RectangleF

    ''' <summary>
    ''' Created at construction, so it has a value even if a derived class never assigns it.
    ''' </summary>
    Protected Property LegendInsertPoint As New vp_Point

    Public Sub New(viewport As vp_Viewport, serviceContainer As IApplicationService)
        MyBase.New(viewport, serviceContainer)
        m_measurementService = serviceContainer.GetService(Of IMeasurementService)()
    End Sub

    ''' <summary>
    ''' The position is stored before initPolygon runs because derived implementations and
    ''' SupportIsTop read m_position.
    ''' </summary>
    Public Overrides Sub Init(ByRef position As Project.HDBPosition)
        Me.m_position = position
        initPolygon(Me.m_position.Common.UnitCase)
        Me.SetBounds()
    End Sub

    Public Overrides Sub InitPrinting(specification As String)
        Return
    End Sub

    ''' <summary>
    ''' The changed property name is ignored and the whole polygon and bounds are rebuilt.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        Me.initPolygon(Me.m_position.Common.UnitCase)
        Me.SetBounds()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Public Function AsVp_Element() As SellaVia.ViewGraphic.vp_ViewBase Implements ISlabCutGraphic.AsVp_Element
        ' Returns the instance itself, since it already derives from the view element type through
        ' AGraphicItem.
        Return Me
    End Function

    Protected MustOverride Sub initPolygon(geoCase As Integer)

    ''' <inheritdoc/>
    Public Overridable Sub SetLatticeGirderDimLines(ByRef latticeGirder As LatticeGirderCut, status As Boolean) Implements ISlabCutGraphic.SetLatticeGirderDimLines
        ' Does nothing by default; overridable so derived graphics can draw these lines.
        Return
    End Sub

End Class
