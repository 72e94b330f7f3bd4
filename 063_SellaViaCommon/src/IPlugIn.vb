''' <summary>
''' Activate hands the plug-in a service provider; DeActivate takes nothing.
''' </summary>
Public Interface IPlugIn
    Sub Activate(ByVal services As IServiceProvider)
    Sub DeActivate()
End Interface
