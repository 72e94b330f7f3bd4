''' <summary>
''' Looks up IVarNameWrapper entries by property name through a default indexer and accepts attached
''' IVarNameServiceListener listeners, whose OnVarNameChanged takes the sender ByRef.
''' </summary>
Public Interface IVarNameService
    Inherits IAttachableService(Of IVarNameServiceListener)
    Inherits IService

    Default ReadOnly Property Items(propertyName As String) As IVarNameWrapper

End Interface

Public Interface IVarNameServiceListener
    Inherits IServiceListener
    Sub OnVarNameChanged(ByRef sender As Object, propertyName As String)
End Interface
