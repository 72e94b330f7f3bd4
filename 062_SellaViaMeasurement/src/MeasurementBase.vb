' A quantity of one kind (length, force, ...). It keeps its value in the base unit of its kind
' and is read or set in any unit of that kind.
<Serializable()>
Public MustInherit Class MeasurementBase
    Friend m_Value As Double
End Class

<Serializable()>
Public MustInherit Class MeasurementBase(Of T As {MeasurementBase(Of T, U), New}, U As MeasurementUnit(Of T))
    Inherits MeasurementBase
    Implements ICloneable
    Implements IComparable(Of T)

    Public Property Value(unit As U) As Double
        Get
            Return unit.FromBase(m_Value)
        End Get
        Set(value As Double)
            m_Value = unit.ToBase(value)
        End Set
    End Property

    ''' <summary>The same as Value(unit): VB reads x.Item(unit) as x(unit), C# as x[unit].</summary>
    Default Public Property Item(unit As U) As Double
        Get
            Return Value(unit)
        End Get
        Set(value As Double)
            Me.Value(unit) = value
        End Set
    End Property

    ''' <summary>A quantity of value 0.</summary>
    Public Shared Function Create() As T
        Return New T
    End Function

    Public Shared Function Create(value As Double, unit As U) As T
        Return unit.Create(value)
    End Function

    Public Shared Function Convert(value As Double, fromUnit As U, toUnit As U) As Double
        Return toUnit.FromBase(fromUnit.ToBase(value))
    End Function

    Public Shared Function GetUnits() As U()
        Return MeasurementUnit(Of T).GetUnits().Cast(Of U)().ToArray()
    End Function

    Public Shared Function GetUnitSymbols() As String()
        Return GetUnits().Select(Function(x) x.Symbol).ToArray()
    End Function

    ''' <summary>The unit with this symbol, or Nothing.</summary>
    Public Shared Function GetUnit(symbol As String) As U
        Return GetUnits().FirstOrDefault(Function(x) x.Symbol = symbol)
    End Function

    ''' <summary>The value in unit, formatted, with the unit symbol.</summary>
    Public Overloads Function ToString(unit As U, format As String) As String
        Return Value(unit).ToString(format) & " " & unit.Symbol
    End Function

    ''' <summary>The difference of two quantities of the same kind.</summary>
    Public Shared Operator -(left As MeasurementBase(Of T, U), right As MeasurementBase(Of T, U)) As T
        Dim result As New T
        result.m_Value = left.m_Value - right.m_Value
        Return result
    End Operator

    ''' <summary>The quantity divided by a number, e.g. a width halved.</summary>
    Public Shared Operator /(quantity As MeasurementBase(Of T, U), divisor As Double) As T
        Dim result As New T
        result.m_Value = quantity.m_Value / divisor
        Return result
    End Operator

    Public Function Clone() As T
        Return DirectCast(MemberwiseClone(), T)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>Orders two quantities of the same kind by their value.</summary>
    Public Function CompareTo(other As T) As Integer Implements IComparable(Of T).CompareTo
        Return m_Value.CompareTo(other.m_Value)
    End Function

End Class
