' Request with string-keyed Object parameters, unlike IParameterRequest, whose values are Double.
Imports SellaVia.Common

Public Interface IObjectParameterRequest(Of T)
    Inherits IRequest(Of T)

    ReadOnly Property Params As Dictionary(Of String, Object)

End Interface
