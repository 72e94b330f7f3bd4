Imports System.Runtime.CompilerServices

' C# sees the VB property Value(unit) as get_Value(unit) / set_Value(unit, v); C# callers that
' write x.Value(unit) and x.Value(unit, v) read and set the same property through these.
Public Module MeasurementExtensions

    <Extension()>
    Public Function Value(Of T As {MeasurementBase(Of T, MeasurementUnit(Of T)), New})(quantity As MeasurementBase(Of T, MeasurementUnit(Of T)), unit As MeasurementUnit(Of T)) As Double
        Return quantity.Value(unit)
    End Function

    <Extension()>
    Public Sub Value(Of T As {MeasurementBase(Of T, MeasurementUnit(Of T)), New})(quantity As MeasurementBase(Of T, MeasurementUnit(Of T)), unit As MeasurementUnit(Of T), value As Double)
        quantity.Value(unit) = value
    End Sub

End Module
