' Holds the inputs of one material option: four linear measurements, a ductility class, a
' reinforcement inclination and two flags. Scalar changes raise PropertyChanged through the base
' class. Each measurement object's own change events are caught by OnMeasurementPropertyChanged
' and re-raised with this type's name prefixed, so HDBMaterialOptions hears both kinds. The
' measurement setters keep these subscriptions in step by moving the handler from the old object
' to the new one, and OnDeserialized restores them after deserialization. Dictionary and XML
' round-trips express every length in millimetres.
Option Strict On
Option Explicit On
Option Infer Off

Imports SOLRITO.Contracts
Imports SellaVia
Imports System.Runtime.Serialization

<Serializable>
Public Class SIA2622013TotalCollapseMaterialOption
  Inherits MaterialOptionBase

#Region "1. Setup"

#Region "Fields"

  ''' <summary>
  ''' One of four measurement fields that getValues, setValues, GetXMLValues and SetXMLValues
  ''' dereference without checks, so all four must be non-Nothing; the constructor fills them.
  ''' </summary>
  Private m_dintX As IMeasurementProperty(Of Measurement.Linear)
  Private m_dintY As IMeasurementProperty(Of Measurement.Linear)
  Private m_sintX As IMeasurementProperty(Of Measurement.Linear)
  Private m_sintY As IMeasurementProperty(Of Measurement.Linear)
  ''' <summary>
  ''' The initial "" is replaced by "B" in the constructor, because field initializers run before
  ''' the constructor body.
  ''' </summary>
  Private m_ductilityClass As String = ""
  Private m_reinforcementInclination As Integer = 0
  ''' <summary>
  ''' Starts False and has no constructor assignment; SetXMLValues resets it to False whenever its
  ''' element is missing.
  ''' </summary>
  Private m_IsAsres_necessary As Boolean = False
  Private m_IsReinforcementInsteadSecuring As Boolean = False

#End Region

#Region "Construction and Destruction"

  ''' <summary>
  ''' Assigning through the setters attaches the forwarding handler to each new measurement object
  ''' at once, so later value changes are reported.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    Me.DintX = New MeasurementProperty(Of Measurement.Linear)("DintX")
    ' Each length starts at 250 mm, set through the unit-indexed Value; every other access in this
    ' class also uses millimetres.
    Me.DintX.Value(Measurement.Linear.mm) = 250.0
    Me.DintY = New MeasurementProperty(Of Measurement.Linear)("DintY")
    Me.DintY.Value(Measurement.Linear.mm) = 250.0
    Me.SintX = New MeasurementProperty(Of Measurement.Linear)("SintX")
    Me.SintX.Value(Measurement.Linear.mm) = 250.0
    Me.SintY = New MeasurementProperty(Of Measurement.Linear)("SintY")
    Me.SintY.Value(Measurement.Linear.mm) = 250.0
    ' "B" differs from the initial "", so this assignment is stored and raises PropertyChanged.
    Me.DuctilityClass = "B"
    ' 0 equals the field's initial 0, so the setter returns early and raises nothing.
    Me.ReinforcementInclination = 0
  End Sub

  ''' <summary>
  ''' Deserialization restores the fields directly, without running the constructor or the setters,
  ''' so the forwarding handlers are attached here. Fields restored as Nothing are skipped.
  ''' </summary>
  <OnDeserialized>
  Private Sub OnDeserialized(context As StreamingContext)
    If Not Me.m_dintX Is Nothing Then
      AddHandler DirectCast(Me.m_dintX, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
    End If
    If Not Me.m_dintY Is Nothing Then
      AddHandler DirectCast(Me.m_dintY, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
    End If
    If Not Me.m_sintX Is Nothing Then
      AddHandler DirectCast(Me.m_sintX, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
    End If
    If Not Me.m_sintY Is Nothing Then
      AddHandler DirectCast(Me.m_sintY, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
    End If
  End Sub

#End Region

#End Region


#Region "2. Properties"

#Region "Public"

  Public Property IsAsres_necessary As Boolean
    Get
      Return Me.m_IsAsres_necessary
    End Get
    Set(value As Boolean)
      ' Only a real change is stored and announced.
      If Me.m_IsAsres_necessary <> value Then
        Me.m_IsAsres_necessary = value

        Me.OnPropertyChanged("IsAsres_necessary")
      End If
    End Set
  End Property


  Public Property DintX As IMeasurementProperty(Of Measurement.Linear)
    Get
      Return Me.m_dintX
    End Get
    Set(value As IMeasurementProperty(Of Measurement.Linear))
      ' Detaching from the old object first keeps a discarded measurement from still forwarding
      ' its changes into this option.
      If Not Me.m_dintX Is Nothing Then
        RemoveHandler DirectCast(Me.m_dintX, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
      Me.m_dintX = value
      ' Raised on every assignment, even of the same object, unlike the scalar setters, which
      ' compare first. Re-assigning the same object removes and re-adds its handler, so it stays
      ' subscribed.
      Me.OnPropertyChanged("DintX")
      If Not Me.m_dintX Is Nothing Then
        AddHandler DirectCast(Me.m_dintX, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
    End Set
  End Property

  Public Property DintY As IMeasurementProperty(Of Measurement.Linear)
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.m_dintY
    End Get
    Set(value As IMeasurementProperty(Of Measurement.Linear))
      If Not Me.m_dintY Is Nothing Then
        RemoveHandler DirectCast(Me.m_dintY, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
      Me.m_dintY = value
      Me.OnPropertyChanged("DintY")
      If Not Me.m_dintY Is Nothing Then
        AddHandler DirectCast(Me.m_dintY, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
    End Set
  End Property

  Public Property SintX As IMeasurementProperty(Of Measurement.Linear)
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.m_sintX
    End Get
    Set(value As IMeasurementProperty(Of Measurement.Linear))
      If Not Me.m_sintX Is Nothing Then
        RemoveHandler DirectCast(Me.m_sintX, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
      Me.m_sintX = value
      Me.OnPropertyChanged("SintX")
      If Not Me.m_sintX Is Nothing Then
        AddHandler DirectCast(Me.m_sintX, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
    End Set
  End Property

  Public Property SintY As IMeasurementProperty(Of Measurement.Linear)
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.m_sintY
    End Get
    Set(value As IMeasurementProperty(Of Measurement.Linear))
      If Not Me.m_sintY Is Nothing Then
        RemoveHandler DirectCast(Me.m_sintY, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
      Me.m_sintY = value
      Me.OnPropertyChanged("SintY")
      If Not Me.m_sintY Is Nothing Then
        AddHandler DirectCast(Me.m_sintY, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnMeasurementPropertyChanged
      End If
    End Set
  End Property


  Public Property DuctilityClass As String
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.m_ductilityClass
    End Get
    Set(value As String)
      ' VB's string "=" treats Nothing and "" as equal, so assigning Nothing while the class is ""
      ' is ignored and raises nothing.
      If value = Me.m_ductilityClass Then
        Return
      End If
      Me.m_ductilityClass = value

      Me.OnPropertyChanged("DuctilityClass")
    End Set
  End Property

  Public Property ReinforcementInclination As Integer
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.m_reinforcementInclination
    End Get
    Set(value As Integer)
      ' For example, setting 45 over 0 stores it and raises "ReinforcementInclination", while
      ' setting 0 again does nothing.
      If value = Me.m_reinforcementInclination Then
        Return
      End If
      Me.m_reinforcementInclination = value

      Me.OnPropertyChanged("ReinforcementInclination")
    End Set
  End Property

  Public Property IsReinforcementInsteadSecuring As Boolean
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return Me.m_IsReinforcementInsteadSecuring
    End Get
    Set(value As Boolean)
      If value = Me.m_IsReinforcementInsteadSecuring Then
        Return
      End If
      Me.m_IsReinforcementInsteadSecuring = value

      Me.OnPropertyChanged("IsReinforcementInsteadSecuring")
    End Set
  End Property
#End Region

#End Region

#Region "3. Methods"

#Region "Public"

  ''' <summary>
  ''' Lengths are read in millimetres as Double, so a fresh instance stores 250.0 under the full
  ''' type name followed by ".DintX". Each existing key is removed before Add because
  ''' IDictionary.Add throws on a duplicate, and this makes repeated calls overwrite.
  ''' </summary>
  Public Overrides Sub getValues(ByRef dictionary As System.Collections.IDictionary)
    If dictionary.Contains(Me.GetType().ToString() & ".DintX") Then dictionary.Remove(Me.GetType().ToString() & ".DintX")
    dictionary.Add(Me.GetType().ToString() & ".DintX", Me.DintX.Value(Measurement.Linear.mm))
    If dictionary.Contains(Me.GetType().ToString() & ".DintY") Then dictionary.Remove(Me.GetType().ToString() & ".DintY")
    dictionary.Add(Me.GetType().ToString() & ".DintY", Me.DintY.Value(Measurement.Linear.mm))
    If dictionary.Contains(Me.GetType().ToString() & ".SintX") Then dictionary.Remove(Me.GetType().ToString() & ".SintX")
    dictionary.Add(Me.GetType().ToString() & ".SintX", Me.SintX.Value(Measurement.Linear.mm))
    If dictionary.Contains(Me.GetType().ToString() & ".SintY") Then dictionary.Remove(Me.GetType().ToString() & ".SintY")
    dictionary.Add(Me.GetType().ToString() & ".SintY", Me.SintY.Value(Measurement.Linear.mm))
    If dictionary.Contains(Me.GetType().ToString() & ".DuctilityClass") Then dictionary.Remove(Me.GetType().ToString() & ".DuctilityClass")
    dictionary.Add(Me.GetType().ToString() & ".DuctilityClass", Me.DuctilityClass)
    If dictionary.Contains(Me.GetType().ToString() & ".ReinforcementInclination") Then dictionary.Remove(Me.GetType().ToString() & ".ReinforcementInclination")
    dictionary.Add(Me.GetType().ToString() & ".ReinforcementInclination", Me.ReinforcementInclination)
    If dictionary.Contains(Me.GetType().ToString() & ".IsReinforcementInsteadSecuring") Then dictionary.Remove(Me.GetType().ToString() & ".IsReinforcementInsteadSecuring")
    dictionary.Add(Me.GetType().ToString() & ".IsReinforcementInsteadSecuring", Me.IsReinforcementInsteadSecuring)
    If dictionary.Contains(Me.GetType().ToString() & ".IsAsres_necessary") Then dictionary.Remove(Me.GetType().ToString() & ".IsAsres_necessary")
    dictionary.Add(Me.GetType().ToString() & ".IsAsres_necessary", Me.IsAsres_necessary)

  End Sub

  ''' <summary>
  ''' Values are converted with CDbl, CStr, CInt and CBool, so entries may be strings or other
  ''' convertible types. Lengths are written in millimetres into the existing measurement objects,
  ''' which keeps the same instances and their attached handlers. Any change those objects report
  ''' then arrives through OnMeasurementPropertyChanged. Absent keys leave the property unchanged.
  ''' </summary>
  Public Overrides Sub setValues(ByVal dictionary As System.Collections.IDictionary)
    If dictionary.Contains(Me.GetType().ToString() & ".DintX") Then Me.DintX.Value(Measurement.Linear.mm) = CDbl(dictionary(Me.GetType().ToString() & ".DintX"))
    If dictionary.Contains(Me.GetType().ToString() & ".DintY") Then Me.DintY.Value(Measurement.Linear.mm) = CDbl(dictionary(Me.GetType().ToString() & ".DintY"))
    If dictionary.Contains(Me.GetType().ToString() & ".SintX") Then Me.SintX.Value(Measurement.Linear.mm) = CDbl(dictionary(Me.GetType().ToString() & ".SintX"))
    If dictionary.Contains(Me.GetType().ToString() & ".SintY") Then Me.SintY.Value(Measurement.Linear.mm) = CDbl(dictionary(Me.GetType().ToString() & ".SintY"))
    If dictionary.Contains(Me.GetType().ToString() & ".DuctilityClass") Then Me.DuctilityClass = CStr(dictionary(Me.GetType().ToString() & ".DuctilityClass"))
    If dictionary.Contains(Me.GetType().ToString() & ".ReinforcementInclination") Then Me.ReinforcementInclination = CInt(dictionary(Me.GetType().ToString() & ".ReinforcementInclination"))
    If dictionary.Contains(Me.GetType().ToString() & ".IsReinforcementInsteadSecuring") Then Me.IsReinforcementInsteadSecuring = CBool(dictionary(Me.GetType().ToString() & ".IsReinforcementInsteadSecuring"))
    If dictionary.Contains(Me.GetType().ToString() & ".IsAsres_necessary") Then Me.IsAsres_necessary = CBool(dictionary(Me.GetType().ToString() & ".IsAsres_necessary"))
  End Sub


  Public Overrides Function GetXMLValues() As String
    ' One element per setting, in a fixed order; lengths are written in millimetres, so a default
    ' DintX of 250.0 is written as "250".
    Return String.Empty &
     SellaVia.XML.ValueString("DintX", Me.DintX.Value(Measurement.Linear.mm).ToString()) &
     SellaVia.XML.ValueString("DintY", Me.DintY.Value(Measurement.Linear.mm).ToString()) &
     SellaVia.XML.ValueString("SintX", Me.SintX.Value(Measurement.Linear.mm).ToString()) &
     SellaVia.XML.ValueString("SintY", Me.SintY.Value(Measurement.Linear.mm).ToString()) &
     SellaVia.XML.ValueString("DuctilityClass", Me.DuctilityClass.ToString()) &
     SellaVia.XML.ValueString("ReinforcementInclination", Me.ReinforcementInclination.ToString()) &
     SellaVia.XML.ValueString("IsReinforcementInsteadSecuring", Me.IsReinforcementInsteadSecuring.ToString()) &
     SellaVia.XML.ValueString("IsAsres_necessary", Me.m_IsAsres_necessary.ToString())
  End Function

  Public Overrides Sub SetXMLValues(ByVal xmlNode As System.Xml.XmlNode)
    If xmlNode Is Nothing Then
      Return
    End If

    ' The current value is passed as fallback, so a missing element keeps it; with no DintX
    ' element, a fresh instance stays at 250 mm.
    Me.DintX.Value(Measurement.Linear.mm) = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("DintX"), "value", Me.DintX.Value(Measurement.Linear.mm))
    Me.DintY.Value(Measurement.Linear.mm) = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("DintY"), "value", Me.DintY.Value(Measurement.Linear.mm))
    Me.SintX.Value(Measurement.Linear.mm) = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("SintX"), "value", Me.SintX.Value(Measurement.Linear.mm))
    Me.SintY.Value(Measurement.Linear.mm) = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("SintY"), "value", Me.SintY.Value(Measurement.Linear.mm))
    ' These go through the setters, so loaded values that differ raise PropertyChanged, unlike
    ' NORMaterialOptions, which writes its fields directly.
    Me.DuctilityClass = SellaVia.XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("DuctilityClass"), "value", Me.DuctilityClass)
    Me.ReinforcementInclination = SellaVia.XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("ReinforcementInclination"), "value", Me.ReinforcementInclination)
    Me.IsReinforcementInsteadSecuring = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsReinforcementInsteadSecuring"), "value", Me.IsReinforcementInsteadSecuring)
    ' Unlike the lines above, the fallback here is False, so a missing element clears this flag
    ' instead of keeping its current value.
    Me.IsAsres_necessary = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsAsres_necessary"), "value", False)

  End Sub


#End Region

#Region "Protected"

#Region "Methods"

  ''' <summary>
  ''' The sender stays the measurement object, and the name is only e.PropertyName with this type's
  ''' prefix. For example, a change reported as "X" arrives as
  ''' "SIA2622013TotalCollapseMaterialOption.X" whichever of the four lengths raised it, so
  ''' listeners tell the lengths apart by sender.
  ''' </summary>
  Protected Sub OnMeasurementPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    OnPropertyChanged(sender, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.[GetType]().Name, e.PropertyName)))
  End Sub

#End Region

#End Region

#End Region

End Class
