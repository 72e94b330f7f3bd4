Public Interface IViewController
    Inherits SellaVia.Common.IController
    Inherits SellaVia.Common.IWorkPlace
    Inherits IService

    Event PositionChangeDialogRequested As EventHandler(Of PositionChangeEventArgs)

    ReadOnly Property IsDataWritingBack As Boolean

    Sub SetModel(model As SellaVia.Common.IModel, setWritingBack As Boolean)

    Sub StartCalculation()

    Sub Clear()

End Interface
