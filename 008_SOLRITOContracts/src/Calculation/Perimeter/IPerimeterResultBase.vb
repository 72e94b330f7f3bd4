Namespace Calculation.Perimeter
''' <summary>
''' The constraints tie the inner and outer result types to the base perimeter interfaces; the EC2
''' and SOLRITO DIN results use this.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IPerimeterResultBase(Of PerimeterTyp, InnerPerimeterResult As IInnerPerimeterResultBase, OuterPerimeterResult As IOuterPerimeterResultBase)
    ReadOnly Property InnerPerimeter() As InnerPerimeterResult
    ReadOnly Property OuterPerimeter() As OuterPerimeterResult


    ReadOnly Property PerimeterType As PerimeterTyp

End Interface
End Namespace
