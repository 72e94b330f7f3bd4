' Copies a kernel's load-increase figures into unit-tagged quantities and hands them back
' converted to the configured units. The constructor reads two moments in newton-millimetres and
' four distances in millimetres once. Each getter converts on every read, while Nue is kept as a
' plain number and returned unchanged.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia

Public Class LoadIncreaseResultSWE
    Inherits CalculationResultBase
    Implements ISWELoadIncreaseResults

    Private m_mx As PointMoment = Nothing
    Private m_my As PointMoment = Nothing
    Private m_x1 As Linear = Nothing
    Private m_y1 As Linear = Nothing
    Private m_ex As Linear = Nothing
    Private m_ey As Linear = Nothing
    Private m_nue As Double = 0

    Public Sub New(serviceContainer As IApplicationService, ByRef loadIncreaseResult As ISWELoadIncreaseResults)
        MyBase.New(serviceContainer)

        ' A Nothing argument throws before any field is set, so the caller gets the exception and
        ' no object.
        If (Object.ReferenceEquals(loadIncreaseResult, Nothing)) Then
            Throw New ArgumentNullException("perimeter")
        End If

        ' Moments come in N·mm; e.g. 25,000,000 N·mm reads back as 25 if PointmomentUnit is kN·m.
        m_mx = PointMoment.Create(loadIncreaseResult.Mx, PointMoment.Nmm)
        m_my = PointMoment.Create(loadIncreaseResult.My, PointMoment.Nmm)
        ' X1, Y1, Ex and Ey all arrive in millimetres and are reported in MainLinearUnit.
        m_x1 = Linear.Create(loadIncreaseResult.X1, Linear.mm)
        m_y1 = Linear.Create(loadIncreaseResult.Y1, Linear.mm)
        m_ex = Linear.Create(loadIncreaseResult.Ex, Linear.mm)
        m_ey = Linear.Create(loadIncreaseResult.Ey, Linear.mm)
        m_nue = loadIncreaseResult.Nue

    End Sub

    Public ReadOnly Property Ex As Double Implements ISWELoadIncreaseResults.Ex
        Get
            Return m_ex.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Ey As Double Implements ISWELoadIncreaseResults.Ey
        Get
            Return m_ey.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Mx As Double Implements ISWELoadIncreaseResults.Mx
        Get
            Return m_mx.Value(PointmomentUnit)
        End Get
    End Property

    Public ReadOnly Property My As Double Implements ISWELoadIncreaseResults.My
        Get
            Return m_my.Value(PointmomentUnit)
        End Get
    End Property

    Public ReadOnly Property X1 As Double Implements ISWELoadIncreaseResults.X1
        Get
            Return m_x1.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property Y1 As Double Implements ISWELoadIncreaseResults.Y1
        Get
            Return m_y1.Value(MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Has no unit attached, so it is returned exactly as copied from the kernel.
    ''' </summary>
    Public ReadOnly Property Nue As Double Implements ISWELoadIncreaseResults.Nue
        Get
            Return m_nue
        End Get
    End Property

End Class
