Imports SellaVia.Common
Imports Xunit

' Lookup of services in the registry behind IApplicationServices, and the typed commands.
Public Class ServiceRegistryTests

    ''' <summary>
    ''' Both Docking and OtherDocking implement this interface, so a lookup by it has two
    ''' candidates.
    ''' </summary>
    Private Interface IDockingLike
        Inherits IService
    End Interface

    ''' <summary>
    ''' This interface also inherits IView, so a lookup by that base interface can find the
    ''' registered service.
    ''' </summary>
    Private Interface IViewServiceLike
        Inherits IService, IView
    End Interface

    Private Class Docking
        Implements IDockingLike
    End Class

    Private Class OtherDocking
        Implements IDockingLike
    End Class

    Private Class ViewService
        Implements IViewServiceLike
        ''' <summary>
        ''' The handler is empty because the class only has to satisfy IView.
        ''' </summary>
        Public Sub ModelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements IView.ModelPropertyChanged
        End Sub
    End Class

    <Fact>
    Public Sub AddedServiceIsFoundByItsInterfaceAndItsBaseInterface()
        ' The registry is used through IApplicationServices, the interface the program looks
        ' services up through.
        Dim registry As IApplicationServices = New ServiceRegistry()
        Dim view As New ViewService()
        registry.AddService(New Docking())
        registry.AddService(view)

        Assert.Same(view, registry.GetService(GetType(IViewServiceLike)))
        Assert.Same(view, registry.GetService(GetType(IView)))
        Assert.IsType(Of Docking)(registry.GetService(GetType(IDockingLike)))
        ' A type that no registered service provides gives Nothing, not an exception.
        Assert.Null(registry.GetService(GetType(IController)))
    End Sub

    <Fact>
    Public Sub LaterServiceWinsForASharedTypeAndReAddingMovesAServiceToTheEnd()
        Dim registry As New ServiceRegistry()
        Dim first As New Docking()
        Dim second As New OtherDocking()
        registry.AddService(first)
        registry.AddService(second)

        ' When two services share a type, the one added later is returned. A lookup by the
        ' concrete class Docking still finds the first.
        Assert.Same(second, registry.GetService(GetType(IDockingLike)))
        Assert.Same(first, registry.GetService(GetType(Docking)))

        ' Adding first again makes it the latest: the lookup now returns it, and Services lists it
        ' once, after second.
        registry.AddService(first)
        Assert.Same(first, registry.GetService(GetType(IDockingLike)))
        Assert.Equal(New IService() {second, first}, registry.Services)
    End Sub

    Private Class NameCommand
        Inherits AbstractCommand(Of String)
        Public Executed As String
        Public Overrides Function CanExecute(parameter As String) As Boolean
            ' Nothing is refused here; a parameter of the wrong type never reaches this method.
            Return parameter IsNot Nothing
        End Function
        Public Overrides Sub Execute(parameter As String)
            Executed = parameter
        End Sub
    End Class

    <Fact>
    Public Sub TypedCommandRefusesAParameterOfAnotherType()
        Dim command As New NameCommand()
        Dim asCommand As ICommand = command

        ' Through the untyped ICommand, an Integer gives False from CanExecute but
        ' ArgumentException from Execute, so Executed stays Nothing until a String is passed.
        Assert.False(asCommand.CanExecute(42))
        Assert.Throws(Of ArgumentException)(Sub() asCommand.Execute(42))
        Assert.True(asCommand.CanExecute("INPUT"))
        asCommand.Execute("INPUT")
        Assert.Equal("INPUT", command.Executed)
    End Sub

End Class
