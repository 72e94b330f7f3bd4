Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Class OrderListRessource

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
                    resourceMan = New Global.System.Resources.ResourceManager("SOLRITO.Printing.OrderListRessource", GetType(OrderListRessource).Assembly)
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
        '''  Looks up a localized string similar to Accessories
        '''</summary>
        Friend Shared ReadOnly Property Accessories() As String
            Get
                Return ResourceManager.GetString("Accessories", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Combination HDB / Europilz
        '''</summary>
        Friend Shared ReadOnly Property CombinationHDBEuropilz() As String
            Get
                Return ResourceManager.GetString("CombinationHDBEuropilz", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Company
        '''</summary>
        Friend Shared ReadOnly Property Company() As String
            Get
                Return ResourceManager.GetString("Company", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Count
        '''</summary>
        Friend Shared ReadOnly Property Count() As String
            Get
                Return ResourceManager.GetString("Count", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to cross section
        '''</summary>
        Friend Shared ReadOnly Property CrossSection() As String
            Get
                Return ResourceManager.GetString("CrossSection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Delivery address
        '''</summary>
        Friend Shared ReadOnly Property DeliveryAddress() As String
            Get
                Return ResourceManager.GetString("DeliveryAddress", resourceCulture)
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
        '''  Looks up a localized string similar to Drawing no.
        '''</summary>
        Friend Shared ReadOnly Property DrawingNo() As String
            Get
                Return ResourceManager.GetString("DrawingNo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to HDB order list
        '''</summary>
        Friend Shared ReadOnly Property HALFENHDBOrderList() As String
            Get
                Return ResourceManager.GetString("HALFENHDBOrderList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to HDB shear rail
        '''</summary>
        Friend Shared ReadOnly Property HDBShearRail() As String
            Get
                Return ResourceManager.GetString("HDBShearRail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to List no.
        '''</summary>
        Friend Shared ReadOnly Property ListNo() As String
            Get
                Return ResourceManager.GetString("ListNo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Order list
        '''</summary>
        Friend Shared ReadOnly Property OrderList() As String
            Get
                Return ResourceManager.GetString("OrderList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Person in charge
        '''</summary>
        Friend Shared ReadOnly Property PersonInCharge() As String
            Get
                Return ResourceManager.GetString("PersonInCharge", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Phone no.
        '''</summary>
        Friend Shared ReadOnly Property PhoneNo() As String
            Get
                Return ResourceManager.GetString("PhoneNo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Pos.
        '''</summary>
        Friend Shared ReadOnly Property Pos() As String
            Get
                Return ResourceManager.GetString("Pos", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Postal code
        '''</summary>
        Friend Shared ReadOnly Property PostalCode() As String
            Get
                Return ResourceManager.GetString("PostalCode", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to RISS stud rail
        '''</summary>
        Friend Shared ReadOnly Property RISSStudRail() As String
            Get
                Return ResourceManager.GetString("RISSStudRail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Street
        '''</summary>
        Friend Shared ReadOnly Property Street() As String
            Get
                Return ResourceManager.GetString("Street", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Stud layout
        '''</summary>
        Friend Shared ReadOnly Property StudLayout() As String
            Get
                Return ResourceManager.GetString("StudLayout", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Telefax no.
        '''</summary>
        Friend Shared ReadOnly Property TelefaxNo() As String
            Get
                Return ResourceManager.GetString("TelefaxNo", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
