' Extends the common design-code service with a default indexer, so service("ID") returns the
' HDB-specific design code for that ID string.
Imports SellaVia.Common

Public Interface IDesignCodeService
	Inherits SellaVia.Common.IDesignCodeService
    Inherits IService

    Default ReadOnly Property Item(designCode As String) As IHDBDesignCode
    
End Interface
