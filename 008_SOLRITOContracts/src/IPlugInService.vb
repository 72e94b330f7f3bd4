' A service exposes its plug-ins as a list of proxies, each with an Id, a Name, an Image and the
' IPlugIn.
Imports System.Drawing
Imports SellaVia.Common

Public Interface IPlugInService
    Inherits IService

    ReadOnly Property List As List(Of IPlugInProxy)

End Interface

Public Interface IPlugInProxy
    ReadOnly Property PlugIn As IPlugIn
    ReadOnly Property Id As String
    ReadOnly Property Name As String
    ReadOnly Property Image As Image

End Interface
