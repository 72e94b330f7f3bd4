''' <summary>
''' Parts list service that exposes the lists and can show or print them.
''' </summary>
Public Interface IPartsListManager
    Inherits IService

    ReadOnly Property PartsListy As IPartsLists

    Sub Show(ByVal parameter As Object)
    Sub Print()

End Interface
