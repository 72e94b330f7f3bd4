Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource module for the project's own strings and images. The strings
    '''  come from Resources.resx; the images are embedded files under Images/.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SOLRITO.Printing.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CheckDeliverability() As String
            Get
                Return ResourceManager.GetString("CheckDeliverability", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotSuccessful() As String
            Get
                Return ResourceManager.GetString("NotSuccessful", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dalnono_Logo() As Global.System.Drawing.Bitmap
            Get
                Return Image("Dalnono_Logo.png")
            End Get
        End Property

        Friend ReadOnly Property RAL_6582() As Global.System.Drawing.Bitmap
            Get
                Return Image("RAL_6582.png")
            End Get
        End Property

        Friend ReadOnly Property UZ_HDB264_300() As Global.System.Drawing.Bitmap
            Get
                Return Image("UZ_HDB264_300.png")
            End Get
        End Property

        Friend ReadOnly Property UZ_HDB_300() As Global.System.Drawing.Bitmap
            Get
                Return Image("UZ_HDB_300.png")
            End Get
        End Property

        Private Function Image(name As String) As Global.System.Drawing.Bitmap
            Return New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("SOLRITO.Printing.Images." & name))
        End Function

    End Module

End Namespace
