' Captures the EC2 load-increase coefficients and areas from the registered ILoadIncreaseService
' at construction, provided its provider is an ILoadIncreaseEC2. W1x and W1y are read in
' AsSurfaceUnit and stored with that unit, while kx and ky are kept as plain numbers. Any other
' provider type gives zeros for all four. The getters only return this snapshot.
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports ASFrame.Extensions

<Serializable>
Public Class LoadIncreaseResultEC2
    Inherits CalculationResultBase
    Implements IEC2LoadIncreaseResults

    Private m_wx As Surface = Nothing
    Private m_wy As Surface = Nothing
    Private m_kx As Double = 0.0R
    Private m_ky As Double = 0.0R

    Public Sub New(ByVal serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)

        ' A missing service raises ArgumentNullException before any field is set.
        Dim service = serviceContainer.GetService(Of ILoadIncreaseService)

        If service Is Nothing Then Throw New ArgumentNullException("perimeter")

        ' The provider is checked and read once, so later changes to it are not reflected here.
        If TypeOf service.LoadIncreaseProvider Is ILoadIncreaseEC2 Then
            Dim tleoadIncrease As ILoadIncreaseEC2 = DirectCast(service.LoadIncreaseProvider, ILoadIncreaseEC2)
            ' The provider returns each area in the display unit it is asked for, and that unit is
            ' recorded alongside the value.
            m_wx = Surface.Create(tleoadIncrease.W1x(MeasurementService.AsSurfaceUnit), MeasurementService.AsSurfaceUnit)
            m_wy = Surface.Create(tleoadIncrease.W1y(MeasurementService.AsSurfaceUnit), MeasurementService.AsSurfaceUnit)
            m_kx = tleoadIncrease.kx
            m_ky = tleoadIncrease.ky
        Else
            ' The fallback keeps the fields non-null, so every getter returns 0.
            m_wx = Surface.Create(0.0R, MeasurementService.AsSurfaceUnit)
            m_wy = Surface.Create(0.0R, MeasurementService.AsSurfaceUnit)
            m_kx = 0.0R
            m_ky = 0.0R
        End If
    End Sub

    ''' <summary>
    ''' Beiwert kx in x-Richtung.
    ''' </summary>
    ''' <value>Beiwert kx in x-Richtung.</value>
    ''' <returns>Beiwert kx in x-Richtung.</returns>
    Public ReadOnly Property kx As Double Implements IEC2LoadIncreaseResults.kx
        Get
            Return m_kx
        End Get
    End Property

    ''' <summary>
    ''' Beiwert ky in y-Richtung.
    ''' </summary>
    ''' <value>Beiwert ky in y-Richtung.</value>
    ''' <returns>Beiwert ky in y-Richtung.</returns>
    Public ReadOnly Property ky As Double Implements IEC2LoadIncreaseResults.ky
        Get
            Return m_ky
        End Get
    End Property

    ''' <summary>
    ''' Wirksame Fläche in x-Richtung.
    ''' </summary>
    Public ReadOnly Property W1x As Double Implements IEC2LoadIncreaseResults.W1x
        Get
            Return m_wx.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property

    ''' <summary>
    ''' Wirksame Fläche in y-Richtung.
    ''' </summary>
    Public ReadOnly Property W1y As Double Implements IEC2LoadIncreaseResults.W1y
        Get
            Return m_wy.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property
End Class
