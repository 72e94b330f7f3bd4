' Base for models read from XML that records which expected values were absent. GetXMLAttribut and
' ParseEnum select a child node by name, read its "value" attribute through the XML helpers with a
' fallback default, and report through exists whether that attribute was present. When it was not,
' the property name is added to a list once. Derived classes can remove names from that list,
' which is exposed read-only.
Imports System.Xml
Imports SellaVia
<Serializable()> _
Public Class AMissingPropertyBase
    Protected m_missingProperties As List(Of String) = New List(Of String)

    Public ReadOnly Property MissingProperties As IList(Of String)
        Get
            Return Me.m_missingProperties.AsReadOnly
        End Get
    End Property

    Protected Function GetXMLAttribut(Of T)(ByVal node As XmlNode, ByVal propertyName As String, ByVal defaultValue As T, ByRef exists As Boolean) As T
        Return Me.GetXMLAttribut(Of T)(node, propertyName, propertyName, defaultValue, exists)
    End Function

    ''' <summary>
    ''' nodeName is the path that is selected, while propertyName is the name recorded when the
    ''' value is absent, so the two can differ.
    ''' </summary>
    Protected Function GetXMLAttribut(Of T)(ByVal node As XmlNode, ByVal nodeName As String, ByVal propertyName As String, ByVal defaultValue As T, ByRef exists As Boolean) As T
        Dim propertyNode As XmlNode = node.SelectSingleNode(nodeName)
        ' exists is True only when both the child node and its "value" attribute are present;
        ' otherwise defaultValue is returned.
        exists = ((Not (propertyNode) Is Nothing) AndAlso (Not (propertyNode.Attributes("value")) Is Nothing))
        Me.addMissingProperty(exists, propertyName)
        Return XML.GetAttributes(Of T)(propertyNode, "value", defaultValue)
    End Function

    Protected Function ParseEnum(Of T As Structure)(ByVal node As XmlNode, ByVal propertyName As String, ByVal defaultValue As T, ByRef exists As Boolean) As T
        Dim propertyNode As XmlNode = node.SelectSingleNode(propertyName)
        exists = ((Not (propertyNode) Is Nothing) AndAlso (Not (propertyNode.Attributes("value")) Is Nothing))
        Me.addMissingProperty(exists, propertyName)
        Return XML.ParseEnum(Of T)(propertyNode, "value", defaultValue)
    End Function

    Private Sub addMissingProperty(ByVal exists As Boolean, ByVal propertyName As String)
        ' The Contains check keeps each name in the list once, even across repeated loads.
        If ((Not exists) _
                    AndAlso (Not Me.m_missingProperties.Contains(propertyName))) Then
            Me.m_missingProperties.Add(propertyName)
        End If

    End Sub
End Class
