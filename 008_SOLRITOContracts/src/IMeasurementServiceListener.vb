Imports SellaVia.Common
Imports SellaVia.Measurement

''' <summary>
''' Receives each unit change with its property name, so one listener can serve several unit
''' properties. The unit arrives as the untyped MeasurementUnit base.
''' </summary>
Public Interface IMeasurementServiceListener
	Inherits IServiceListener

#Region "Methods"

	''' <summary>
	''' Will be called after that a unit be changed. 
	''' </summary>
	''' <param name="sender">The sender that change the unit.</param>
	''' <param name="propertyName">The property name that be changed.</param>
	''' <param name="unit">The new unit.</param>
	Sub OnMeasurementUnitChanged(ByVal sender As Object, ByVal propertyName As String, ByVal unit As MeasurementUnit)

#End Region

End Interface
