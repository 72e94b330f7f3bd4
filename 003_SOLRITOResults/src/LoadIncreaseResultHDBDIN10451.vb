' Holds a one-time snapshot of the load-increase values V, M, e, cx, cy and c. The constructor
' takes the load-increase service from the application's service container. If that service's
' provider implements ILoadIncreaseVocke, it asks the provider for each value in the unit
' MeasurementService currently names and stores the value tagged with that unit. For any other
' provider, all six values are stored as zero. Each getter asks its stored measurement for a value
' in the unit MeasurementService names at read time, so readers see the current unit setting, not
' the unit the values were captured in.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Measurement

<Serializable()> Public Class LoadIncreaseResultHDBDIN10451
    Inherits CalculationResultBase
    Implements IHDBDIN10451LoadIncreaseResults


#Region "Fields"

    ''' <summary>
    ''' Each field keeps a number together with its unit so the getters can convert it. Both
    ''' constructor branches assign all six fields, and nothing else writes to them.
    ''' </summary>
    Private m_v As Pointload = Nothing
    Private m_m As PointMoment = Nothing
    Private m_e As Linear = Nothing
    Private m_cx As Linear = Nothing
    Private m_cy As Linear = Nothing
    Private m_c As Linear = Nothing

#End Region

    Public Sub New(serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)
        ' If the container has no such service, construction fails with ArgumentNullException
        ' instead of producing an all-zero result.
        Dim loadIncreaseService = serviceContainer.GetService(Of ILoadIncreaseService)()
        If loadIncreaseService Is Nothing Then
            Throw New ArgumentNullException(NameOf(loadIncreaseService))
        End If

        ' Only this provider type exposes the values; any other provider drops through to the zero
        ' defaults below.
        If (TypeOf loadIncreaseService.LoadIncreaseProvider Is ILoadIncreaseVocke) Then
            Dim lbsP = DirectCast(loadIncreaseService.LoadIncreaseProvider, ILoadIncreaseVocke)

            ' The unit passed to the provider is the same unit used to tag the measurement, so
            ' number and unit agree; for example, a V returned in kN is stored as kN.
            m_v = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(lbsP.V(MeasurementService.PointloadUnit), MeasurementService.PointloadUnit)
            m_m = MeasurementBase(Of PointMoment, MeasurementUnit(Of PointMoment)).Create(lbsP.M(MeasurementService.PointmomentUnit), MeasurementService.PointmomentUnit)
            m_e = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(lbsP.e(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            ' The provider's lcx, lcy and lc feed the Cx, Cy and C getters respectively.
            m_cx = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(lbsP.lcx(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            m_cy = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(lbsP.lcy(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            m_c = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(lbsP.lc(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            ' This return skips the zero assignments below, which would otherwise overwrite the
            ' provider values.
            Return
        End If

        ' The zeros still carry units, so the getters handle them like any other value, and they
        ' read as zero in every unit.
        m_v = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(0.0, MeasurementService.PointloadUnit)
        m_m = MeasurementBase(Of PointMoment, MeasurementUnit(Of PointMoment)).Create(0.0, MeasurementService.PointmomentUnit)
        m_e = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, MeasurementService.MainLinearUnit)
        m_cx = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, MeasurementService.MainLinearUnit)
        m_cy = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, MeasurementService.MainLinearUnit)
        m_c = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, MeasurementService.MainLinearUnit)
    End Sub

#Region "Implementation of ILoadIncreaseResults"

    Public ReadOnly Property C As Double Implements IHDBDIN10451LoadIncreaseResults.C
        Get
            Return m_c.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Cx As Double Implements IHDBDIN10451LoadIncreaseResults.Cx
        Get
            Return m_cx.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Cy As Double Implements IHDBDIN10451LoadIncreaseResults.Cy
        Get
            Return m_cy.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property E As Double Implements IHDBDIN10451LoadIncreaseResults.E
        Get
            Return m_e.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' M and V use their own moment and point-load units; the other four getters share
    ''' MainLinearUnit.
    ''' </summary>
    Public ReadOnly Property M As Double Implements IHDBDIN10451LoadIncreaseResults.M
        Get
            Return m_m.Value(MeasurementService.PointmomentUnit)
        End Get
    End Property

    Public ReadOnly Property V As Double Implements IHDBDIN10451LoadIncreaseResults.V
        Get
            Return m_v.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

#End Region

End Class
