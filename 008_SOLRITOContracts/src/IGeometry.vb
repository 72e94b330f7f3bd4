' Geometry contract combining base geometry with XML value storage, plus a typed Equals overload
' beside Object.Equals.
Imports SellaVia.Data

Public Interface IGeometry
    Inherits IBaseGeometry
    Inherits IDataXMLValues

    Function Equals(ByVal geometry As IGeometry) As Boolean

End Interface
