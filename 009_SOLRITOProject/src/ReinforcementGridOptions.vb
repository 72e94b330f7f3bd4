Imports System.Text
Imports System.Xml
Imports SellaVia.Data

''' <summary>
''' The slab's flexural reinforcement that the grid service lays: the covers NomCx and NomCy and
''' the elements (basic grids, meshes, single staves) in the order they are stacked from the top
''' and the bottom cover. Each element is written under its type's name and made again from it
''' when read, like the calculation options; Clone is a deep copy through that XML.
''' </summary>
<Serializable>
Public Class ReinforcementGridOptions
    Implements Contracts.IReinforcementGridOptions

    Private ReadOnly m_elementOptions As New List(Of Contracts.IReinforcementGridElementOptions)

    Public ReadOnly Property ElementOptions As List(Of Contracts.IReinforcementGridElementOptions) Implements Contracts.IReinforcementGridOptions.ElementOptions
        Get
            Return m_elementOptions
        End Get
    End Property

    Public Property NomCx As Double Implements Contracts.IReinforcementGridOptions.NomCx

    Public Property NomCy As Double Implements Contracts.IReinforcementGridOptions.NomCy

    Public Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
        Dim sb As New StringBuilder(SellaVia.XML.ValueString("NomCx", NomCx.ToString()))
        sb.Append(SellaVia.XML.ValueString("NomCy", NomCy.ToString())).Append("<ElementOptions>")
        For Each element As Contracts.IReinforcementGridElementOptions In m_elementOptions
            sb.AppendFormat("<ElementOption type=""{0}"">", element.GetType().AssemblyQualifiedName).Append(element.GetXMLValues()).Append("</ElementOption>")
        Next
        Return sb.Append("</ElementOptions>").ToString()
    End Function

    ''' <summary>Without a node the values stay; an element of a type this program lacks is left out.</summary>
    Public Sub SetXMLValues(xmlNode As XmlNode) Implements IDataXMLValues.SetXMLValues
        If xmlNode Is Nothing Then Return
        NomCx = SellaVia.XML.GetAttributes(xmlNode.SelectSingleNode("NomCx"), "value", NomCx)
        NomCy = SellaVia.XML.GetAttributes(xmlNode.SelectSingleNode("NomCy"), "value", NomCy)
        m_elementOptions.Clear()
        For Each node As XmlNode In xmlNode.SelectNodes("ElementOptions/ElementOption")
            Dim elementType As Type = Type.GetType(If(node.Attributes("type")?.Value, String.Empty), False)
            If elementType Is Nothing OrElse Not GetType(Contracts.IReinforcementGridElementOptions).IsAssignableFrom(elementType) Then Continue For
            Dim element = DirectCast(Activator.CreateInstance(elementType), Contracts.IReinforcementGridElementOptions)
            element.SetXMLValues(node)
            m_elementOptions.Add(element)
        Next
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim document As New XmlDocument()
        document.LoadXml("<ReinforcementGridOptions>" & GetXMLValues() & "</ReinforcementGridOptions>")
        Dim copy As New ReinforcementGridOptions()
        copy.SetXMLValues(document.DocumentElement)
        Return copy
    End Function

End Class
