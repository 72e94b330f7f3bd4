Imports SellaVia.Common
Imports System.ComponentModel

''' <summary>
''' Every service is IDisposable on top of SellaVia.Common.IService, so each implementation must
''' provide Dispose.
''' </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IService
    Inherits SellaVia.Common.IService
    Inherits IDisposable

    ''' <summary> For service initialization that requires the initialization of the application services in the ServiceContainer </summary>
    ''' <param name="sender">The running <see cref="IApplicationService">applicationservice</see></param>
    Sub OnApplicationServiceLoadFinished(ByVal sender As IApplicationService)

End Interface
