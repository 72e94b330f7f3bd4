' Factory contract that builds studrail position strategies from an application service container,
' with one method per variant.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS

Public Interface IStudrailPositionsStrategieFactory

    Function CreateDefaultStudrailPositionsStrategy(ByVal serviceContainer As IApplicationService) As IStudrailPositionsStrategySOLRITO
    Function CreateManualStudrailPositionsStrategy(ByVal serviceContainer As IApplicationService) As IStudrailPositionsStrategySOLRITO
    Function CreateUserArrangementStudrailPositionsStrategy(ByVal serviceContainer As IApplicationService) As IStudrailPositionsStrategySOLRITO
    ''' <summary>
    ''' This is the only method here that returns the HDBS strategy contract; the other three return
    ''' the SOLRITO one.
    ''' </summary>
    Function CreateDefaultStudrailPositionsStrategyHDBS(ByVal serviceContainer As IApplicationService) As IStudrailPositionsStrategyHDBS

End Interface
