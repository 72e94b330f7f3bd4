' Returns a new strategy instance on each call, each built on the given service container. Three
' methods return the SOLRITO strategy interface and one returns the HDB-S interface.
Imports SOLRITO.Contracts

Public Class StudrailPositionsStrategieFactory
  Implements IStudrailPositionsStrategieFactory

  ''' <summary>
  ''' Positioniert Kopfbolzen oberhalb des Stahlschubprofil
  ''' </summary>
  Public Function CreateDefaultStudrailPositionsStrategy(serviceContainer As IApplicationService) As IStudrailPositionsStrategySOLRITO Implements IStudrailPositionsStrategieFactory.CreateDefaultStudrailPositionsStrategy
    Return New DefaultStudrailPositionsStrategyHDB(serviceContainer)
  End Function

  ''' <summary>
  ''' Positioniert Kopfbolzen oberhalb des Stahlschubprofil
  ''' </summary>
  Public Function CreateManualStudrailPositionsStrategy(serviceContainer As IApplicationService) As IStudrailPositionsStrategySOLRITO Implements IStudrailPositionsStrategieFactory.CreateManualStudrailPositionsStrategy
    ' The manual and user-arrangement strategies take the same container as the default
    ' strategies, so callers can switch between them freely.
    Return New ManuelStudrailPositionsStrategy(serviceContainer)
  End Function

  Public Function CreateUserArrangementStudrailPositionsStrategy(serviceContainer As IApplicationService) As IStudrailPositionsStrategySOLRITO Implements IStudrailPositionsStrategieFactory.CreateUserArrangementStudrailPositionsStrategy
    Return New UserArrangementStudrailPositionsStrategy(serviceContainer)
  End Function

  ''' <summary>
  ''' The instance is returned unconfigured; callers run CreatePositions on it before AddPositions.
  ''' </summary>
  Public Function CreateDefaultStudrailPositionsStrategyHDBS(serviceContainer As IApplicationService) As IStudrailPositionsStrategyHDBS Implements IStudrailPositionsStrategieFactory.CreateDefaultStudrailPositionsStrategyHDBS
    Return New DefaultStudrailPositionsStrategyHDBS(serviceContainer)
  End Function
End Class
