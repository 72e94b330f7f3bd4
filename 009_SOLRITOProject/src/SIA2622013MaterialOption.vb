''' <summary>
''' The material option of SIA 262:2013: the options against total collapse. Their changes are
''' passed on as "SIA2622013TotalCollapseMaterialOption.Name", and their values are written into
''' the slab's MaterialOptions element like those of every other option.
''' </summary>
<HDBMaterialOption(0, "SIA 262:2013", "SIA 262:2013 03")>
<Serializable>
Public Class SIA2622013MaterialOption
  Inherits MaterialOptionBase

  Public Sub New()
    AddHandler TotalCollapseOption.PropertyChanged, AddressOf OnPropertyChanged
  End Sub

  Public ReadOnly Property TotalCollapseOption As New SIA2622013TotalCollapseMaterialOption

  Public Overrides Sub getValues(ByRef dictionary As IDictionary)
    TotalCollapseOption.getValues(dictionary)
  End Sub

  Public Overrides Sub setValues(ByVal dictionary As IDictionary)
    TotalCollapseOption.setValues(dictionary)
  End Sub

  Public Overrides Function GetXMLValues() As String
    Return TotalCollapseOption.GetXMLValues()
  End Function

  Public Overrides Sub SetXMLValues(xmlNode As System.Xml.XmlNode)
    TotalCollapseOption.SetXMLValues(xmlNode)
  End Sub

End Class
