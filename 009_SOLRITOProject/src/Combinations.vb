Imports System.Xml

''' <summary>
''' How the elements of an arrangement are combined: placing (Site), a given element arrangement
''' with its element count, and the arrangements the design code offers for the geometry case.
''' Changes are raised as "Combinations.Name".
''' </summary>
<Serializable>
Public Class Combinations
    Inherits PositionPart

    Private m_site As EElementPlacing
    Private m_isSpecialArrangement As Boolean
    Private m_elementsArrangement As String = String.Empty
    Private m_elementCount As Integer
    Private ReadOnly m_options As New List(Of String)

    Public Sub New()
        MyBase.New("Combinations")
    End Sub

    Public Property Site As EElementPlacing
        Get
            Return m_site
        End Get
        Set(value As EElementPlacing)
            SetValue(m_site, value, "Site")
        End Set
    End Property

    ''' <summary>True when the user gives the arrangement (ElementsArrangement, ElementCount).</summary>
    Public Property IsSpecialArrangement As Boolean
        Get
            Return m_isSpecialArrangement
        End Get
        Set(value As Boolean)
            SetValue(m_isSpecialArrangement, value, "IsSpecialArrangement")
        End Set
    End Property

    Public Property ElementsArrangement As String
        Get
            Return m_elementsArrangement
        End Get
        Set(value As String)
            SetValue(m_elementsArrangement, If(value, String.Empty), "ElementsArrangement")
        End Set
    End Property

    Public Property ElementCount As Integer
        Get
            Return m_elementCount
        End Get
        Set(value As Integer)
            SetValue(m_elementCount, value, "ElementCount")
        End Set
    End Property

    ''' <summary>The arrangements offered for the design code and geometry case last filled.</summary>
    Public ReadOnly Property ListOfArrangementOptions As IList(Of String)
        Get
            Return m_options.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Takes the arrangements of the design code and geometry case. Their catalogue is not in the
    ''' repository, so none is offered yet.
    ''' </summary>
    Public Sub FillComponentList(designCode As String, geometryCase As Integer)
        m_options.Clear()
    End Sub

    Public Overrides Function GetXMLValues() As String
        Return ValueString("Site", m_site) & ValueString("IsSpecialArrangement", m_isSpecialArrangement) &
               ValueString("ElementsArrangement", m_elementsArrangement) & ValueString("ElementCount", m_elementCount)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_site = ReadValue(xmlNode, "Site", m_site)
        m_isSpecialArrangement = ReadValue(xmlNode, "IsSpecialArrangement", m_isSpecialArrangement)
        m_elementsArrangement = ReadValue(xmlNode, "ElementsArrangement", m_elementsArrangement)
        m_elementCount = ReadValue(xmlNode, "ElementCount", m_elementCount)
    End Sub

End Class
