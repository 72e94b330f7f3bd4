Public Interface ISpecificPrintingFactory

    ''' <summary>
    ''' printingOptions is passed ByRef, so an implementation may replace the caller's options
    ''' object.
    ''' </summary>
    Function GetSpecificPrinting(ByRef printingOptions As HDB.Contracts.IPrintOption,
                           ByVal pos As HDB.Project.HDBPosition,
                           ByVal serviceContainer As HDB.Contracts.IApplicationService) As ISpecificPrinting

End Interface
