' The measured kinds and their units. Base units are those of the calculation kernel:
' mm, mm², N, N/mm, N/mm², Nmm, Nmm/mm and degrees.

<Serializable()>
Public NotInheritable Class Linear
    Inherits MeasurementBase(Of Linear, MeasurementUnit(Of Linear))

    ''' <summary>
    ''' Each unit's constructor registers it in its kind's list, so the declaration order here is
    ''' the order that GetUnits returns; mm, with size 1, is the base unit in which the value is
    ''' stored.
    ''' </summary>
    Public Shared ReadOnly mm As New MeasurementUnit(Of Linear)("mm", 1)
    ''' <summary>
    ''' ToBase multiplies by num/den, so 2.5 cm gives 2.5 × 10 / 1 = 25 mm in the stored value.
    ''' </summary>
    Public Shared ReadOnly cm As New MeasurementUnit(Of Linear)("cm", 10)
    Public Shared ReadOnly m As New MeasurementUnit(Of Linear)("m", 1000)
    ''' <summary>
    ''' Both imperial units are exact multiples of the millimetre: 1 in = 25.4 mm and 1 ft = 12 in =
    ''' 304.8 mm.
    ''' </summary>
    Public Shared ReadOnly inch As New MeasurementUnit(Of Linear)("in", 25.4)
    Public Shared ReadOnly foot As New MeasurementUnit(Of Linear)("ft", 304.8)

    ''' <summary>The value in metres.</summary>
    Public Property ValueSI As Double
        Get
            ' Reads the stored millimetres through the m unit, so a stored 2500 mm gives 2.5.
            Return Value(m)
        End Get
        Set(value As Double)
            Me.Value(m) = value
        End Set
    End Property
End Class

<Serializable()>
Public NotInheritable Class Surface
    Inherits MeasurementBase(Of Surface, MeasurementUnit(Of Surface))

    Public Shared ReadOnly mm2 As New MeasurementUnit(Of Surface)("mm²", 1)
    Public Shared ReadOnly cm2 As New MeasurementUnit(Of Surface)("cm²", 100)
    ''' <summary>
    ''' 1 m² is 1000 mm × 1000 mm.
    ''' </summary>
    Public Shared ReadOnly m2 As New MeasurementUnit(Of Surface)("m²", 1000000)
End Class

<Serializable()>
Public NotInheritable Class Pointload
    Inherits MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload))

    Public Shared ReadOnly N As New MeasurementUnit(Of Pointload)("N", 1)
    Public Shared ReadOnly kN As New MeasurementUnit(Of Pointload)("kN", 1000)
    ''' <summary>
    ''' One kip is 1000 pound-force, that is 4448.2216152605 N.
    ''' </summary>
    Public Shared ReadOnly kip As New MeasurementUnit(Of Pointload)("kip", 4448.2216152605)
End Class

''' <summary>A force per length.</summary>
<Serializable()>
Public NotInheritable Class Lineload
    Inherits MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload))

    Public Shared ReadOnly N_mm As New MeasurementUnit(Of Lineload)("N/mm", 1)
    ''' <summary>
    ''' 1 kN/m is 1000 N over 1000 mm, so it equals N/mm and has the same size 1.
    ''' </summary>
    Public Shared ReadOnly kN_m As New MeasurementUnit(Of Lineload)("kN/m", 1)
End Class

''' <summary>A force per area (a stress).</summary>
<Serializable()>
Public NotInheritable Class Distributedload
    Inherits MeasurementBase(Of Distributedload, MeasurementUnit(Of Distributedload))

    Public Shared ReadOnly N_mm2 As New MeasurementUnit(Of Distributedload)("N/mm²", 1)
    Public Shared ReadOnly N_cm2 As New MeasurementUnit(Of Distributedload)("N/cm²", 1, 100)
    ''' <summary>
    ''' The denominator carries sizes below the base unit: 5 kN/m² gives 5 × 1 / 1000 = 0.005 N/mm².
    ''' </summary>
    Public Shared ReadOnly kN_m2 As New MeasurementUnit(Of Distributedload)("kN/m²", 1, 1000)
    Public Shared ReadOnly MN_m2 As New MeasurementUnit(Of Distributedload)("MN/m²", 1)
    Public Shared ReadOnly MPa As New MeasurementUnit(Of Distributedload)("MPa", 1)
End Class

<Serializable()>
Public NotInheritable Class PointMoment
    Inherits MeasurementBase(Of PointMoment, MeasurementUnit(Of PointMoment))

    Public Shared ReadOnly Nmm As New MeasurementUnit(Of PointMoment)("Nmm", 1)
    Public Shared ReadOnly Nm As New MeasurementUnit(Of PointMoment)("Nm", 1000)
    ''' <summary>
    ''' 1 kNm is 1000 N × 1000 mm.
    ''' </summary>
    Public Shared ReadOnly kNm As New MeasurementUnit(Of PointMoment)("kNm", 1000000)
End Class

''' <summary>A moment per length.</summary>
<Serializable()>
Public NotInheritable Class LineMoment
    Inherits MeasurementBase(Of LineMoment, MeasurementUnit(Of LineMoment))

    Public Shared ReadOnly Nmm_mm As New MeasurementUnit(Of LineMoment)("Nmm/mm", 1)
End Class

''' <summary>An angle.</summary>
<Serializable()>
Public NotInheritable Class Degree
    Inherits MeasurementBase(Of Degree, MeasurementUnit(Of Degree))

    Public Shared ReadOnly DEG As New MeasurementUnit(Of Degree)("°", 1)
    ''' <summary>
    ''' The size is 180/π degrees, so π rad gives π × 180 / π = 180°, and FromBase turns 90° into 90
    ''' × π / 180 ≈ 1.571 rad.
    ''' </summary>
    Public Shared ReadOnly RAD As New MeasurementUnit(Of Degree)("rad", 180, Math.PI)
End Class
