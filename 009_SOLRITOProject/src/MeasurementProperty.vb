Imports System.ComponentModel
Imports SellaVia.Measurement

''' <summary>
''' A measured value of a model; a change of more than 0.0001 in the unit given, or to or from
''' NaN (a value left to the calculation), raises PropertyChanged with the property's name.
''' </summary>
<Serializable>
Public Class MeasurementProperty(Of T As {MeasurementBase(Of T, MeasurementUnit(Of T)), New})
    Implements Contracts.IMeasurementProperty(Of T)

    Private ReadOnly m_name As String
    Private ReadOnly m_value As New T

    Public Sub New(name As String)
        m_name = name
    End Sub

    <NonSerialized>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Default Public Property Value(unit As MeasurementUnit(Of T)) As Double Implements Contracts.IMeasurementProperty(Of T).Value
        Get
            Return m_value.Value(unit)
        End Get
        Set(value As Double)
            If Math.Abs(m_value.Value(unit) - value) > 0.0001 OrElse Double.IsNaN(m_value.Value(unit)) <> Double.IsNaN(value) Then
                m_value.Value(unit) = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(m_name))
            End If
        End Set
    End Property

    Public Overloads Function ToString(unit As MeasurementUnit(Of T)) As String Implements Contracts.IMeasurementProperty(Of T).ToString
        Return m_value.Value(unit).ToString()
    End Function

End Class
