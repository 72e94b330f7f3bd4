''' <summary>
''' Chooses a printing variant for a position. printingOptions is ByRef, so an implementation may
''' replace the caller's object.
''' </summary>
Public Interface ISpecificPrintingFactory

    Function GetSpecificPrinting(ByRef printingOptions As SOLRITO.Contracts.IPrintOption,
                           ByVal pos As SOLRITO.Project.HDBPosition,
                           ByVal serviceContainer As SOLRITO.Contracts.IApplicationService) As ISpecificPrinting

End Interface
