''' <summary>
''' Carries a single LengthyPrint flag that starts False and can be read or set freely, and holds no
''' other state or behaviour.
''' </summary>
Public Class clsHDB_PLUS_SIA262

    'Development Notes:

    '---------------------- 16.11.2009 ----------------------
    'Neu: LengthyPrint

    Private m_LengthyPrint As Boolean

    Public Sub New()
        m_LengthyPrint = False
    End Sub

    Public Property LengthyPrint() As Boolean
        Get
            Return m_LengthyPrint
        End Get
        Set(ByVal Value As Boolean)
            m_LengthyPrint = Value
        End Set
    End Property

End Class
