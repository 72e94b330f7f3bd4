Imports SellaVia.Data

Public Interface IPririra
    Inherits IDataXMLValues

    ''' <summary>
    ''' An overload taking IPririra. It leaves Object.Equals untouched.
    ''' </summary>
    Function Equals(ByVal pririra As IPririra) As Boolean

    Property DirectionOfLoad As EDirectionOfLoad
End Interface
