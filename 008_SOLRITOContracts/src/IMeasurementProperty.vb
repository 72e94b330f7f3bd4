Imports SellaVia.Measurement
Imports System.ComponentModel

''' <summary>
''' The constraint allows only MeasurementBase types. The default Value and ToString both go through
''' the unit passed in.
''' </summary>
Public Interface IMeasurementProperty(Of MeasurementType As MeasurementBase)
	Inherits INotifyPropertyChanged

	''' <summary>
	''' Gets or sets the value.
	''' </summary>
	''' <param name="unit">The measurement units.</param>
	''' <returns>The value.</returns>
	Default Property Value(ByVal unit As MeasurementUnit(Of MeasurementType)) As Double

	''' <summary>
	''' Formats the value as string.
	''' </summary>
	''' <param name="unit">The measurement.</param>
	''' <returns>The ToString value.</returns>
	Overloads Function ToString(ByVal unit As MeasurementUnit(Of MeasurementType)) As String

End Interface
