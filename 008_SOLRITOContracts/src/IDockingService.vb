' Docking service that reports whether a pane, looked up by its name, is visible.
Imports SellaVia.Common

Public Interface IDockingService
    Inherits IService

    Function IsPaneVisible(paneName As String) As Boolean

End Interface
