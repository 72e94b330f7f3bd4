' The inner perimeter type comes from a method, the outer one from a property.
Imports SellaVia.Common

Public Interface IValuesForCalculationOfPerimeter

    Function GetInnerPerimeterType() As EnumDictionary.PerimeterType

    ReadOnly Property OuterPerimeterType As EnumDictionary.PerimeterType

End Interface
