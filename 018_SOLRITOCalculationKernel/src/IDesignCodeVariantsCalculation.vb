Imports SOLRITO.Contracts

''' <summary>
''' A calculation that runs several variants of one design code (for instance one per allowable
''' steel shear head) and forwards to the selected one.
''' </summary>
Public Interface IDesignCodeVariantsCalculation
    Inherits IDesignCodeCalculation

    Property SelectedVariant As IDesignCodeCalculation

    Property SelectedVariantIndex As Integer

    ReadOnly Property Variants As IList(Of IDesignCodeCalculation)

    Property ServiceContainer As IApplicationService

End Interface
