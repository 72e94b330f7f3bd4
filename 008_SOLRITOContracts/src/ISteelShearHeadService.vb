' Service holding steel shear head property lists: the allowable heads, AN, HN, DN and HSP. It
' also offers lookup by name, Selection and Refresh.
Imports SOLRITO.Contracts.Calculation

Public Interface ISteelShearHeadService
    Inherits IService

    ReadOnly Property AllowableSteelShearHeads() As List(Of ISSHProperties)

    ReadOnly Property AN As List(Of ISSHProperties)

    ReadOnly Property HN As List(Of ISSHProperties)

    ReadOnly Property DN As List(Of ISSHProperties)

    ReadOnly Property HSP As List(Of ISSHProperties_HSP)

    Function Selection() As Boolean

    Function GetSteelShearHead(name As String) As ISSHProperties

    Sub Refresh()
End Interface
