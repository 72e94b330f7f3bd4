Imports System.ComponentModel
Imports ASFrame.Bindings.Storage
Imports SellaVia.ViewGraphic

Namespace Global.SellaVia.ViewGraphic

    ''' <summary>
    ''' A picture of aggregated view objects whose members follow other objects through one-way
    ''' bindings (m_bindings) and that reports its own changed properties. The service provider
    ''' given at construction (the application's container, or a graphic provider holding it as
    ''' its IApplicationService) is kept for the derived pictures' lookups; ServiceContainer is the
    ''' application's container. Disposing the picture, as the Clear of its parent picture does,
    ''' detaches its bindings.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class AbstractBindingPartPicture
        Inherits vp_PartPicture
        Implements INotifyPropertyChanged

        <NonSerialized()>
        Protected ReadOnly m_bindings As New BindingCollection

        <NonSerialized()>
        Protected m_serviceProvider As IServiceProvider

        <NonSerialized()>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub New(ByVal viewport As vp_Viewport)
            MyBase.New(viewport)
        End Sub

        Protected Sub New(ByVal viewport As vp_Viewport, ByVal serviceProvider As IServiceProvider)
            MyBase.New(viewport)
            m_serviceProvider = serviceProvider
        End Sub

        Public ReadOnly Property ServiceContainer As SOLRITO.Contracts.IApplicationService
            Get
                If TypeOf m_serviceProvider Is SOLRITO.Contracts.IApplicationService OrElse m_serviceProvider Is Nothing Then
                    Return DirectCast(m_serviceProvider, SOLRITO.Contracts.IApplicationService)
                End If
                Return DirectCast(m_serviceProvider.GetService(GetType(SOLRITO.Contracts.IApplicationService)), SOLRITO.Contracts.IApplicationService)
            End Get
        End Property

        Protected ReadOnly Property Bindings As BindingCollection
            Get
                Return m_bindings
            End Get
        End Property

        Protected Sub firePropertyChangedEvent(ByVal args As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, args)
        End Sub

        Public Overrides Sub FreeObject()
            m_bindings.Clear()
            MyBase.FreeObject()
        End Sub

    End Class

End Namespace
