' Service that produces its data as an XML string.
Imports SellaVia.Common

Public Interface IMovexService
    Inherits IService

    Function GetXML() As String

End Interface
