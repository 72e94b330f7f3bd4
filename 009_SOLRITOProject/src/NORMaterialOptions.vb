''' <summary>
''' Three yes/no aggregate settings, tagged for the design codes "All" and "ETANOR" with order 0.
''' Each setter raises a PropertyChanged prefixed with the type name, and only when the value really
''' changes. getValues and setValues copy the settings to and from a dictionary keyed by the
''' namespace-qualified type name. GetXMLValues and SetXMLValues write one element per setting and
''' read each one back from its "value" attribute.
''' </summary>
<HDBMaterialOption(0, "All", "ETANOR")>
<Serializable>
Public Class NORMaterialOptions
  Inherits MaterialOptionBase

#Region "1. Setup"

#Region "Fields"

  Private m_IsMaximumAggregateSizeD_maxLittle16mm As Boolean

  Private m_IsCourseAggregateAmountLittle50Procent As Boolean

  Private m_IsSoftRockAsCoarseAggregate As Boolean

#End Region

#Region "Construction and Destruction"

#End Region

#End Region

#Region "2. Properties"

#Region "Public"

  Public Property IsMaximumAggregateSizeD_maxLittle16mm As Boolean
    Get
      Return m_IsMaximumAggregateSizeD_maxLittle16mm
    End Get
    Set(value As Boolean)
      ' An equal value returns early, so assigning the same flag again raises no event; the other
      ' two setters follow the same rule.
      If value = m_IsMaximumAggregateSizeD_maxLittle16mm Then
        Return
      End If
      m_IsMaximumAggregateSizeD_maxLittle16mm = value

      OnPropertyChanged("IsMaximumAggregateSizeD_maxLittle16mm")
    End Set
  End Property

  Public Property IsCourseAggregateAmountLittle50Procent As Boolean
    Get
      Return m_IsCourseAggregateAmountLittle50Procent
    End Get
    Set(value As Boolean)
      If value = m_IsCourseAggregateAmountLittle50Procent Then
        Return
      End If
      m_IsCourseAggregateAmountLittle50Procent = value

      OnPropertyChanged("IsCourseAggregateAmountLittle50Procent")
    End Set
  End Property

  Public Property IsSoftRockAsCoarseAggregate As Boolean
    Get
      Return m_IsSoftRockAsCoarseAggregate
    End Get
    Set(value As Boolean)
      If value = m_IsSoftRockAsCoarseAggregate Then
        Return
      End If
      m_IsSoftRockAsCoarseAggregate = value

      OnPropertyChanged("IsSoftRockAsCoarseAggregate")
    End Set
  End Property


#End Region

#End Region

#Region "3. Methods"

#Region "Public"

  ''' <summary>
  ''' Keys use GetType().ToString(), the namespace-qualified name, unlike event names, which use
  ''' only the short type name. An existing key is removed first because IDictionary.Add throws on a
  ''' duplicate key. The result is that repeated calls overwrite values instead of failing.
  ''' </summary>
  Public Overrides Sub getValues(ByRef dictionary As IDictionary)
    If dictionary.Contains(Me.GetType().ToString() & ".IsMaximumAggregateSizeD_maxLittle16mm") Then dictionary.Remove(Me.GetType().ToString() & ".IsMaximumAggregateSizeD_maxLittle16mm")
    dictionary.Add(Me.GetType().ToString() & ".IsMaximumAggregateSizeD_maxLittle16mm", Me.IsMaximumAggregateSizeD_maxLittle16mm)
    If dictionary.Contains(Me.GetType().ToString() & ".IsCourseAggregateAmountLittle50Procent") Then dictionary.Remove(Me.GetType().ToString() & ".IsCourseAggregateAmountLittle50Procent")
    dictionary.Add(Me.GetType().ToString() & ".IsCourseAggregateAmountLittle50Procent", Me.IsCourseAggregateAmountLittle50Procent)
    If dictionary.Contains(Me.GetType().ToString() & ".IsSoftRockAsCoarseAggregate") Then dictionary.Remove(Me.GetType().ToString() & ".IsSoftRockAsCoarseAggregate")
    dictionary.Add(Me.GetType().ToString() & ".IsSoftRockAsCoarseAggregate", Me.IsSoftRockAsCoarseAggregate)
  End Sub

  ''' <summary>
  ''' Only keys that are present are applied, and they go through the properties, so each flag that
  ''' changes raises PropertyChanged. CBool accepts convertible values such as the string "True" or
  ''' the number 1 as well as Booleans. Absent keys leave the flag as it is.
  ''' </summary>
  Public Overrides Sub setValues(ByVal dictionary As IDictionary)
    If dictionary.Contains(Me.GetType().ToString() & ".IsMaximumAggregateSizeD_maxLittle16mm") Then Me.IsMaximumAggregateSizeD_maxLittle16mm = CBool(dictionary(Me.GetType().ToString() & ".IsMaximumAggregateSizeD_maxLittle16mm"))
    If dictionary.Contains(Me.GetType().ToString() & ".IsCourseAggregateAmountLittle50Procent") Then Me.IsCourseAggregateAmountLittle50Procent = CBool(dictionary(Me.GetType().ToString() & ".IsCourseAggregateAmountLittle50Procent"))
    If dictionary.Contains(Me.GetType().ToString() & ".IsSoftRockAsCoarseAggregate") Then Me.IsSoftRockAsCoarseAggregate = CBool(dictionary(Me.GetType().ToString() & ".IsSoftRockAsCoarseAggregate"))
  End Sub

  ''' <summary>
  ''' Boolean.ToString writes "True" or "False" for each flag, in a fixed order.
  ''' </summary>
  Public Overrides Function GetXMLValues() As String
    Dim sb As New Text.StringBuilder()

    sb.Append(SellaVia.XML.ValueString("IsMaximumAggregateSizeD_maxLittle16mm", Me.m_IsMaximumAggregateSizeD_maxLittle16mm.ToString()))
    sb.Append(SellaVia.XML.ValueString("IsCourseAggregateAmountLittle50Procent", Me.m_IsCourseAggregateAmountLittle50Procent.ToString()))
    sb.Append(SellaVia.XML.ValueString("IsSoftRockAsCoarseAggregate", Me.m_IsSoftRockAsCoarseAggregate.ToString()))
    Return sb.ToString()
  End Function

  Public Overrides Sub SetXMLValues(xmlNode As System.Xml.XmlNode)
    If xmlNode Is Nothing Then
      Return
    End If


    ' Writes the fields directly, bypassing the setters, so loading raises no PropertyChanged. A
    ' missing element falls back to the passed False, not to the current value. For example, a
    ' flag that was True becomes False when its element is absent.
    Me.m_IsMaximumAggregateSizeD_maxLittle16mm = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsMaximumAggregateSizeD_maxLittle16mm"), "value", False)
    Me.m_IsCourseAggregateAmountLittle50Procent = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsCourseAggregateAmountLittle50Procent"), "value", False)
    Me.m_IsSoftRockAsCoarseAggregate = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsSoftRockAsCoarseAggregate"), "value", False)
  End Sub

#End Region

#Region "Protected"


#Region "Construction and Destruction"

  ''' <summary>
  ''' Parameterless; all three flags start False.
  ''' </summary>
  Public Sub New()

  End Sub


#End Region

#End Region

#End Region

End Class
