' Holds the five cross-section dimensions of a steel shear-head HEB profile as Linear
' measurements. The constructor takes plain numbers and wraps each one as millimetres. Each
' dimension is a plain get/set property over its own field, and Alfa is recomputed from H on every
' read.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

Public Class SteelShearHeadHEBProfile
    Implements ISteelShearHeadHEBProfileProperties

    ''' <summary>
    ''' Every argument is read as millimetres, so passing metres would shift all results, including
    ''' Alfa's 300 mm test.
    ''' </summary>
    Public Sub New(h As Double, b As Double, tg As Double, ts As Double, r As Double)
        Me.H = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(h, Linear.mm)
        Me.B = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(b, Linear.mm)
        Me.TG = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(tg, Linear.mm)
        Me.TS = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(ts, Linear.mm)
        Me.R = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(r, Linear.mm)
    End Sub

    Dim m_h As Linear = Nothing
    Property H As Linear Implements ISteelShearHeadHEBProfileProperties.H
        Get
            Return Me.m_h
        End Get
        Set(value As Linear)
            Me.m_h = value
        End Set
    End Property

    Dim m_b As Linear = Nothing
    Property B As Linear Implements ISteelShearHeadHEBProfileProperties.B
        Get
            Return Me.m_b
        End Get
        Set(value As Linear)
            Me.m_b = value
        End Set
    End Property

    Dim m_tg As Linear = Nothing
    Property TG As Linear Implements ISteelShearHeadHEBProfileProperties.TG
        Get
            Return Me.m_tg
        End Get
        Set(value As Linear)
            Me.m_tg = value
        End Set
    End Property

    Dim m_ts As Linear = Nothing
    Property TS As Linear Implements ISteelShearHeadHEBProfileProperties.TS
        Get
            Return Me.m_ts
        End Get
        Set(value As Linear)
            Me.m_ts = value
        End Set
    End Property

    Dim m_r As Linear = Nothing
    Property R As Linear Implements ISteelShearHeadHEBProfileProperties.R
        Get
            Return Me.m_r
        End Get
        Set(value As Linear)
            Me.m_r = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 8 when H is 300 mm or less and 5 otherwise. H is converted to millimetres before the
    ''' comparison, so the test holds whatever unit H was stored in. For example, H = 300 mm gives 8
    ''' and H = 320 mm gives 5.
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
