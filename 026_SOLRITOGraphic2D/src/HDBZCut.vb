' Draws the cross-section of one element as a group of contour graphics: a clamping plate, a bar,
' and a T-piece made of a circle, a contour and two top lines. Each part is added to this picture
' as its own ContourGraphic. One-way bindings tie every part's line color to HdbZColor, so
' changing that one property recolors the whole cut. Distance is only stored here; the owning
' collection sets it and uses it to place the cut.
Imports HdbZ.Contracts
Imports SOLRITO.Contracts.Geometry
Imports ASFrame.Bindings
Imports HdbZ.Geometry.Section
Imports SellaVia.ViewGraphic
Imports HdbZ.Graphic2D
Imports System.ComponentModel
Imports ASFrame.Extensions
Imports System.Linq.Expressions

Public Class HDBZCut
	Inherits AbstractBindingPartPicture
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	''' <summary>
	''' Built once from a lambda and shared by every instance, so the property name in the event
	''' always matches HdbZColor.
	''' </summary>
	Private Shared m_hdbzColorArgs As PropertyChangedEventArgs = EventExtensions.CreatePropertyChangedArgs(Of HDBZCut)(Function(o) o.HdbZColor)
	Private m_distance As Double = 0.0
	Private m_hdbzColor As Drawing.Color = Drawing.Color.Black
	''' <summary>
	''' The graphics are built in the constructor, so a new cut is complete and bounded before the
	''' caller scales or moves it.
	''' </summary>
	Public Sub New(_Viewport As vp_Viewport, ByRef hdbzElement As IHDBZ, serviceContainer As IServiceProvider)
		MyBase.New(_Viewport, serviceContainer)
		Me.InitGraphic(hdbzElement)
	End Sub

	Public Property Distance() As Double
		Get
			Return m_distance
		End Get
		Set(value As Double)
			m_distance = value
		End Set
	End Property

	Public Property HdbZColor() As Drawing.Color
		Get
			Return m_hdbzColor
		End Get
		Set(ByVal value As Drawing.Color)
			' The equality check means assigning the same color raises no event, so the bindings
			' are not triggered for nothing.
			If m_hdbzColor <> value Then
				m_hdbzColor = value
				firePropertyChangedEvent(m_hdbzColorArgs)
			End If
		End Set
	End Property

	Protected Sub firePropertyChangedEvent(ByVal args As PropertyChangedEventArgs)
		RaiseEvent PropertyChanged(Me, args)
	End Sub

	Public Sub InitGraphic(ByRef hdbzElement As IHDBZ)
		Dim clampingPlateModel As New ClampingPlateModel(hdbzElement.ClampingPlate)
		Dim gc_clampingplate As New ContourGraphic(Viewport, clampingPlateModel)
		Me.Add(gc_clampingplate)

		Dim barGeometryModel As New BarGeometryModel(hdbzElement.Bar)
		Dim gc_bar As New ContourGraphic(Viewport, barGeometryModel.Contour)
		Me.Add(gc_bar)

		' The T-piece geometry takes the bar as well as the T-piece, so its shapes depend on the
		' bar's dimensions.
		Dim tpieceGeometryModel As New TpieceGeometryModel(hdbzElement.Bar, hdbzElement.Tpiece)
		Dim gc_TCircle As New ContourGraphic(Viewport, tpieceGeometryModel.TCircle)
		Dim gc_TPiece As New ContourGraphic(Viewport, tpieceGeometryModel.Contour)
		Dim gc_LeftTop As New ContourGraphic(Viewport, tpieceGeometryModel.LeftTopLine)
		Dim gc_RightTop As New ContourGraphic(Viewport, tpieceGeometryModel.RightTopLine)
		Me.Add(gc_TCircle)
		Me.Add(gc_TPiece)
		Me.Add(gc_LeftTop)
		Me.Add(gc_RightTop)

		' Each of the six line colors follows HdbZColor through the PropertyChanged event raised
		' by its setter.
		m_bindings.AddOneWay(Function() Me.HdbZColor, Function() gc_bar.LineColor).ForceTargetUpdate()
		m_bindings.AddOneWay(Function() Me.HdbZColor, Function() gc_clampingplate.LineColor).ForceTargetUpdate()
		m_bindings.AddOneWay(Function() Me.HdbZColor, Function() gc_TCircle.LineColor).ForceTargetUpdate()
		m_bindings.AddOneWay(Function() Me.HdbZColor, Function() gc_TPiece.LineColor).ForceTargetUpdate()
		m_bindings.AddOneWay(Function() Me.HdbZColor, Function() gc_LeftTop.LineColor).ForceTargetUpdate()
		m_bindings.AddOneWay(Function() Me.HdbZColor, Function() gc_RightTop.LineColor).ForceTargetUpdate()

		' Called last so the bounds cover every part added above.
		Me.SetBounds()
	End Sub

End Class
