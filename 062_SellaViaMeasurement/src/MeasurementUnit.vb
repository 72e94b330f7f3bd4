' A unit of a measured kind: its symbol and its size in the base unit of that kind (num / den).
<Serializable()>
Public MustInherit Class MeasurementUnit

    Private ReadOnly m_Symbol As String
    Private ReadOnly m_Num As Double
    Private ReadOnly m_Den As Double

    Protected Sub New(symbol As String, num As Double, den As Double)
        m_Symbol = symbol
        m_Num = num
        m_Den = den
    End Sub

    Public ReadOnly Property Symbol As String
        Get
            Return m_Symbol
        End Get
    End Property

    Friend Function ToBase(value As Double) As Double
        Return value * m_Num / m_Den
    End Function

    Friend Function FromBase(value As Double) As Double
        Return value * m_Den / m_Num
    End Function

    Public Overrides Function ToString() As String
        Return m_Symbol
    End Function

End Class

<Serializable()>
Public Class MeasurementUnit(Of T As MeasurementBase)
    Inherits MeasurementUnit

    Private Shared ReadOnly s_Units As New List(Of MeasurementUnit(Of T))

    Friend Sub New(symbol As String, num As Double, Optional den As Double = 1)
        MyBase.New(symbol, num, den)
        s_Units.Add(Me)
    End Sub

    ''' <summary>A new quantity of value in this unit.</summary>
    Public Function Create(value As Double) As T
        Dim result As T = Activator.CreateInstance(Of T)()
        result.m_Value = ToBase(value)
        Return result
    End Function

    ''' <summary>A value in this unit, given in unit.</summary>
    Public Function ConvertTo(value As Double, unit As MeasurementUnit(Of T)) As Double
        Return unit.FromBase(ToBase(value))
    End Function

    ''' <summary>All units of the kind T, in the order the kind declares them.</summary>
    Public Shared Function GetUnits() As MeasurementUnit(Of T)()
        ' The units are shared fields of T: make sure they exist before listing them.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(T).TypeHandle)
        Return s_Units.ToArray()
    End Function

End Class

