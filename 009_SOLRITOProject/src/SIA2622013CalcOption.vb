''' <summary>
''' The SIA 262:2013 calculation option of a load. The kernel compares its inner perimeter option
''' with these members (SIA2622013Calculation, moment centre of the perimeter).
''' </summary>
<Serializable>
Public Class SIA2622013CalcOption
    Inherits SIA262SpreadOptionsBase(Of SIA2622013CalcOption.InnerPerimeterOptions)

    ''' <summary>
    ''' 0 (the default) and 1 keep the entered ke; 2 and 3 derive ke from the load's moments or
    ''' eccentricities (SIA2622013Calculation.Calculation_ke_red).
    ''' </summary>
    Public Enum InnerPerimeterOptions
        AreaLoad
        Shearheads
        ExactDeterminedLoad
        Momentenschwerpunkt
        Rows
        achsoffernerControl
        graphically
        numerically
    End Enum

    Public Sub New()
        MyBase.New(NameOf(SIA2622013CalcOption))
        AddHandler CompareMoments.PropertyChanged, AddressOf Forward
    End Sub

    ''' <summary>The moment comparison a0d entered with the PLUS version.</summary>
    Public ReadOnly Property CompareMoments As New CompareMomentsOption

    Public Overrides Function GetXMLValues() As String
        Return MyBase.GetXMLValues() & "<CompareMoments>" & CompareMoments.GetXMLValues() & "</CompareMoments>"
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As System.Xml.XmlNode)
        If xmlNode Is Nothing Then Return
        MyBase.SetXMLValues(xmlNode)
        CompareMoments.SetXMLValues(xmlNode.SelectSingleNode("CompareMoments"))
    End Sub

End Class

''' <summary>
''' The manual a0d values of the moment comparison; without it the calculation takes 8, 8, 2 and 2,
''' which are the defaults here. Changes are raised as "CompareMoments.Name".
''' </summary>
<Serializable>
Public Class CompareMomentsOption
    Inherits PositionPart

    Private Shared ReadOnly s_names As String() = {"a0dx", "a0dy", "a0dx_min", "a0dy_min"}
    Private ReadOnly m_values As Double() = {8, 8, 2, 2}
    Private m_isActive As Boolean

    Public Sub New()
        MyBase.New("CompareMoments")
    End Sub

    Public Property IsActive As Boolean
        Get
            Return m_isActive
        End Get
        Set(value As Boolean)
            SetValue(m_isActive, value, "IsActive")
        End Set
    End Property

    Public Property a0dx As Double
        Get
            Return m_values(0)
        End Get
        Set(value As Double)
            SetValue(m_values(0), value, "a0dx")
        End Set
    End Property

    Public Property a0dy As Double
        Get
            Return m_values(1)
        End Get
        Set(value As Double)
            SetValue(m_values(1), value, "a0dy")
        End Set
    End Property

    Public Property a0dx_min As Double
        Get
            Return m_values(2)
        End Get
        Set(value As Double)
            SetValue(m_values(2), value, "a0dx_min")
        End Set
    End Property

    Public Property a0dy_min As Double
        Get
            Return m_values(3)
        End Get
        Set(value As Double)
            SetValue(m_values(3), value, "a0dy_min")
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        Dim xml As String = ValueString("IsActive", m_isActive)
        For i As Integer = 0 To 3
            xml &= ValueString(s_names(i), m_values(i))
        Next
        Return xml
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As System.Xml.XmlNode)
        If xmlNode Is Nothing Then Return
        m_isActive = ReadValue(xmlNode, "IsActive", m_isActive)
        For i As Integer = 0 To 3
            m_values(i) = ReadValue(xmlNode, s_names(i), m_values(i))
        Next
    End Sub

End Class
