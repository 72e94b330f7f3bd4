' Contract for a SOLRITO studrail position strategy: three Init overloads set an HDB position,
' rail length, diagonal limit and maximum rail distance, and CreatePositions writes into a
' caller-supplied list.
Imports SOLRITO.Contracts
Imports SOLRITO.Project

Public Interface IStudrailPositionsStrategySOLRITO


    Sub Init(ByVal position As HDBPosition, ByVal studrailLength As Double, ByVal maxDiagonalsCount As Integer _
             , ByVal maxStudRailDistance As Double)
    ''' <summary>
    ''' Same as the first overload, plus an arrangement name.
    ''' </summary>
    Sub Init(ByVal position As HDBPosition, ByVal arrangementName As String, ByVal studrailLength As Double, ByVal maxDiagonalsCount As Integer _
             , ByVal maxStudRailDistance As Double)
    ''' <summary>
    ''' User defined Arrangement
    ''' </summary>
    Sub Init(ByVal position As HDBPosition, ByVal fixedCount As Integer, ByVal studrailLength As Double, ByVal maxDiagonalsCount As Integer _
             , ByVal maxStudRailDistance As Double)


    Sub CreatePositions(ByVal listOfStudrailPositions As List(Of IStudrailPositions))
    ''' <summary>
    ''' Adds steel shear head properties, mirroring the two CreateCorridors variants.
    ''' </summary>
    Sub CreatePositions(ByVal listOfStudrailPositions As List(Of IStudrailPositions), ByVal steelShearHead As ISSHProperties)


End Interface
