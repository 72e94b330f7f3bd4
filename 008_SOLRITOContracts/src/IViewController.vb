Public Interface IViewController
    Inherits SellaVia.Common.IController
    Inherits SellaVia.Common.IWorkPlace
    Inherits IService

    Event PositionChangeDialogRequested As EventHandler(Of PositionChangeEventArgs)

    ReadOnly Property IsDataWritingBack As Boolean

    ''' <summary>True while position data is being copied; the calculation then shows no messages.</summary>
    ReadOnly Property IsDataCopying As Boolean

    Sub SetModel(model As SellaVia.Common.IModel, setWritingBack As Boolean)

    Sub StartCalculation()

    Sub Clear()

End Interface
