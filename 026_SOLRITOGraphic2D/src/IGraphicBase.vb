''' <summary>
''' This is the shared base of IGraphic and IGraphicHDBS. Each of them adds only an Init
''' overload.
''' </summary>
Public Interface IGraphicBase
    Sub InitPrinting(ByVal specification As String)
    ''' <summary>
    ''' Changes within the graphic or the output data should be invalidated after call of this method.
    ''' </summary>
    ''' <param name="changedProperty">Name of the modified graphic property.</param>
    Sub Modify(ByVal changedProperty As String)
End Interface
