''' <summary>
''' Holds the inputs of VRdsy and evaluates it in Calculation. Alfa is converted from degrees to
''' radians, and VRdsy = 2·(π·ds²/4)·fyk/1.15·(1 + cos α/sin α)·sin α / (r·B). Setting a property
''' does not recompute, so Calculation must be called after changes. The constructor sets defaults
''' and computes once: ds 5, Alfa 45, fyk 420, r 625 and B 200 give 39.27·420/1.15·1.414/125000 ≈
''' 0.162. IsCalculated is only stored: the constructor sets it True, and Calculation does not
''' change it.
''' </summary>
Public Class clsHDB_VRdsyGT
    Dim m_VRdsy As Double
    Dim m_ds As Double
    Dim m_Alfa As Double
    Dim m_B As Double
    Dim m_fyk As Double
    Dim m_r As Double
    Dim m_IsCalculated As Boolean

#Region "Properties"
    Property IsCalculated As Boolean
        Get
            IsCalculated = m_IsCalculated
        End Get
        Set(value As Boolean)
            m_IsCalculated = value
        End Set
    End Property
    Property VRdsy As Double
        Get
            VRdsy = m_VRdsy
        End Get
        Set(value As Double)
            m_VRdsy = value
        End Set
    End Property
    Property ds As Double
        Get
            ds = m_ds
        End Get
        Set(value As Double)
            m_ds = value
        End Set
    End Property
    Property Alfa As Double
        Get
            Alfa = m_Alfa
        End Get
        Set(value As Double)
            m_Alfa = value
        End Set
    End Property
    Property B As Double
        Get
            B = m_B
        End Get
        Set(value As Double)
            m_B = value
        End Set
    End Property
    Property fyk As Double
        Get
            fyk = m_fyk
        End Get
        Set(value As Double)
            m_fyk = value
        End Set
    End Property
    Property r As Double
        Get
            r = m_r
        End Get
        Set(value As Double)
            m_r = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' calculation of the Shear ( VRdsy)for Beam
    ''' </summary>
    Sub Calculation()
        Const m_pi As Double = 3.141592653589793
        Dim alpha_ As Double
        alpha_ = ((m_Alfa * m_pi) / 180)
        m_VRdsy = (2 * m_ds ^ 2 * m_pi / 4 * m_fyk / (1.15)) * (1 + Math.Cos(alpha_) / (Math.Sin(alpha_))) * Math.Sin(alpha_) / (m_r * m_B)
    End Sub
    Sub New()
        m_VRdsy = 0
        m_ds = 5
        m_Alfa = 45
        m_B = 200
        m_fyk = 420
        m_r = 625
        m_IsCalculated = True
        Calculation()
    End Sub
End Class
