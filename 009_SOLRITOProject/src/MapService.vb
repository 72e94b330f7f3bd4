Imports SOLRITO.Contracts

''' <summary>
''' Keeps values by key for the time of the program: setValues takes the entries of a
''' dictionary, getValues puts the kept ones into another.
''' </summary>
Public Class MapService
    Implements IService, IMap

    Private ReadOnly m_values As New Hashtable

    Public Sub getValues(ByRef dictionary As IDictionary) Implements IMap.getValues
        For Each entry As DictionaryEntry In m_values
            dictionary(entry.Key) = entry.Value
        Next
    End Sub

    Public Sub setValues(ByVal dictionary As IDictionary) Implements IMap.setValues
        For Each entry As DictionaryEntry In dictionary
            m_values(entry.Key) = entry.Value
        Next
    End Sub

    Private Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_values.Clear()
    End Sub

End Class
