' Contract for building motion corridors, with or without steel shear head properties as input.
Imports SOLRITO.Contracts

Public Interface ICreateMotionCorridors


    Sub CreateCorridors(ByVal steelShearHead As ISSHProperties)
    Sub CreateCorridors()

End Interface
