Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project

''' <summary>
''' Base of the load increase providers. A provider reads the current position from the view
''' controller and, once the service has attached and enabled it, recalculates β on the model's
''' changes. β is kept as LoadIncrease and written to the static load as a percentage.
''' </summary>
Public MustInherit Class LoadIncreaseBase
    Implements ILoadIncreaseProvider

    ''' <summary>Changes of eps or less are not taken over and not announced.</summary>
    Protected eps As Double = 0.0001
    Protected m_BETA As Double
    ''' <summary>β last taken over: 1, no increase (0 %), until a first β is taken over on the current model.</summary>
    Protected m_LoadIncrease As Double = 1.0
    Protected position As HDBPosition
    Protected viewController As IViewController
    Protected calculationService As ICalculationService

    Public Sub New(ByVal applicationService As IApplicationService)
        viewController = applicationService.GetService(Of IViewController)()
        calculationService = applicationService.GetService(Of ICalculationService)()
        position = viewController.Model
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>Set by the service: only the current provider follows the model's changes.</summary>
    Public Property Enabled As Boolean

    Public ReadOnly Property LoadIncrease As Double Implements ILoadIncreaseProvider.LoadIncrease
        Get
            Return m_LoadIncrease
        End Get
    End Property

    ''' <summary>β as an increase in percent: 1.1 gives 10.</summary>
    Public ReadOnly Property LoadIncreasePercent As Double Implements ILoadIncreaseProvider.LoadIncreasePercent
        Get
            Return (m_LoadIncrease - 1.0) * 100.0
        End Get
    End Property

    ''' <summary>
    ''' Takes β over and writes it to the static load as LoadIncreasePercent, which the
    ''' calculation reads. Providers whose factor has another meaning override this.
    ''' </summary>
    Protected Overridable WriteOnly Property Beta As Double
        Set(value As Double)
            If Math.Abs(m_LoadIncrease - value) > eps Then
                m_LoadIncrease = value
                OnPropertyChanged("LoadIncrease")
            End If
            position.Loads.StaticLoad.LoadIncreasePercent = LoadIncreasePercent
        End Set
    End Property

    Protected MustOverride Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    Private Sub IView_ModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements SellaVia.Common.IView.ModelPropertyChanged
        If Enabled Then ModelPropertyChanged(sender, e)
    End Sub

    ''' <summary>Recalculates from the current model, as after a change of the model, which has no β taken over yet.</summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        m_LoadIncrease = 1.0
        ModelPropertyChanged(viewController, New PropertyChangedEventArgs("IModel"))
    End Sub

    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class

''' <summary>
''' Base of the providers after DAfStb booklet 525: the eccentricity and the governing column
''' length of LoadIncreaseVockeBook525Base, as m_E and m_lc in metres.
''' </summary>
Public MustInherit Class LoadIncreaseBook525
    Inherits LoadIncreaseVockeBook525Base
    Implements ILoadIncreaseBook525

    Public Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub

    Protected ReadOnly Property m_E As Double
        Get
            Return _eccentricity
        End Get
    End Property

    Protected ReadOnly Property m_lc As Double
        Get
            Return _bucklingLength
        End Get
    End Property

    Protected Overrides Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "IModel"
                Me.position = viewController.Model
                Cal_Value()
            Case "StaticLoad.Mx", "StaticLoad.My", "StaticLoad.IsMoment", "StaticLoad.eOutOfCenter", "StaticLoad.VEd", "Column.b", "Column.a", "Common.DesignCode", "Common.UnitCase"
                Cal_Value()
        End Select
    End Sub

End Class
