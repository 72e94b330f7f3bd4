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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SOLRITO.Calculation.Kernel.Resources", GetType(Resources).Assembly)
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
        '''   Looks up a localized string similar to Attention.
        ''' </summary>
        Friend ReadOnly Property ATTENTION() As String
            Get
                Return ResourceManager.GetString("ATTENTION", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Accept?.
        ''' </summary>
        Friend ReadOnly Property Accept() As String
            Get
                Return ResourceManager.GetString("Accept", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to is too big for the selected column..
        ''' </summary>
        Friend ReadOnly Property IsTooBigForTheSelectedColumn() As String
            Get
                Return ResourceManager.GetString("IsTooBigForTheSelectedColumn", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to exceeds the possible maximal corresponding delta alpha of.
        ''' </summary>
        Friend ReadOnly Property ExceedsThePossibleMaximalCorrespondingDelt() As String
            Get
                Return ResourceManager.GetString("ExceedsThePossibleMaximalCorrespondingDelt", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to is lower than the possible maximal corresponding delta alpha of.
        ''' </summary>
        Friend ReadOnly Property IsLowerThanThePossibleMaximalCorresponding() As String
            Get
                Return ResourceManager.GetString("IsLowerThanThePossibleMaximalCorresponding", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Checking.
        ''' </summary>
        Friend ReadOnly Property Checking() As String
            Get
                Return ResourceManager.GetString("Checking", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Is the number of combinations meant to be so big?.
        ''' </summary>
        Friend ReadOnly Property IsTheNumberOfCombinationsMeantToBeSoBig() As String
            Get
                Return ResourceManager.GetString("IsTheNumberOfCombinationsMeantToBeSoBig", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to No valid combination number selected or the number of elements is not valid..
        ''' </summary>
        Friend ReadOnly Property NoValidCombinationNumberSelectedOrTheNumbe() As String
            Get
                Return ResourceManager.GetString("NoValidCombinationNumberSelectedOrTheNumbe", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to Select a new combination number or a new number of elements..
        ''' </summary>
        Friend ReadOnly Property SelectANewCombinationNumberOrANewNumberOfE() As String
            Get
                Return ResourceManager.GetString("SelectANewCombinationNumberOrANewNumberOfE", resourceCulture)
            End Get
        End Property

        ''' <summary>
        '''   Looks up a localized string similar to When using a steel shear head, split perimeter sections are not allowed..
        ''' </summary>
        Friend ReadOnly Property WhenUsingSteelshearheadSplitPerimeterSectionsAreNotAllowed() As String
            Get
                Return ResourceManager.GetString("WhenUsingSteelshearheadSplitPerimeterSectionsAreNotAllowed", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
