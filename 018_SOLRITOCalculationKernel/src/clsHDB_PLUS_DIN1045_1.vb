''' <summary>
''' Holds two eta settings: EtaAuto, a flag that is True by default, and EtaValue, a number that is
''' 1 by default, both freely readable and writable with no link enforced between them.
''' </summary>
Public Class clsHDB_PLUS_DIN1045_1

    Private m_EtaAuto As Boolean
    Private m_EtaValue As Double

    Public Property EtaAuto() As Boolean
        Get
            EtaAuto = m_EtaAuto
        End Get
        Set(ByVal Value As Boolean)
            m_EtaAuto = Value
        End Set
    End Property

    Public Property EtaValue() As Double
        Get
            EtaValue = m_EtaValue
        End Get
        Set(ByVal Value As Double)
            m_EtaValue = Value
        End Set
    End Property

    Public Sub New()
        m_EtaAuto = True
        m_EtaValue = 1
    End Sub

End Class
