Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SOLRITO.Graphic2D.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to installation from below
        ''' </summary>
        Friend ReadOnly Property BottomUpInstallation() As String
            Get
                Return ResourceManager.GetString("BottomUpInstallation", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to installation from above
        ''' </summary>
        Friend ReadOnly Property TopDownInstallation() As String
            Get
                Return ResourceManager.GetString("TopDownInstallation", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Distance between column and first installation row:
        ''' </summary>
        Friend ReadOnly Property DistanceBetweenColumnAndFirstInstallationRow() As String
            Get
                Return ResourceManager.GetString("DistanceBetweenColumnAndFirstInstallationRow", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Distance between installation rows:
        ''' </summary>
        Friend ReadOnly Property DistanceBetweenInstallationRows() As String
            Get
                Return ResourceManager.GetString("DistanceBetweenInstallationRows", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Inclined bars not shown
        ''' </summary>
        Friend ReadOnly Property InclinedBarsNotShown() As String
            Get
                Return ResourceManager.GetString("InclinedBarsNotShown", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Recommended width of installation rows:
        ''' </summary>
        Friend ReadOnly Property RecommendedWidthOfInstallationRows10Cm() As String
            Get
                Return ResourceManager.GetString("RecommendedWidthOfInstallationRows10Cm", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Remove
        ''' </summary>
        Friend ReadOnly Property Remove() As String
            Get
                Return ResourceManager.GetString("Remove", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Structural drawing of the HDB-Z arrangement
        ''' </summary>
        Friend ReadOnly Property StructuralDrawingHDBZArrangement() As String
            Get
                Return ResourceManager.GetString("StructuralDrawingHDBZArrangement", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Structural drawing of the installation rows
        ''' </summary>
        Friend ReadOnly Property StructuralDrawingInstallationRows() As String
            Get
                Return ResourceManager.GetString("StructuralDrawingInstallationRows", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Would you like to delete the marked stud rail?
        ''' </summary>
        Friend ReadOnly Property WouldYouLikeToDeleteTheMarkedStudrail() As String
            Get
                Return ResourceManager.GetString("WouldYouLikeToDeleteTheMarkedStudrail", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
