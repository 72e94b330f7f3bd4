' Request typed on IRequestOption that carries a list of option entries.
Imports SellaVia.Common

Public Interface IOptionsRequest
	Inherits IRequest(Of IRequestOption)

	ReadOnly Property Options As List(Of IRequestOption)

End Interface
