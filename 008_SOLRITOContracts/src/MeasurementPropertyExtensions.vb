Imports System.Runtime.CompilerServices
Imports SellaVia.Measurement

' C# sees the default property Value(unit) of IMeasurementProperty as an indexer; C# callers that
' write x.get_Value(unit) / x.set_Value(unit, v) or x.Value(unit) / x.Value(unit, v) read and set
' the same property through these.
Public Module MeasurementPropertyExtensions

    <Extension()>
    Public Function get_Value(Of T As MeasurementBase)(measurement As IMeasurementProperty(Of T), unit As MeasurementUnit(Of T)) As Double
        Return measurement(unit)
    End Function

    <Extension()>
    Public Sub set_Value(Of T As MeasurementBase)(measurement As IMeasurementProperty(Of T), unit As MeasurementUnit(Of T), value As Double)
        measurement(unit) = value
    End Sub

    <Extension()>
    Public Function Value(Of T As MeasurementBase)(measurement As IMeasurementProperty(Of T), unit As MeasurementUnit(Of T)) As Double
        Return measurement(unit)
    End Function

    <Extension()>
    Public Sub Value(Of T As MeasurementBase)(measurement As IMeasurementProperty(Of T), unit As MeasurementUnit(Of T), value As Double)
        measurement(unit) = value
    End Sub

End Module
