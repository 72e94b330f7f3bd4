''' <summary>
''' The SIA 262:2013 calculation option of a load. The kernel compares its inner perimeter option
''' with these members (SIA2622013Calculation, moment centre of the perimeter).
''' </summary>
<Serializable>
Public Class SIA2622013CalcOption

    Public Enum InnerPerimeterOptions
        Momentenschwerpunkt
    End Enum

End Class
