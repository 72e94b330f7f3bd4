Imports System.Windows

''' <summary>
''' Base of the program's dependency objects; Register and RegisterReadOnly declare a dependency
''' property of type T on TOwner with its default value and change callback.
''' </summary>
Public MustInherit Class AHDBObject
    Inherits DependencyObject

    Public Shared Function Register(Of T, TOwner)(name As String, defaultValue As T, callback As PropertyChangedCallback) As DependencyProperty
        Return DependencyProperty.Register(name, GetType(T), GetType(TOwner), New PropertyMetadata(defaultValue, callback))
    End Function

    Public Shared Function RegisterReadOnly(Of T, TOwner)(name As String, defaultValue As T, callback As PropertyChangedCallback) As DependencyPropertyKey
        Return DependencyProperty.RegisterReadOnly(name, GetType(T), GetType(TOwner), New PropertyMetadata(defaultValue, callback))
    End Function

    Protected Shared Function GetValue(Of T)(d As DependencyObject, dp As DependencyProperty) As T
        Return CType(d.GetValue(dp), T)
    End Function

    ''' <summary>
    ''' Where the runtime only stores the value, takes no Nothing and tells no one of the change
    ''' (WindowsBase of Mono), Nothing clears the value back to its default and the change is passed
    ''' to the owner's OnPropertyChanged here, as WPF does.
    ''' </summary>
    Protected Shared Sub SetValue(d As DependencyObject, dp As DependencyProperty, value As Object)
        If s_runtimeNotifies Then
            d.SetValue(dp, value)
            Return
        End If
        Dim oldValue As Object = d.GetValue(dp)
        If value Is Nothing Then d.ClearValue(dp) Else d.SetValue(dp, value)
        Dim newValue As Object = d.GetValue(dp)
        If TypeOf d Is AHDBObject AndAlso Not Object.Equals(oldValue, newValue) Then
            DirectCast(d, AHDBObject).OnPropertyChanged(New DependencyPropertyChangedEventArgs(dp, oldValue, newValue))
        End If
    End Sub

    Private Shared ReadOnly s_runtimeNotifies As Boolean = RuntimeNotifies()

    Private Shared Function RuntimeNotifies() As Boolean
        Dim probe As New ChangeProbe()
        probe.SetValue(ChangeProbe.ValueProperty, True)
        Return probe.Notified
    End Function

    Private Class ChangeProbe
        Inherits DependencyObject

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Boolean), GetType(ChangeProbe), New PropertyMetadata(False))

        Public Notified As Boolean

        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            Notified = True
            MyBase.OnPropertyChanged(e)
        End Sub
    End Class

    ''' <summary>
    ''' Change callback of the registered properties; the owner's OnPropertyChanged override
    ''' receives every change itself, so nothing more is done here.
    ''' </summary>
    Protected Overloads Shared Sub OnPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    End Sub

End Class
