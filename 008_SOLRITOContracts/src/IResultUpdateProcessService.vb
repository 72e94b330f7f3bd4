''' <summary>
''' Service with two parameterless operations, StartUpdate and Refresh.
''' </summary>
Public Interface IResultUpdateProcessService
    Inherits IService

    Sub StartUpdate()

    Sub Refresh()

End Interface
