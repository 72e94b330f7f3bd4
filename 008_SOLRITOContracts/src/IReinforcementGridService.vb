''' <summary>
''' Service exposing grid options and results, separate 2D and 3D visibility flags and an options
''' dialog; the TransparencyValueChanged event and OnTransparencyValueChanged both carry an Integer
''' alpha.
''' </summary>
Public Interface IReinforcementGridService
    Inherits IService
    Inherits System.ComponentModel.INotifyPropertyChanged

    Sub ShowReinforcementGridOptionsDialog()
    ReadOnly Property ReinforcementGridOptions As IReinforcementGridOptions
    ReadOnly Property ReinforcementGridResults As IReinforcementGridResults

    Property Reinforcement2DVisble As Boolean

    Property Reinforcement3DVisble As Boolean

    Event TransparencyValueChanged(sender As Object, alpha As Integer)

    Sub OnTransparencyValueChanged(alpha As Integer)

End Interface
