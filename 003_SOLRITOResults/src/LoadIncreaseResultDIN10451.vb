' Captures the load-increase values for a result report. At construction it asks the service
' container for ILoadIncreaseService and, when that service's provider is an ILoadIncreaseVocke,
' copies V, M, e and the lc, lcx and lcy distances. Each value is read in the current display unit
' and stored with that unit, and each getter converts to the display unit current at read time.
' Any other provider yields all-zero results rather than an error.
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports ASFrame.Extensions

<Serializable>
Public Class LoadIncreaseResultDIN10451
    Inherits CalculationResultBase
    Implements IDIN10451LoadIncreaseResults

    Private m_v As Pointload = Nothing
    Private m_m As PointMoment = Nothing
    Private m_e As Linear = Nothing
    Private m_cx As Linear = Nothing
    Private m_cy As Linear = Nothing
    Private m_c As Linear = Nothing

    Public Sub New(ByVal serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)

        ' The service must be registered before this result is built; a missing one raises
        ' ArgumentNullException.
        Dim service = serviceContainer.GetService(Of ILoadIncreaseService)

        If service Is Nothing Then Throw New ArgumentNullException("perimeter")

        ' Only this provider type yields values. The type test runs once, so switching the
        ' provider later does not update this result.
        If TypeOf service.LoadIncreaseProvider Is ILoadIncreaseVocke Then
            Dim tloadIncrease As ILoadIncreaseVocke = DirectCast(service.LoadIncreaseProvider, ILoadIncreaseVocke)

            ' Provider methods take the target unit; for example, with kN as PointloadUnit, a V of
            ' 120 is stored as 120 kN.
            m_v = Pointload.Create(tloadIncrease.V(MeasurementService.PointloadUnit), MeasurementService.PointloadUnit)
            m_m = PointMoment.Create(tloadIncrease.M(MeasurementService.PointmomentUnit), MeasurementService.PointmomentUnit)
            m_e = Linear.Create(tloadIncrease.e(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            ' lcx, lcy and lc feed Cx, Cy and C respectively.
            m_cx = Linear.Create(tloadIncrease.lcx(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            m_cy = Linear.Create(tloadIncrease.lcy(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
            m_c = Linear.Create(tloadIncrease.lc(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit)
        Else
            ' Zeros are stored in the display units, so every getter returns 0 instead of failing
            ' on Nothing.
            m_v = Pointload.Create(0.0R, MeasurementService.PointloadUnit)
            m_m = PointMoment.Create(0.0R, MeasurementService.PointmomentUnit)
            m_e = Linear.Create(0.0R, MeasurementService.MainLinearUnit)
            m_cx = Linear.Create(0.0R, MeasurementService.MainLinearUnit)
            m_cy = Linear.Create(0.0R, MeasurementService.MainLinearUnit)
            m_c = Linear.Create(0.0R, MeasurementService.MainLinearUnit)
        End If
    End Sub

    ''' <value>Attribute beschreibt die Distanz zwischen beiden Druckpunkten bzw. zwischen dem Druckschwerpunkt und jedem einzelnen Druckpunkt.</value>
    Public ReadOnly Property C As Double Implements IDIN10451LoadIncreaseResults.C
        Get
            Return m_c.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Cx As Double Implements IDIN10451LoadIncreaseResults.Cx
        Get
            Return m_cx.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Cy As Double Implements IDIN10451LoadIncreaseResults.Cy
        Get
            Return m_cy.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property E As Double Implements IDIN10451LoadIncreaseResults.E
        Get
            Return m_e.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property M As Double Implements IDIN10451LoadIncreaseResults.M
        Get
            Return m_m.Value(MeasurementService.PointmomentUnit)
        End Get
    End Property

    ''' <summary>
    ''' V
    ''' </summary>
    ''' <value>Attribute beschreibt die Vertikallast als resultierende Kraft infolge von Druckanteilen.</value>
    Public ReadOnly Property V As Double Implements IDIN10451LoadIncreaseResults.V
        Get
            Return m_v.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
End Class
