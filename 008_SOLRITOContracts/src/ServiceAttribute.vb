''' <summary>Marks a class that the application services create and register as a service.</summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=False)>
Public Class ServiceAttribute
    Inherits Attribute
End Class

''' <summary>The service that shows the dialogs asked for by the view controller.</summary>
Public Interface IControlService
    Inherits IService
End Interface
