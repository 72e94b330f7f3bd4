Imports SellaVia.Common
Imports SellaVia.Measurement
Imports System.ComponentModel

''' <summary>
''' Unit properties are settable and raise PropertyChanged. Values shown in a unit need re-reading
''' after that unit changes.
''' </summary>
Public Interface IMeasurementService
	Inherits IMeasurementBaseService
	Inherits IService
	Inherits INotifyPropertyChanged

#Region "Properties"

	''' <summary>
	''' Gets the main linear unit.
	''' </summary>
	Property MainLinearUnit As MeasurementUnit(Of Linear)

	''' <summary>
	''' Gets the slab linear unit.
	''' </summary>
	Property SlabLinearUnit As MeasurementUnit(Of Linear)
	''' <summary>
	''' Line load and line moment units are set independently of the point units below.
	''' </summary>
	Property LineloadUnit As MeasurementUnit(Of Lineload)
	Property LineMomentUnit As MeasurementUnit(Of LineMoment)

	''' <summary>
	''' Gets or sets the distributed load measurement unit.
	''' </summary>
	Property DistributedloadUnit As MeasurementUnit(Of Distributedload)

	''' <summary>
	''' Kept apart from DistributedloadUnit, so changing one leaves the other as it was.
	''' </summary>
	Property MaterialDistributedloadUnit As MeasurementUnit(Of Distributedload)

	Property PointloadUnit As MeasurementUnit(Of Pointload)
	Property PointmomentUnit As MeasurementUnit(Of PointMoment)

	''' <summary>
	''' Gets or sets the measurement unit for area.
	''' </summary>
	Property AsSurfaceUnit As MeasurementUnit(Of Surface)

	''' <summary>
	''' Gets or sets the measurement unit for area.
	''' </summary>
	Property SoilPressureSurfaceUnit As MeasurementUnit(Of Surface)

#End Region

#Region "Methods"

	''' <summary>
	''' Takes the untyped MeasurementUnit base, so it serves every measurement kind.
	''' </summary>
	Function Format(ByVal unit As MeasurementUnit) As String

#End Region

End Interface
