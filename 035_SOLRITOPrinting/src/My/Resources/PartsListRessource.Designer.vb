Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Class PartsListRessource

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
                    resourceMan = New Global.System.Resources.ResourceManager("SOLRITO.Printing.PartsListRessource", GetType(PartsListRessource).Assembly)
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
        '''  Looks up a localized string similar to Comb. per
        '''</summary>
        Friend Shared ReadOnly Property CombPer() As String
            Get
                Return ResourceManager.GetString("CombPer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono HDB parts list
        '''</summary>
        Friend Shared ReadOnly Property DalnonoHDBPartsList() As String
            Get
                Return ResourceManager.GetString("DalnonoHDBPartsList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono HDB parts list, composition
        '''</summary>
        Friend Shared ReadOnly Property DalnonoHDBPartsListComposition() As String
            Get
                Return ResourceManager.GetString("DalnonoHDBPartsListComposition", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Description
        '''</summary>
        Friend Shared ReadOnly Property Description() As String
            Get
                Return ResourceManager.GetString("Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Location
        '''</summary>
        Friend Shared ReadOnly Property Location() As String
            Get
                Return ResourceManager.GetString("Location", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No.
        '''</summary>
        Friend Shared ReadOnly Property No() As String
            Get
                Return ResourceManager.GetString("No", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No. comp.
        '''</summary>
        Friend Shared ReadOnly Property NoComp() As String
            Get
                Return ResourceManager.GetString("NoComp", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parts list
        '''</summary>
        Friend Shared ReadOnly Property PartsList() As String
            Get
                Return ResourceManager.GetString("PartsList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total
        '''</summary>
        Friend Shared ReadOnly Property Total() As String
            Get
                Return ResourceManager.GetString("Total", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
