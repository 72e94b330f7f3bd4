Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Class DrawingRessource

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SOLRITO.Printing.DrawingRessource", GetType(DrawingRessource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Laying drawing
        '''</summary>
        Friend Shared ReadOnly Property LayingDrawing() As String
            Get
                Return ResourceManager.GetString("LayingDrawing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Plan
        '''</summary>
        Friend Shared ReadOnly Property Plan() As String
            Get
                Return ResourceManager.GetString("Plan", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Scale
        '''</summary>
        Friend Shared ReadOnly Property Scale() As String
            Get
                Return ResourceManager.GetString("Scale", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Section
        '''</summary>
        Friend Shared ReadOnly Property Section() As String
            Get
                Return ResourceManager.GetString("Section", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
