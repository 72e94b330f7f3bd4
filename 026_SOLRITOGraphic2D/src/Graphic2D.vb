' Draws a 2D view of the current position model in a viewport picture, using one of two geometry
' sets chosen by IsHDBS: an HDBS cut and plan, or a cut, plan and HDB_Z plan. The constructor
' wires services, viewport delegates and event handlers, then ResetCutAndPlan creates the geometry
' objects and Init adds them to the picture and lays them out. Model property changes, calculation
' events, unit changes and visibility toggles lead back to ResetCutAndPlan, Init, or per-object
' Modify calls followed by Reset and Refresh. The cut is always initialized before the plan offset
' is computed, because the plan is placed below the cut's bounds. Exceptions in these paths are
' logged with the model's data XML and not rethrown.
Imports System.ComponentModel.Design
Imports System.Threading
Imports Pririra.CommonGraphic.XRay
Imports Pririra.Graphic2D.HDBVoies.ViewGraphic
Imports Pririra.HDBVoies.Geometry
Imports Pririra2D.Common
Imports HD2D
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Graphic2D.HDBS
Imports SOLRITO.Graphic2D.HDB_Z
Imports HDBVue
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Log
Imports SellaVia.Math_Tools
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports ASFrame.Extensions
Imports SellaVia.Data
Imports SellaVia.Clipping
Imports Hardcodet.Util.Dependencies

''' <summary>
''' Serves as a view area, handing out a Windows Forms control, and as a view that receives model
''' property changes.
''' </summary>
Public Class Graphic2D
	Implements IViewArea
	Implements IView


#Region "Variables"

	Private Shared locGeoGraphic As Graphic2D
	Private _Printer As Print_PHYSICAL = New Print_PHYSICAL()
	Private _Vp2D As vp_Viewport = New vp_Viewport
	Private _Picture As vp_Picture = New vp_Picture(_Vp2D)
	''' <summary>
	''' After ResetCutAndPlan, only one set of these geometry fields is non-null: _PlanHDBS and
	''' _CutHDBS when IsHDBS is true, otherwise _Plan, _PlanHDBZ and _Cut.
	''' </summary>
	Private _Plan As GeoPlan
	Private _PlanHDBZ As HDB_Z.GeoPlan
	Private _Cut As GeoCut
	Private _PlanHDBS As HDBS.GeoPlan
	Private _CutHDBS As HDBS.GeoCut
	''' <summary>
	''' Numeric format string for the current linear unit, used by FormatConverter; it is rebuilt
	''' whenever _CurrentLinearUnit changes.
	''' </summary>
	Private _slf As String = ""
	Private _locPosition As IBasePosition = Nothing
	Private _CurrentLinearUnit As MeasurementUnit(Of Linear)

	Private _MeasurementController As HDB2DMeasurementController = HDB2DMeasurementController.GetInstance()
	Private Shared locMutex As New Mutex
	Private _locAppMeasureUnit As AppMeasureUnit
	Private _View2DWindow As frmHDBViewEdit = Nothing
	Private _VisibilityController As IHDB2DGraphicController = New HDB2DGraphicController()

	Private _ViewController As SOLRITO.Contracts.IViewController
	Private _ServiceContainer As IApplicationService
	Private _reinforcementGridService As SOLRITO.Contracts.IReinforcementGridService = Nothing
	Private m_serviceProvider As IServiceProvider

	''' <summary>
	''' Assigned only when a ColorProxyController is available; otherwise it stays Nothing.
	''' </summary>
	Private ReadOnly m_backgroundBinding As LambdaBinding

	''' <summary>
	''' Layer names used for DXF output; only the main layer is assigned to the viewport in the
	''' constructor.
	''' </summary>
	Public Shared DXFLayer_Main As String = "HDB"
	Public Shared DXFLayer_GT As String = "HDB_GT"
	Public Shared DXFLayer_Perimeter As String = "HDB_Perimeter"
#End Region

#Region "Properties"
	Public ReadOnly Property HDB2DGraphicController As IHDB2DGraphicController
		Get
			Return _VisibilityController
		End Get
	End Property

	''' <summary>
	''' The edit window is created lazily on first access and reused after that.
	''' </summary>
	Public ReadOnly Property MainControl As System.Windows.Forms.Control Implements SOLRITO.Contracts.IViewArea.MainControl
		Get
			If _View2DWindow Is Nothing Then
				CreateView2DWindow()
			End If

			Return _View2DWindow
		End Get
	End Property

	Public ReadOnly Property Picture As vp_Picture
		Get
			Return _Picture
		End Get
	End Property

#End Region

#Region "Constructors"
	Public Sub New(ByVal serviceProvider As IServiceProvider)
		m_serviceProvider = serviceProvider.ThrowIfNull("serviceProvider")

		Dim locApplicationService As IApplicationService = serviceProvider.GetService(Of IApplicationService)()

		' If no graphic controller is registered yet, the default one from the field initializer
		' is added to the container so other consumers share it; otherwise the registered instance
		' replaces it. This happens before the PropertyChanged handler is attached.
		Dim locService As IHDB2DGraphicController = serviceProvider.GetService(Of IHDB2DGraphicController)()
		If locService Is Nothing Then
			CType(serviceProvider, IServiceContainer).AddService(Of IHDB2DGraphicController)(_VisibilityController)
		Else
			Me._VisibilityController = locService
		End If

		' A missing application service is rejected here, before any viewport or event setup.
		If Object.ReferenceEquals(locApplicationService, Nothing) Then
			Throw New ArgumentException
		End If


		Try

			' The picture starts hidden and is made visible once a model is set through the
			' "IModel" change.
			_Picture.Visible = False

			_Picture.Viewport.PrinterMeasure = vp_Viewport.eLongMeasure.e_MM
			_Picture.Viewport.SecondaryLMeasure = vp_Viewport.eLongMeasure.e_MM

			_Vp2D.TextPortrayal = vp_Viewport.eTextPortrayal.TextAndNumber



			_Picture.Viewport.DXFLayer = DXFLayer_Main
			_ServiceContainer = locApplicationService

			_ViewController = locApplicationService.GetService(Of SOLRITO.Contracts.IViewController)()
			_ViewController.Attach(Me)

			Dim locColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()
			If locColorProxyController IsNot Nothing Then
				locColorProxyController.Viewport = _Picture.Viewport
				_Picture.BackColor = locColorProxyController.BackgroundColor
				' The background colour is copied once, then the one-way binding keeps the
				' picture's BackColor following the proxy's BackgroundColor.
				m_backgroundBinding = LambdaBinding.BindOneWay(Of Color)(Function() locColorProxyController.BackgroundColor, Function() _Picture.BackColor)
			End If

			AddHandler _VisibilityController.PropertyChanged, AddressOf VisibilityController_PropertyChanged

			Dim locCalculationService As ICalculationService
			locCalculationService = locApplicationService.GetService(Of ICalculationService)()
			AddHandler locCalculationService.Calculated, AddressOf OnCalculationServiceCalculated
			AddHandler locCalculationService.Cleared, AddressOf OnCalculationServiceCleared

			AddHandler _MeasurementController.PropertyChanged, AddressOf GraphicMeasurement_PropertyChanged

			_reinforcementGridService = locApplicationService.GetService(Of SOLRITO.Contracts.IReinforcementGridService)()
			If _reinforcementGridService IsNot Nothing Then
				AddHandler _reinforcementGridService.PropertyChanged, AddressOf reinforcementGridService_ResultsChanged
			End If

			_locAppMeasureUnit = CType(locApplicationService.GetService(Of IMeasurementService)(), AppMeasureUnit)


			' The viewport calls these three delegates to display lengths: convert from
			' centimetres to the current unit, format with _slf, then append the unit symbol.
			_Vp2D.MeasurementConverter = AddressOf MeasurementConverter

			_CurrentLinearUnit = _MeasurementController.LinearUnit

			_Vp2D.UnitSymbol = AddressOf UnitSymbol

			_Picture.Viewport.SecondaryLMeasure_Str = _CurrentLinearUnit.Symbol

			_Vp2D.FormatConverter = AddressOf FormatConverter

			_slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)

			' _locPosition must be set before ResetCutAndPlan, because that method reads IsHDBS to
			' choose which geometry set to build.
			_locPosition = CType(_ViewController.Model, IBasePosition)

			ResetCutAndPlan()
			Init()
		Catch Exp As Exception
			Dim locGeoDataService As IDataElementService = locApplicationService.GetService(Of IDataElementService)()
			Dim locHDBPosition As HDBPosition = CType(_ViewController.Model, HDBPosition)

			LogWriter.Write(ELogType.Bug, Exp, locGeoDataService.Root.GetDataXML(locHDBPosition))
		End Try
	End Sub
#End Region

#Region "Methods"

	Private Sub CreateView2DWindow()
		_View2DWindow = New frmHDBViewEdit(Me)

		_View2DWindow.Printer = _Printer
		_View2DWindow.Picture = _Picture

		_View2DWindow.EditController = HDB2DEditController.GetInstance
	End Sub

	Private Sub VisibilityController_PropertyChanged(ByVal sender As Object, _
													  ByVal e As System.ComponentModel.PropertyChangedEventArgs)
		Try
			' Each branch updates only the objects of the active geometry set, since the objects
			' of the other set are Nothing.
			Select Case e.PropertyName
				Case NameOf(IHDB2DGraphicController.PlanVisibility)
					If _locPosition.IsHDBS Then
						_PlanHDBS.Visible = _VisibilityController.PlanVisibility
					Else
						_Plan.Visible = _VisibilityController.PlanVisibility
					End If
				Case NameOf(IHDB2DGraphicController.CutVisibility)
					If _locPosition.IsHDBS Then
						_CutHDBS.Visible = _VisibilityController.CutVisibility
					Else
						_Cut.Visible = _VisibilityController.CutVisibility
					End If
				' The reinforcement grid and perimeter exist only on the non-HDBS plan, so HDBS
				' positions skip these cases entirely.
				Case NameOf(IHDB2DGraphicController.ReinforcementGridVisibility)
					If _locPosition.IsHDBS Then
						Exit Select
					End If
					_Plan.ReinforcementGrid.Visible = _VisibilityController.ReinforcementGridVisibility
					_Picture.Reset()
					_Vp2D.Refresh()
				Case NameOf(IHDB2DGraphicController.PerimeterVisibility)
					If _locPosition.IsHDBS Then
						Exit Select
					End If
					_Plan.Perimeter.Visible = _VisibilityController.PerimeterVisibility
					_Plan.PerimeterLines.Visible = _VisibilityController.PerimeterVisibility
					_Vp2D.Refresh()
				Case NameOf(IHDB2DGraphicController.PlanLayingAreasVisibility)
					If Not _locPosition.IsHDBS Then
						_PlanHDBZ.Visible = _VisibilityController.PlanLayingAreasVisibility
					End If
			End Select
			' Visibility changes other than perimeter and grid alter the drawn extents, so the
			' picture is reset and zoomed to fit everything. The perimeter and grid cases refresh
			' in place above, without changing the zoom.
			If e.PropertyName <> NameOf(IHDB2DGraphicController.PerimeterVisibility) AndAlso e.PropertyName <> NameOf(IHDB2DGraphicController.ReinforcementGridVisibility) Then
				_Picture.Reset()
				_Vp2D.ZoomAll()
			End If

		Catch Exp As Exception
			Dim locGeoDataService As IDataElementService = _ServiceContainer.GetService(Of IDataElementService)()
			Dim locHDBPosition As HDBPosition = CType(_ViewController.Model, HDBPosition)

			LogWriter.Write(ELogType.Bug, Exp, locGeoDataService.Root.GetDataXML(locHDBPosition))
		End Try
	End Sub

	''' <summary>
	''' Converts a value from centimetres into the current unit; with metres as the unit, 250
	''' becomes 2.5.
	''' </summary>
	Private Function MeasurementConverter(ByVal value As Double) As Double
		Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(value, Linear.cm, _CurrentLinearUnit)
	End Function

	Private Function FormatConverter(ByVal value As Double) As String
		Return value.ToString(_slf)
	End Function

	Private Function UnitSymbol() As String
		Return _CurrentLinearUnit.Symbol
	End Function

	''' <summary>
	''' The cut is reset first so its Bounds are current. Only the plan's Y offset moves, to the
	''' bottom edge of the cut: with cut Y=10 and Height=100, the plan Y becomes 110, or 150 for
	''' HDBS, which adds a 40 gap.
	''' </summary>
	Private Sub SetPlanOffSet()
		Dim locNewOff As PointF
		If _locPosition.IsHDBS Then
			' this is first because some time calculation use first modifier to set Geo
			_CutHDBS.Reset()
			locNewOff = _PlanHDBS.OffSet
			locNewOff.Y = _CutHDBS.Bounds.Y + _CutHDBS.Bounds.Height + 40
			_PlanHDBS.OffSet = locNewOff
			Exit Sub
		End If
		_Cut.Reset()
		locNewOff = _Plan.OffSet
		locNewOff.Y = _Cut.Bounds.Y + _Cut.Bounds.Height
		_Plan.OffSet = locNewOff
	End Sub

	''' <summary>
	''' Places the HDB_Z plan to the right of the main plan, on the main plan's base point. With
	''' BasePoint (0,110) and plan width 300, the offset becomes (350,110). It does nothing for HDBS
	''' positions.
	''' </summary>
	Private Sub SetHDBZPlanOffSet()
		If Not _locPosition.IsHDBS Then
			_Plan.Reset()
			Dim locNewOff As PointF = _Plan.BasePoint
			locNewOff.X += _Plan.Bounds.Width + 50
			_PlanHDBZ.OffSet = locNewOff
		End If
	End Sub

	''' <summary>
	''' Does nothing when there is no model. The geometry objects are reused, not recreated, so
	''' ResetCutAndPlan must already have built the set that matches IsHDBS.
	''' </summary>
	Private Sub Init()
		If Not _ViewController.Model Is Nothing Then
			Dim locCalculationService As ICalculationService
			locCalculationService = _ServiceContainer.GetService(Of ICalculationService)()
			' The Calculated handler is detached while the picture is rebuilt so
			' OnCalculationServiceCalculated cannot run against half-initialized objects. It is
			' reattached after the Try block, even when initialization fails and is logged.
			RemoveHandler locCalculationService.Calculated, AddressOf OnCalculationServiceCalculated
			Try
				_Picture.Clear()
				If _locPosition.IsHDBS Then
					_Picture.Add(_CutHDBS)
					' this is first because some time calculation use first modifier to set Geom
					_CutHDBS.Init(CType(_ViewController.Model, SOLRITO.Contracts.HDBS.IPositionHDBS))
					' The plan offset depends on the cut's bounds, so it must be set after the cut
					' is initialized and before the plan is added.
					SetPlanOffSet()
					_Picture.Add(_PlanHDBS)
					_PlanHDBS.Init(CType(_ViewController.Model, SOLRITO.Contracts.HDBS.IPositionHDBS))
				Else
					_Picture.Add(_Cut)
					' We need to do this first because some time calculation use first modifier to set Geom
					_Cut.Init(CType(_ViewController.Model, HDBPosition))
					SetPlanOffSet()
					_Picture.Add(_Plan)
					_Plan.Init(CType(_ViewController.Model, HDBPosition))

					_Picture.Add(_PlanHDBZ)
					_PlanHDBZ.Init(CType(_ViewController.Model, HDBPosition))

					' The HDB_Z offset needs the main plan's width, so it is computed only after
					' _Plan.Init.
					SetHDBZPlanOffSet()
					' Moves the plan to the top of the picture's drawing order.
					_Picture.BringToFront(_Plan)
				End If
				_Picture.Reset()
				_Picture.Viewport.Refresh()
			Catch Exp As Exception
				Dim locGeoDataService As IDataElementService = _ServiceContainer.GetService(Of IDataElementService)()
				Dim locHDBPosition As HDBPosition = CType(_ViewController.Model, HDBPosition)

				LogWriter.Write(ELogType.Bug, Exp, locGeoDataService.Root.GetDataXML(locHDBPosition))
			End Try
			AddHandler locCalculationService.Calculated, AddressOf OnCalculationServiceCalculated
		End If

	End Sub

	''' <summary>
	''' Reloads the position, unit, unit symbol and format from the current controller state, then
	''' rebuilds the picture the same way a unit change does.
	''' </summary>
	Public Sub InitPrinting(ByVal specification As String)
		_locPosition = CType(_ViewController.Model, IBasePosition)
		_CurrentLinearUnit = _MeasurementController.LinearUnit
		_Picture.Viewport.SecondaryLMeasure_Str = _CurrentLinearUnit.Symbol
		_slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)
		Init()
	End Sub

	''' <summary>
	''' A calculation can change the plan's width, so the HDB_Z plan is repositioned before
	''' redrawing.
	''' </summary>
	Private Sub OnCalculationServiceCalculated(ByVal sender As Object, _
												  ByVal e As System.EventArgs)
		SetHDBZPlanOffSet()
		_Picture.Reset()
		_Picture.Viewport.Refresh()
	End Sub

	Private Sub OnCalculationServiceCleared(ByVal sender As Object,
													   ByVal e As System.EventArgs)
		' A cleared calculation is sent through ModelPropertyChanged with an empty property name.
		' That name reaches Case Else, so every geometry object receives Modify with an empty name
		' and the picture is redrawn.
		ModelPropertyChanged(sender, New System.ComponentModel.PropertyChangedEventArgs(String.Empty))
	End Sub

	Private Sub GraphicMeasurement_PropertyChanged(ByVal sender As Object, _
													  ByVal e As System.ComponentModel.PropertyChangedEventArgs)
		' A unit change rebuilds the whole picture so that dimension labels use the new unit,
		' symbol and format.
		_CurrentLinearUnit = _MeasurementController.LinearUnit

		_Picture.Viewport.SecondaryLMeasure_Str = _CurrentLinearUnit.Symbol

		_slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)
		Init()
	End Sub

	Private Sub reinforcementGridService_ResultsChanged(ByVal sender As Object,
		ByVal e As System.EventArgs)
		' Only resets the picture's cached drawing; it does not refresh the viewport.
		_Picture.Reset()
	End Sub

	''' <summary>
	''' Event handlers are removed first and added again at the end, so repeated calls leave exactly
	''' one subscription each, including the pair first attached in the constructor.
	''' </summary>
	Private Sub ResetCutAndPlan()
		Dim locCalculationService As ICalculationService = _ServiceContainer.GetService(Of ICalculationService)()

		RemoveHandler locCalculationService.Calculated, AddressOf OnCalculationServiceCalculated
		RemoveHandler locCalculationService.Cleared, AddressOf OnCalculationServiceCleared
		If _Cut IsNot Nothing Then
			_Cut.Dispose()
			_Cut = Nothing
		End If
		If _Plan IsNot Nothing Then
			_Plan.Dispose()
			_Plan = Nothing
		End If

		If _PlanHDBZ IsNot Nothing Then
			_PlanHDBZ.Dispose()
			_PlanHDBZ = Nothing
		End If

		If _CutHDBS IsNot Nothing Then
			_CutHDBS.Dispose()
			_CutHDBS = Nothing
		End If

		If _PlanHDBS IsNot Nothing Then
			_PlanHDBS.Dispose()
			_PlanHDBS = Nothing
		End If
		If _reinforcementGridService IsNot Nothing Then
			RemoveHandler _reinforcementGridService.PropertyChanged, AddressOf reinforcementGridService_ResultsChanged
		End If
		' Builds only the geometry set for the current IsHDBS value, with initial visibility taken
		' from the graphic controller.
		If _locPosition.IsHDBS Then
			_PlanHDBS = New HDBS.GeoPlan(_Picture.Viewport, _ServiceContainer, True)
			_CutHDBS = New HDBS.GeoCut(_Picture.Viewport, _ServiceContainer, True)
			_PlanHDBS.Visible = _VisibilityController.PlanVisibility
			_CutHDBS.Visible = _VisibilityController.CutVisibility
		Else
			_Plan = New GeoPlan(_Picture.Viewport, m_serviceProvider, True)
			_PlanHDBZ = New HDB_Z.GeoPlan(_Picture.Viewport, m_serviceProvider, True)
			_Cut = New GeoCut(_Picture.Viewport, _ServiceContainer, True)


			_Plan.Visible = _VisibilityController.PlanVisibility
			_PlanHDBZ.Visible = _VisibilityController.PlanLayingAreasVisibility

			_Cut.Visible = _VisibilityController.CutVisibility


			_Plan.ReinforcementGrid.Visible = HDB2DGraphicController.ReinforcementGridVisibility


			_Plan.Perimeter.Visible = HDB2DGraphicController.PerimeterVisibility
		End If
		If _reinforcementGridService IsNot Nothing Then
			AddHandler _reinforcementGridService.PropertyChanged, AddressOf reinforcementGridService_ResultsChanged
		End If

		AddHandler locCalculationService.Calculated, AddressOf OnCalculationServiceCalculated
		AddHandler locCalculationService.Cleared, AddressOf OnCalculationServiceCleared
	End Sub

	''' <summary>
	''' Ignores every change while the viewport is disabled.
	''' </summary>
	Public Sub ModelPropertyChanged(ByVal sender As Object, _
									ByVal e As System.ComponentModel.PropertyChangedEventArgs) _
						Implements IView.ModelPropertyChanged

		Try
			If Not _Picture.Viewport.Enabled Then
				Exit Sub
			End If
			Select Case e.PropertyName
				' A new model needs a fresh geometry set. The picture is also shown here for the
				' first time after the constructor hid it.
				Case "IModel"
					_locPosition = CType(_ViewController.Model, IBasePosition)
					ResetCutAndPlan()
					Init()
					_Picture.Visible = True
				' These changes affect layout but not which objects exist, so re-initializing the
				' current objects is enough.
				Case "Common.UnitCase", "Slab.SlabType", "Common.DesignCode"
					Init()
				' Switching between HDBS and non-HDBS needs the other geometry set, so the objects
				' are recreated before Init.
				Case NameOf(IBasePosition.IsHDBS)
					ResetCutAndPlan()
					Init()
				' The picture is hidden between these two notifications while the unit case is
				' being changed.
				Case "Common.BeforeUnitCaseChanging"

					_Picture.Visible = False
				Case "Common.AfterUnitCaseChanging"

					_Picture.Visible = True
				' Other properties are applied incrementally in the same order as Init: cut, plan
				' offset, plan, then for non-HDBS the HDB_Z plan and its offset.
				Case Else
					If _locPosition.IsHDBS Then
						_CutHDBS.Modify(e.PropertyName)
						SetPlanOffSet()
						_PlanHDBS.Modify(e.PropertyName)
					Else
						_Cut.Modify(e.PropertyName)
						SetPlanOffSet()
						_Plan.Modify(e.PropertyName)
						_PlanHDBZ.Modify(e.PropertyName)
						SetHDBZPlanOffSet()
					End If
					_Picture.Reset()
					_Picture.Viewport.Refresh()
					Dim locState As System.Threading.ThreadState = Threading.Thread.CurrentThread.ThreadState

			End Select

		Catch Exp As System.Exception
			Dim locGeoDataService As SOLRITO.Contracts.IDataElementService = _ServiceContainer.GetService(Of IDataElementService)()
			Dim locHDBPosition As HDBPosition = CType(_ViewController.Model, HDBPosition)

			LogWriter.Write(ELogType.Bug, Exp, locGeoDataService.Root.GetDataXML(locHDBPosition))
		End Try
	End Sub

#End Region
End Class
