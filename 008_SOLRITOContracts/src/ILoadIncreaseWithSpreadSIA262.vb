' Load-increase variant whose only added value, VdEx, is a point load and the default indexer.
Imports SellaVia.Measurement

Public Interface ILoadIncreaseWithSpreadSIA262
	Inherits ILoadIncreaseProvider


	Default ReadOnly Property VdEx(ByVal unit As MeasurementUnit(Of [Pointload])) As Double
End Interface
