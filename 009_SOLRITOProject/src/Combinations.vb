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
    ''' Takes the arrangements offered for the geometry case: the combinations of its arrangement
    ''' group that the kernel knows (clsBemess.Bem_Anzahl_Elemente), named as the kernel reads them.
    ''' The group follows the geometry case as the calculation input sets it: 1 A, 2, 3 and 9 D,
    ''' 4 and 8 F, 5 C, 6 E, 7 G, 10 O. The kernel's catalogue is the same for every design code.
    ''' Other cases offer none.
    ''' </summary>
    Public Sub FillComponentList(designCode As String, geometryCase As Integer)
        m_options.Clear()
        Select Case geometryCase
            Case 1
                m_options.AddRange({"A 8", "A 12", "A 16", "A 20", "B 10", "B 12", "B 14", "B 16", "B 18", "B 20"})
            Case 2, 3, 9
                m_options.AddRange({"D 5", "D 6", "D 7", "D 8"})
            Case 4, 8
                m_options.AddRange({"F 3", "F 4", "F 5"})
            Case 5
                m_options.AddRange({"C 6", "C 8", "C 10", "C 12", "C 14", "C 16"})
            Case 6
                m_options.AddRange({"E 5", "E 6", "E 7", "E 8"})
            Case 7
                m_options.AddRange({"G 3", "G 4", "G 5"})
            Case 10
                m_options.AddRange({"O 8", "O 10", "O 12", "O 14", "O 16", "Q 10", "Q 12", "Q 14", "Q 16", "Q 18"})
        End Select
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
