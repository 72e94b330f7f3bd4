' Service contract for the optional PLUS settings. It has a password lock, a writable Enabled
' switch and read-only option values for consumers to query. Property changes are raised through
' INotifyPropertyChanged.
Imports System.ComponentModel
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Common


Public Interface IPlusService
    Inherits IService
    Inherits INotifyPropertyChanged

    ''' <summary>
    ''' Enabled is the only writable property here; the option values below can only be read through
    ''' this contract.
    ''' </summary>
    Property Enabled As Boolean

    ReadOnly Property IsUnlock As Boolean

    ''' <summary>
    ''' PLUS is in use: unlocked and Enabled. A change of Enabled is announced under this name.
    ''' </summary>
    ReadOnly Property IsActive As Boolean

    ''' <summary>
    ''' WillUnlock and CheckPasswort both take the same password string and report the outcome as a
    ''' Boolean.
    ''' </summary>
    Function WillUnlock(passwort As String) As Boolean

    Function CheckPasswort(passwort As String) As Boolean

    Sub DoLock()


    Sub ShowOptionsDialogWindow()

    ReadOnly Property IsErrorAsWarning As Boolean

    ReadOnly Property IsAllAvailableDesignCodes As Boolean

    ReadOnly Property IsMaxls_n_x_dmManual As Boolean

    ReadOnly Property Maxls_n_x_dmManual As Double

    ReadOnly Property Allow_FDBII As Boolean

    ReadOnly Property UseBottomPlateWithBETA_red As Boolean

    ''' <summary>
    ''' SIA262 options are grouped in their own object instead of flat properties like the others.
    ''' </summary>
    ReadOnly Property SIA262Option As ISIA262PlusOption

    ReadOnly Property AnchordistanceForPrefabricatedSlabAccordingToApproval As Boolean

    ReadOnly Property MinimumBarlengthAccordingToTechnicalArticle As Boolean

    ReadOnly Property IgnoreOpeningsForHDBZ As Boolean

    ''' <summary>
    ''' This Integer is a separate property from the IgnoreOpeningsForHDBZ flag, so callers read
    ''' both.
    ''' </summary>
    ReadOnly Property IgnoreOpeningsForHDBZupToRow As Integer


End Interface
