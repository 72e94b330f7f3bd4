' Factory contract that builds a motion-corridor creator from an application service container.
Imports SOLRITO.Contracts

Public Interface ICreateMotionCorridorsFactory

    Function CreateMotionCorridors(ByVal serviceContainer As IApplicationService) As ICreateMotionCorridors

End Interface
