' Request carrying named Double parameters in a string-keyed dictionary.
Imports SellaVia.Common

Public Interface IParameterRequest(Of T)
    Inherits IRequest(Of T)

    ReadOnly Property Params As Dictionary(Of String, Double)

End Interface
