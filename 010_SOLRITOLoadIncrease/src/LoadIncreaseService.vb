' Picks the active load-increase provider for the current model and keeps it attached to the view
' controller. When loading finishes, the service gets the controller, registers itself as a view
' and builds the provider pool. Changes to the model, design code, unit case or any InnerOptions
' property re-run the choice. The choice asks the pool for a provider keyed by unit case, design
' code and perimeter option, refreshes it and swaps it in.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Common

Public Class LoadIncreaseService
    Implements ILoadIncreaseService
    Implements IView


#Region "Constructors"
    Public Sub New()

    End Sub


#End Region


#Region "Properties"
    Public ReadOnly Property Name As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

    Public ReadOnly Property LoadIncreaseProvider As ILoadIncreaseProvider Implements ILoadIncreaseService.LoadIncreaseProvider
        Get
            Return currentLoadIncreaseProvider
        End Get

    End Property
#Region "Private Properties"
    ''' <summary>
    ''' Assigning the same instance does nothing and raises no change. Otherwise the old provider is
    ''' detached and disabled before the new one is attached and enabled, so this service keeps at
    ''' most one provider attached; Nothing just clears it.
    ''' </summary>
    Private WriteOnly Property LoadIncrease_Provider As ILoadIncreaseProvider
        Set(value As ILoadIncreaseProvider)
            If value Is currentLoadIncreaseProvider Then
                Exit Property
            End If
            If currentLoadIncreaseProvider IsNot Nothing Then
                ViewController.Detach(currentLoadIncreaseProvider)
                currentLoadIncreaseProvider.Enabled = False
            End If

            currentLoadIncreaseProvider = value
            If currentLoadIncreaseProvider IsNot Nothing Then
                ViewController.Attach(currentLoadIncreaseProvider)
                currentLoadIncreaseProvider.Enabled = True
            End If
            OnPropertyChanged("LoadIncreaseProvider")
        End Set
    End Property

    ''' <summary>
    ''' Moves this view from the old controller to the new one and, when one is set, reloads
    ''' position from its model; Nothing only detaches.
    ''' </summary>
    Private Property ViewController As IViewController


        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return m_viewController
        End Get
        Set(ByVal value As IViewController)
            If ViewController IsNot Nothing Then
                Me.ViewController.Detach(Me)
            End If
            m_viewController = value

            If ViewController IsNot Nothing Then
                Me.ViewController.Attach(Me)
                position = m_viewController.Model
            End If
        End Set
    End Property


#End Region
#End Region

#Region "Methods"

    ''' <summary>
    ''' The provider is cleared before the controller because the provider setter calls
    ''' ViewController.Detach, which needs the controller still set.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                LoadIncrease_Provider = Nothing
                ViewController = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    ' Visual Basic 添加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' 请勿更改此代码。请将清理代码放入上面的“Dispose(disposing As Boolean)”中。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private m_viewController As IViewController = Nothing
    Protected position As HDBPosition = Nothing

    ''' <summary>
    ''' The sender must also be an IServiceProvider or the cast throws; no provider is chosen here,
    ''' only on a later model change.
    ''' </summary>
    Private Sub OnApplicationServiceLoadFinished(ByVal sender As IApplicationService) Implements SOLRITO.Contracts.IService.OnApplicationServiceLoadFinished
        Me.ViewController = CType(sender, IServiceProvider).GetService(Of IViewController)()
        Me.m_providerPool = New LoadIncreaseProviderPool(sender)
    End Sub

    Public Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements IView.ModelPropertyChanged
        ' An IModel change reloads position first, since the selection reads it.
        Select Case e.PropertyName
            Case "IModel"
                position = m_viewController.Model
                Me.SetCurrentLoadIncreaseProvider()
            Case "Common.DesignCode", "Common.UnitCase"
                Me.SetCurrentLoadIncreaseProvider()
            Case Else
                If e.PropertyName.Contains("InnerOptions") Then
                    Me.SetCurrentLoadIncreaseProvider()
                End If
        End Select

    End Sub
    ''' <summary>
    ''' With no perimeter option the provider is cleared. Otherwise the first allowed option equal
    ''' to InnerOptions picks the provider, which is refreshed before it becomes current; a Nothing
    ''' from the pool clears it, and no match leaves the current provider unchanged.
    ''' </summary>
    Private Sub SetCurrentLoadIncreaseProvider()
        Dim OptionInnerPerimeter As IPerimeterOption = position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()
        Dim LoadIncreaseProvider As ILoadIncreaseProvider = Nothing
        If OptionInnerPerimeter Is Nothing Then
            LoadIncrease_Provider = Nothing
            Exit Sub
        End If
        For i As Integer = 0 To OptionInnerPerimeter.AllowInnerPerimeterOptions.Count - 1
            If OptionInnerPerimeter.InnerOptions = CInt(OptionInnerPerimeter.AllowInnerPerimeterOptions(i)) Then

                LoadIncreaseProvider = m_providerPool.GetLoadIncreaseProvider(position.Common.UnitCase.ToString(), position.Common.DesignCode, OptionInnerPerimeter.AllowInnerPerimeterOptions(i).ToString())
                If LoadIncreaseProvider IsNot Nothing Then
                    CType(LoadIncreaseProvider, IRefresh).Refresh()
                End If
                LoadIncrease_Provider = LoadIncreaseProvider
                Return
            End If
        Next
    End Sub

#End Region

#Region "OnEventHandler"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

#Region "Var"


    ''' <summary>
    ''' Written only through LoadIncrease_Provider, so attaching and enabling stay paired.
    ''' </summary>
    Private currentLoadIncreaseProvider As LoadIncreaseBase = Nothing 'Current User Control
    Dim m_providerPool As LoadIncreaseProviderPool 'Component Factory Pool
    Private disposedValue As Boolean = False ' 检测冗余的调用
#End Region
End Class
