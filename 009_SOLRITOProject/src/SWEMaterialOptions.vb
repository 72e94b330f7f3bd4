''' <summary>
''' The material option of SWE: the safety class of the structure, class 3 unless set.
''' </summary>
<HDBMaterialOption(0, "SWE")>
<Serializable>
Public Class SWEMaterialOptions
  Inherits MaterialOptionBase

  Public Enum eSweSafetyClass
    Klasse_1 = 1
    Klasse_2 = 2
    Klasse_3 = 3
  End Enum

  ''' <summary>
  ''' Class 3 is also the default passed when SetXMLValues reads the file, so a new option and one
  ''' loaded from a file without the element both start with class 3.
  ''' </summary>
  Private m_SafetyClass As eSweSafetyClass = eSweSafetyClass.Klasse_3

  Public Property SafetyClass As eSweSafetyClass
    Get
      Return m_SafetyClass
    End Get
    Set(value As eSweSafetyClass)
      ' An equal value returns early, so assigning the current class raises no PropertyChanged.
      If value = m_SafetyClass Then
        Return
      End If
      m_SafetyClass = value

      OnPropertyChanged("SafetyClass")
    End Set
  End Property

  Public Overrides Sub getValues(ByRef dictionary As IDictionary)
    ' The key is the runtime type's full name plus ".SafetyClass". An old entry is removed first
    ' because IDictionary.Add throws on a key that is already there.
    If dictionary.Contains(Me.GetType().ToString() & ".SafetyClass") Then dictionary.Remove(Me.GetType().ToString() & ".SafetyClass")
    dictionary.Add(Me.GetType().ToString() & ".SafetyClass", Me.SafetyClass)
  End Sub

  Public Overrides Sub setValues(ByVal dictionary As IDictionary)
    ' This goes through the property, so a changed class raises PropertyChanged. A missing key
    ' keeps the current class.
    If dictionary.Contains(Me.GetType().ToString() & ".SafetyClass") Then Me.SafetyClass = CType(dictionary(Me.GetType().ToString() & ".SafetyClass"), eSweSafetyClass)
  End Sub

  Public Overrides Function GetXMLValues() As String
    ' The class is written as its number, e.g. Klasse_2 as "2".
    Return SellaVia.XML.ValueString("SafetyClass", CInt(Me.m_SafetyClass).ToString())
  End Function

  Public Overrides Sub SetXMLValues(xmlNode As System.Xml.XmlNode)
    If xmlNode Is Nothing Then
      Return
    End If
    ' This writes the field directly, so loading raises no PropertyChanged.
    Me.m_SafetyClass = CType(SellaVia.XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("SafetyClass"), "value", CInt(eSweSafetyClass.Klasse_3)), eSweSafetyClass)
  End Sub

  Public Sub New()

  End Sub

End Class
