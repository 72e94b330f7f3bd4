Imports System.ComponentModel
Imports SOLRITO.Contracts

''' <summary>
''' The program's IPerimeterService: holds the perimeters (u0, ucrit, ua, ...) that the calculations
''' build, and hands out the perimeter calculation that fits the current design code and product.
''' </summary>
<Service>
Public Class PerimeterService
    Implements IPerimeterService, IRefresh

    Private ReadOnly m_PerimeterList As New List(Of IPerimeter)
    Private ReadOnly m_Factory As New PerimeterCalculationFactory
    Private m_serviceContainer As IApplicationService

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public ReadOnly Property PerimeterList As List(Of IPerimeter) Implements IPerimeterService.PerimeterList
        Get
            Return m_PerimeterList
        End Get
    End Property

    ''' <summary>
    ''' Asked of the factory on every read, so it follows the calculation strategy of the moment;
    ''' Nothing before the services are loaded or while no calculation runs.
    ''' </summary>
    Public ReadOnly Property PerimeterCalculation As IPerimeterCalculation Implements IPerimeterService.PerimeterCalculation
        Get
            If m_serviceContainer Is Nothing Then Return Nothing
            Return m_Factory.GetPerimeterCalculation(m_serviceContainer)
        End Get
    End Property

    ''' <summary>The first perimeter with this id; Nothing when there is none.</summary>
    Default Public ReadOnly Property Item(id As String) As IPerimeter Implements IPerimeterService.Item
        Get
            Return m_PerimeterList.FirstOrDefault(Function(p) p.ID = id)
        End Get
    End Property

    Public Sub Clear() Implements IPerimeterService.Clear
        m_PerimeterList.Clear()
        OnPropertyChanged("PerimeterList")
    End Sub

    Public Sub Refresh() Implements IRefresh.Refresh
        OnPropertyChanged("PerimeterList")
    End Sub

    Public Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
        m_serviceContainer = sender
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_PerimeterList.Clear()
    End Sub

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
