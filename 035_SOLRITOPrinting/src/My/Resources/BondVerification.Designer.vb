Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Class BondVerification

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
                    resourceMan = New Global.System.Resources.ResourceManager("SOLRITO.Printing.BondVerification", GetType(BondVerification).Assembly)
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
        '''  Looks up a localized string similar to Action effect
        '''</summary>
        Friend Shared ReadOnly Property ActionEffect() As String
            Get
                Return ResourceManager.GetString("ActionEffect", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Angle
        '''</summary>
        Friend Shared ReadOnly Property Angel() As String
            Get
                Return ResourceManager.GetString("Angel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Calculated perimeter
        '''</summary>
        Friend Shared ReadOnly Property CaluclatedPerimeter() As String
            Get
                Return ResourceManager.GetString("CaluclatedPerimeter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Continued
        '''</summary>
        Friend Shared ReadOnly Property Continued() As String
            Get
                Return ResourceManager.GetString("Continued", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Deductible load
        '''</summary>
        Friend Shared ReadOnly Property DeductibleLoad() As String
            Get
                Return ResourceManager.GetString("DeductibleLoad", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Diameter
        '''</summary>
        Friend Shared ReadOnly Property Diameter() As String
            Get
                Return ResourceManager.GetString("Diameter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Distance
        '''</summary>
        Friend Shared ReadOnly Property Distance() As String
            Get
                Return ResourceManager.GetString("Distance", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to HDB, optional lattice girders
        '''</summary>
        Friend Shared ReadOnly Property HDBOptionalLatticeGirders() As String
            Get
                Return ResourceManager.GetString("HDBOptionalLatticeGirders", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to HDB without lattice girders
        '''</summary>
        Friend Shared ReadOnly Property HDBWithoutLatticeGirders() As String
            Get
                Return ResourceManager.GetString("HDBWithoutLatticeGirders", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Indented
        '''</summary>
        Friend Shared ReadOnly Property Indented() As String
            Get
                Return ResourceManager.GetString("Indented", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Internal lever arm z
        '''</summary>
        Friend Shared ReadOnly Property InternalLeverArmZ() As String
            Get
                Return ResourceManager.GetString("InternalLeverArmZ", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Joint forces may
        '''</summary>
        Friend Shared ReadOnly Property JointForcesMay() As String
            Get
                Return ResourceManager.GetString("JointForcesMay", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lattice girders only
        '''</summary>
        Friend Shared ReadOnly Property LatticeGirdersOnly() As String
            Get
                Return ResourceManager.GetString("LatticeGirdersOnly", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load factor increase
        '''</summary>
        Friend Shared ReadOnly Property LoadFactorIncrease() As String
            Get
                Return ResourceManager.GetString("LoadFactorIncrease", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Maximum distance of the lattice girders
        '''</summary>
        Friend Shared ReadOnly Property MaxGTS() As String
            Get
                Return ResourceManager.GetString("MaxGTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Resistance
        '''</summary>
        Friend Shared ReadOnly Property Resistance() As String
            Get
                Return ResourceManager.GetString("Resistance", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Shear truss
        '''</summary>
        Friend Shared ReadOnly Property ShearTruss() As String
            Get
                Return ResourceManager.GetString("ShearTruss", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Smooth
        '''</summary>
        Friend Shared ReadOnly Property Smooth() As String
            Get
                Return ResourceManager.GetString("Smooth", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The bond can not be guaranteed
        '''</summary>
        Friend Shared ReadOnly Property TheBondCanNotBeGuaranteed() As String
            Get
                Return ResourceManager.GetString("TheBondCanNotBeGuaranteed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Truss assembly
        '''</summary>
        Friend Shared ReadOnly Property TrussAssembly() As String
            Get
                Return ResourceManager.GetString("TrussAssembly", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Very smooth
        '''</summary>
        Friend Shared ReadOnly Property VerySmooth() As String
            Get
                Return ResourceManager.GetString("VerySmooth", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to di
        '''</summary>
        Friend Shared ReadOnly Property di() As String
            Get
                Return ResourceManager.GetString("di", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to rough
        '''</summary>
        Friend Shared ReadOnly Property rough() As String
            Get
                Return ResourceManager.GetString("rough", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
