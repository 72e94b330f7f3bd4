Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Project

Namespace ETA

    ''' <summary>
    ''' The ETAD calculation with a seismic load case. The kernel's ETAD calculation is the base
    ''' (static) calculation; when the position's load is flagged DIN 4149, a copy of it with the
    ''' earthquake punching shear force is the seismic calculation. When both need reinforcement and
    ''' pass, both are arranged with the larger reinforcement and length, so they share one
    ''' arrangement. Requests and property changes of the calculations are passed on.
    ''' </summary>
    Public Class ETADCalculation
        Implements IDesignCodeMultipleCalculation, IETADResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis), IRefresh, IAnchorDistanceZoneC

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event Requesting As IRequesting.RequestingEventHandler Implements IRequesting.Requesting

        Private ReadOnly m_StaticCalculation As Kernel.ETADCalculation
        Private m_SeismicCalculation As Kernel.ETADCalculation
        Private ReadOnly m_SetOfCalculations As New List(Of IDesignCodeCalculation)
        Private ReadOnly m_ViewController As IViewController
        Private m_ErrorID As Integer

        Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
            m_StaticCalculation = New Kernel.ETADCalculation(serviceContainer, calculationKernelService)
            AddHandler m_StaticCalculation.Requesting, AddressOf Calculation_Requesting
            AddHandler m_StaticCalculation.PropertyChanged, AddressOf Calculation_PropertyChanged
            m_SetOfCalculations.Add(m_StaticCalculation)
            m_ViewController = serviceContainer.GetService(Of IViewController)()
        End Sub

        Public ReadOnly Property BaseCalculation As IDesignCodeCalculation Implements IDesignCodeMultipleCalculation.BaseCalculation
            Get
                Return m_StaticCalculation
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the last run had no seismic load case.
        ''' </summary>
        Public ReadOnly Property SeismicCalculation As IDesignCodeCalculation
            Get
                Return m_SeismicCalculation
            End Get
        End Property

        Public ReadOnly Property SetOfCalculations As IList(Of IDesignCodeCalculation) Implements IDesignCodeMultipleCalculation.SetOfCalculations
            Get
                Return m_SetOfCalculations
            End Get
        End Property

        ''' <summary>
        ''' The calculation whose arrangement the position gets: the seismic one when it ran (after
        ''' the summary both hold the same arrangement), else the static one.
        ''' </summary>
        Private ReadOnly Property ArrangedCalculation As Kernel.ETADCalculation
            Get
                If m_SeismicCalculation Is Nothing Then Return m_StaticCalculation
                Return m_SeismicCalculation
            End Get
        End Property

        ''' <summary>
        ''' The static status, unless the static calculation is OK and the seismic one is not.
        ''' </summary>
        Public ReadOnly Property Status As IStatus Implements IDesignCodeCalculation.Status
            Get
                If m_SeismicCalculation Is Nothing OrElse Not m_StaticCalculation.Status.OK OrElse m_SeismicCalculation.Status.OK Then Return m_StaticCalculation.Status
                Return m_SeismicCalculation.Status
            End Get
        End Property

        ''' <summary>
        ''' A repeat of the seismic calculation counts only when the static one ended without error,
        ''' since otherwise its requests are not passed on.
        ''' </summary>
        Public ReadOnly Property IsRepeated As Boolean Implements IDesignCodeCalculation.IsRepeated
            Get
                If m_SeismicCalculation Is Nothing OrElse m_StaticCalculation.ErrorID <> 0 Then Return m_StaticCalculation.IsRepeated
                Return m_StaticCalculation.IsRepeated OrElse m_SeismicCalculation.IsRepeated
            End Get
        End Property

        Public Property IsDataWritingBack As Boolean Implements IDesignCodeCalculation.IsDataWritingBack
            Get
                Return m_StaticCalculation.IsDataWritingBack
            End Get
            Set(value As Boolean)
                m_StaticCalculation.IsDataWritingBack = value
            End Set
        End Property

        Public Sub Refresh() Implements IDesignCodeCalculation.Refresh, IRefresh.Refresh
            DirectCast(m_StaticCalculation, IRefresh).Refresh()
        End Sub

        Public Sub Start() Implements IDesignCodeCalculation.Start
            ' Each run starts from the static calculation alone; a seismic copy of an earlier run is
            ' dropped.
            m_SetOfCalculations.Clear()
            m_SetOfCalculations.Add(m_StaticCalculation)
            m_SeismicCalculation = Nothing
            m_ErrorID = 0
            If m_StaticCalculation.DIN4149 Then
                ' The copy is taken before DIN4149 is cleared, so only the copy keeps the seismic flag.
                m_SeismicCalculation = CloneData(m_StaticCalculation)
                m_SetOfCalculations.Add(m_SeismicCalculation)
                m_StaticCalculation.DIN4149 = False
                Dim position = DirectCast(m_ViewController.Model, HDBPosition)
                ' The seismic copy is loaded with the earthquake punching shear force, in N.
                m_SeismicCalculation.VEd = position.Loads.StaticLoad.PunchingShearforceEarthquake.Value(SellaVia.Measurement.Pointload.N)
            End If

            m_StaticCalculation.Start()
            ' The seismic calculation runs after the static one unless that asked for a repeat; its
            ' requests are passed on only when the static calculation has no error.
            If m_SeismicCalculation IsNot Nothing AndAlso Not m_StaticCalculation.IsRepeated Then
                If m_StaticCalculation.ErrorID = 0 Then
                    AddHandler m_SeismicCalculation.Requesting, AddressOf Calculation_Requesting
                    AddHandler m_SeismicCalculation.PropertyChanged, AddressOf Calculation_PropertyChanged
                    m_SeismicCalculation.Start()
                    RemoveHandler m_SeismicCalculation.Requesting, AddressOf Calculation_Requesting
                    RemoveHandler m_SeismicCalculation.PropertyChanged, AddressOf Calculation_PropertyChanged
                Else
                    m_SeismicCalculation.Start()
                End If
            End If

            SetErrorID()
            If m_SeismicCalculation IsNot Nothing AndAlso Not m_StaticCalculation.IsRepeated AndAlso Not m_SeismicCalculation.IsRepeated AndAlso m_ErrorID = 0 _
                AndAlso m_StaticCalculation.IsReinforcementNessessary AndAlso m_SeismicCalculation.IsReinforcementNessessary Then
                SummaryCalculation()
            End If
        End Sub

        ''' <summary>
        ''' A static error takes precedence; the seismic error counts only when the static
        ''' calculation has none.
        ''' </summary>
        Private Sub SetErrorID()
            m_ErrorID = m_StaticCalculation.ErrorID
            If m_ErrorID = 0 AndAlso m_SeismicCalculation IsNot Nothing Then m_ErrorID = m_SeismicCalculation.ErrorID
        End Sub

        ''' <summary>
        ''' Both calculations are arranged with the larger required reinforcement and length and the
        ''' closer anchor spacing of the two. The seismic calculation is decisive when it needs more
        ''' reinforcement than the static one.
        ''' </summary>
        Private Sub SummaryCalculation()
            Dim asw_req = Math.Max(m_StaticCalculation.AsC, m_SeismicCalculation.AsC)
            Dim ls_req = Math.Max(m_StaticCalculation.erf_ls_HDB, m_SeismicCalculation.erf_ls_HDB)
            Dim zcf = Math.Min(m_StaticCalculation.zcf, m_SeismicCalculation.zcf)
            Dim zdf = Math.Min(m_StaticCalculation.zdf, m_SeismicCalculation.zdf)
            Dim decisive = m_StaticCalculation.DecisiveReinforcement
            If m_SeismicCalculation.AsC > m_StaticCalculation.AsC Then decisive = EDecisiveCalculation.Seismic

            m_StaticCalculation.Calculation_Arrangement(asw_req, ls_req, zcf, zdf, decisive)
            m_SeismicCalculation.Calculation_Arrangement(asw_req, ls_req, zcf, zdf, decisive)
            SetErrorID()
        End Sub

        ''' <summary>
        ''' A deep copy through a binary serialization round trip. The handlers to this object are
        ''' detached meanwhile, so they are not part of the copy.
        ''' </summary>
        Private Function CloneData(ByVal base As Kernel.ETADCalculation) As Kernel.ETADCalculation
            RemoveHandler base.Requesting, AddressOf Calculation_Requesting
            RemoveHandler base.PropertyChanged, AddressOf Calculation_PropertyChanged
            Dim calculation As Kernel.ETADCalculation
            Using stream As New MemoryStream()
                Dim formatter As New BinaryFormatter()
                formatter.Serialize(stream, base)
                stream.Seek(0, SeekOrigin.Begin)
                calculation = DirectCast(formatter.Deserialize(stream), Kernel.ETADCalculation)
            End Using
            ' The copy shares the services of the original.
            calculation.ServiceContainer = base.ServiceContainer
            calculation.CalculationKernelService = base.CalculationKernelService
            AddHandler base.Requesting, AddressOf Calculation_Requesting
            AddHandler base.PropertyChanged, AddressOf Calculation_PropertyChanged
            Return calculation
        End Function

#Region "IETADResult"
        Public ReadOnly Property StaticResults As IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis) Implements IETADResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis).StaticResults
            Get
                Return m_StaticCalculation
            End Get
        End Property

        Public ReadOnly Property SeismicResults As IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis) Implements IETADResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis).SeismicResults
            Get
                Return m_SeismicCalculation
            End Get
        End Property

        Public ReadOnly Property ErrorID As Integer Implements ICalculationErrorResult.ErrorID
            Get
                Return m_ErrorID
            End Get
        End Property

        Public ReadOnly Property BoundProofIsSuccess As Boolean Implements IBondProofResults.BoundProofIsSuccess
            Get
                Return m_StaticCalculation.BoundProofIsSuccess
            End Get
        End Property

        Public ReadOnly Property BoundProofList As IList(Of IBondProofValues) Implements IBondProofResults.BoundProofList
            Get
                Return m_StaticCalculation.BoundProofList
            End Get
        End Property
#End Region

#Region "Results of the arrangement"
        Public ReadOnly Property IsReinforcementNessessary As Boolean Implements ICalculationResults.IsReinforcementNessessary
            Get
                Return ArrangedCalculation.IsReinforcementNessessary
            End Get
        End Property

        Public ReadOnly Property StudrailPositions As IStudrailPositions Implements ICalculationResults.StudrailPositions
            Get
                Return ArrangedCalculation.StudrailPositions
            End Get
        End Property

        Public ReadOnly Property StudrailType As String Implements ICalculationResults.StudrailType
            Get
                Return ArrangedCalculation.StudrailType
            End Get
        End Property

        Public ReadOnly Property StudrailTypeBetween As String Implements ICalculationResultsHDB.StudrailTypeBetween
            Get
                Return ArrangedCalculation.StudrailTypeBetween
            End Get
        End Property

        Public ReadOnly Property StudrailTypeInside As String Implements ICalculationResultsHDB.StudrailTypeInside
            Get
                Return ArrangedCalculation.StudrailTypeInside
            End Get
        End Property

        Public ReadOnly Property StudrailTypeOutside As String Implements ICalculationResultsHDB.StudrailTypeOutside
            Get
                Return ArrangedCalculation.StudrailTypeOutside
            End Get
        End Property

        Public ReadOnly Property PermissibleAnchorDistanceInSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceInSide
            Get
                Return ArrangedCalculation.PermissibleAnchorDistanceInSide
            End Get
        End Property

        Public ReadOnly Property PermissibleAnchorDistanceOutSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceOutSide
            Get
                Return ArrangedCalculation.PermissibleAnchorDistanceOutSide
            End Get
        End Property

        Public ReadOnly Property AnchorDistanceZoneC As Double Implements IAnchorDistanceZoneC.AnchorDistanceZoneC
            Get
                Return DirectCast(ArrangedCalculation, IAnchorDistanceZoneC).AnchorDistanceZoneC
            End Get
        End Property

        Public ReadOnly Property zcf As Double Implements IAnchorDistanceZoneC.zcf
            Get
                Return ArrangedCalculation.zcf
            End Get
        End Property

        Public ReadOnly Property zdf As Double Implements IAnchorDistanceZoneC.zdf
            Get
                Return ArrangedCalculation.zdf
            End Get
        End Property
#End Region

#Region "IBladeColumn"
        Public Function IsBladeColumn() As Boolean Implements IBladeColumn.IsBladeColumn
            Return m_StaticCalculation.IsBladeColumn()
        End Function

        Public ReadOnly Property IsABladeColumn As Boolean Implements IBladeColumn.IsABladeColumn
            Get
                Return m_StaticCalculation.IsABladeColumn
            End Get
        End Property

        Public ReadOnly Property IsBBladeColumn As Boolean Implements IBladeColumn.IsBBladeColumn
            Get
                Return m_StaticCalculation.IsBBladeColumn
            End Get
        End Property

        Public ReadOnly Property a1 As Double Implements IBladeColumn.a1
            Get
                Return m_StaticCalculation.a1
            End Get
        End Property

        Public ReadOnly Property b1 As Double Implements IBladeColumn.b1
            Get
                Return m_StaticCalculation.b1
            End Get
        End Property
#End Region

        Public Sub SetStudAvailable() Implements ISetStudAvailable.SetStudAvailable
            m_StaticCalculation.SetStudAvailable()
        End Sub

        ''' <summary>
        ''' This calculation provides no services.
        ''' </summary>
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' The original sender is passed on, so listeners see the calculation that raised it.
        ''' </summary>
        Private Sub Calculation_Requesting(sender As Object, e As RequestEventArgs)
            RaiseEvent Requesting(sender, e)
        End Sub

        Private Sub Calculation_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(sender, e)
        End Sub

    End Class

End Namespace
