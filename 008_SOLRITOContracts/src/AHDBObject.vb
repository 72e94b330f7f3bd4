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

    Protected Shared Sub SetValue(d As DependencyObject, dp As DependencyProperty, value As Object)
        d.SetValue(dp, value)
    End Sub

    ''' <summary>
    ''' Change callback of the registered properties; the owner's OnPropertyChanged override
    ''' receives every change itself, so nothing more is done here.
    ''' </summary>
    Protected Overloads Shared Sub OnPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    End Sub

End Class
