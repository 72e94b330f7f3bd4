' Holds the seven dimensions of a steel shear-head U-profile as Linear measurements built from
' millimetre numbers. Each stored dimension is a plain get/set property over its own field. B1 and
' Alfa are derived from them on every read, and both switch formula at H = 300 mm.
' SteelShearHeadUProfileDictionary creates one instance per standard height.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

Public Class SteelShearHeadUProfile
    Implements ISteelShearHeadUProfileProperties

    ''' <summary>
    ''' The argument order is h, b, s, t, r1, r2, h1, all in millimetres. The dictionary's rows
    ''' follow this order, so reordering the parameters would silently mismatch every row.
    ''' </summary>
    Public Sub New(h As Double, b As Double, s As Double, t As Double, r1 As Double, r2 As Double, h1 As Double)
        Me.H = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(h, Linear.mm)
        Me.B = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(b, Linear.mm)
        Me.S = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(s, Linear.mm)
        Me.T = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(t, Linear.mm)
        Me.R1 = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(r1, Linear.mm)
        Me.R2 = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(r2, Linear.mm)
        Me.H1 = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(h1, Linear.mm)
    End Sub

    Dim m_h As Linear = Nothing
    Property H As Linear Implements ISteelShearHeadUProfileProperties.H
        Get
            Return Me.m_h
        End Get
        Set(value As Linear)
            Me.m_h = value
        End Set
    End Property

    Dim m_b As Linear = Nothing
    Property B As Linear Implements ISteelShearHeadUProfileProperties.B
        Get
            Return Me.m_b
        End Get
        Set(value As Linear)
            Me.m_b = value
        End Set
    End Property

    Dim m_s As Linear = Nothing
    Property S As Linear Implements ISteelShearHeadUProfileProperties.S
        Get
            Return Me.m_s
        End Get
        Set(value As Linear)
            Me.m_s = value
        End Set
    End Property

    Dim m_t As Linear = Nothing
    Property T As Linear Implements ISteelShearHeadUProfileProperties.T
        Get
            Return Me.m_t
        End Get
        Set(value As Linear)
            Me.m_t = value
        End Set
    End Property

    Dim m_r1 As Linear = Nothing
    Property R1 As Linear Implements ISteelShearHeadUProfileProperties.R1
        Get
            Return Me.m_r1
        End Get
        Set(value As Linear)
            Me.m_r1 = value
        End Set
    End Property

    Dim m_r2 As Linear = Nothing
    Property R2 As Linear Implements ISteelShearHeadUProfileProperties.R2
        Get
            Return Me.m_r2
        End Get
        Set(value As Linear)
            Me.m_r2 = value
        End Set
    End Property

    Dim m_h1 As Linear = Nothing
    Property H1 As Linear Implements ISteelShearHeadUProfileProperties.H1
        Get
            Return Me.m_h1
        End Get
        Set(value As Linear)
            Me.m_h1 = value
        End Set
    End Property

    ''' <summary>
    ''' Up to H = 300 mm this is half of B; above that, S is subtracted first, using the Linear
    ''' operators. With the dictionary's rows, H = 300 (B = 100) gives 50 mm, while H = 320 (B =
    ''' 100, S = 14) gives (100 − 14) / 2 = 43 mm.
    ''' </summary>
    ReadOnly Property B1 As Linear
        Get
            If Me.H.Value(Linear.mm) <= 300R Then
                Return Me.B / 2
            Else
                Return (Me.B - Me.S) / 2
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same 300 mm threshold as B1: 8 at or below it and 5 above it. So the 300 profile
    ''' gives 8 and the 320 profile gives 5.
    ''' </summary>
    ReadOnly Property Alfa As Double
        Get
            If Me.H.Value(Linear.mm) <= 300R Then
                Return 8
            Else
                Return 5
            End If
        End Get
    End Property
End Class
