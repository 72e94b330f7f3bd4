''' <summary>
''' Same simple name as the inherited SellaVia.Common.IViewController; qualify it where both
''' namespaces are imported.
''' </summary>
Public Interface IViewController
    Inherits SellaVia.Common.IViewController
    Inherits IService

    Event PositionChangeDialogRequested As EventHandler(Of PositionChangeEventArgs)

    ReadOnly Property IsDataWritingBack As Boolean

    Sub SetModel(model As SellaVia.Common.IModel, setWritingBack As Boolean)

    Sub StartCalculation()

    Sub Clear()

End Interface
