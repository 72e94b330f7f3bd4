''' <summary>
''' Upper and lower layers, each a list of bar lists.
''' </summary>
Public Interface IReinforcementGridResults
    Property UpperReinforcementLayer As IList(Of IList(Of IReinforcementBar))
    Property LowerReinforcementLayer As IList(Of IList(Of IReinforcementBar))
End Interface
