' Holds the material options for one design code and geometry case, rebuilt by FillComponentList
' from HDBMatreialOptionFactory. Each option that is an IModel has its PropertyChanged wired to
' this object, which re-raises the event unchanged, so a single subscriber here hears every
' option. GetXMLValues wraps the options' fragments in one MaterialOptions element. SetXMLValues
' hands that same element to every option, and each option picks out its own elements by name.
Option Strict On
Option Explicit On
Option Infer Off

Imports SellaVia.Common
Imports SellaVia.Data
Imports SOLRITO.Contracts

<Serializable, System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Class HDBMaterialOptions
  Implements IDataXMLValues
  Implements SellaVia.Common.IModel

#Region "1. Setup"

#Region "Fields"

  Private _MaterialOptions As New CloneList(Of IMaterialOption)

#End Region

#Region "Construction and Destruction"

#End Region

#End Region

#Region "2. Properties"

#Region "Public"

  Public ReadOnly Property MaterialOptions As CloneList(Of IMaterialOption)
    Get
      Return _MaterialOptions
    End Get
  End Property

#End Region

#Region "Protected"

#End Region

#Region "Private"

#End Region

#End Region

#Region "3. Methods"

#Region "Public"

#Region "Events"

  ''' <summary>
  ''' Passes the option's sender and args straight through, so listeners see the option as sender
  ''' and a type-prefixed name such as "NORMaterialOptions.IsSoftRockAsCoarseAggregate".
  ''' </summary>
  Private Sub CalcOptions_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    OnPropertyChanged(sender, e)
  End Sub

#End Region

  Public Sub FillComponentList(designCode As String, geometryCase As Integer)
    FillComponentList(designCode, geometryCase, False)
  End Sub

  ''' <summary>
  ''' Detaches from the old options before replacing them so they stop forwarding into this object;
  ''' a Nothing from the factory leaves the list Nothing.
  ''' </summary>
  Public Sub FillComponentList(designCode As String, geometryCase As Integer, [dynamic] As Boolean)
    If Not _MaterialOptions Is Nothing Then
      For i As Integer = 0 To _MaterialOptions.Count - 1
        If TypeOf (_MaterialOptions(i)) Is IModel Then
          RemoveHandler DirectCast(_MaterialOptions(i), System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.CalcOptions_PropertyChanged
        End If
      Next
      _MaterialOptions.Clear()
    End If
    _MaterialOptions = HDBMatreialOptionFactory.FillList(designCode, geometryCase, [dynamic])
    If Not _MaterialOptions Is Nothing Then
      ' Handlers are attached to the elements of the cloned list, not to the list object the
      ' factory returned.
      _MaterialOptions = _MaterialOptions.Clone()
      For i As Integer = 0 To _MaterialOptions.Count - 1
        If TypeOf (_MaterialOptions(i)) Is IModel Then
          AddHandler DirectCast(_MaterialOptions(i), System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.CalcOptions_PropertyChanged
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Returns the first option assignable to T in list order, or Nothing when the list is Nothing or
  ''' holds no such option.
  ''' </summary>
  Public Function GetMaterialOption(Of T As IMaterialOption)() As T

    If _MaterialOptions Is Nothing Then
      Return Nothing
    End If
    For i As Integer = 0 To _MaterialOptions.Count - 1
      If TypeOf (_MaterialOptions(i)) Is T Then
        Return DirectCast(_MaterialOptions(i), T)
      End If
    Next
    Return Nothing
  End Function

  Public Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
    Dim sReturn As String = String.Empty

    sReturn &= "<MaterialOptions>"
    For i As Integer = 0 To _MaterialOptions.Count - 1
      ' Each option must implement IDataXMLValues for this cast; fragments are concatenated in
      ' list order.
      sReturn &= DirectCast(_MaterialOptions(i), IDataXMLValues).GetXMLValues()
    Next
    sReturn &= "</MaterialOptions>"
    Return sReturn
  End Function

  Public Sub SetXMLValues(ByVal xmlNode As System.Xml.XmlNode) Implements IDataXMLValues.SetXMLValues
    If xmlNode Is Nothing Then
      Return
    End If
    ' Node is Nothing when no MaterialOptions child exists; NORMaterialOptions and
    ' SIA2622013TotalCollapseMaterialOption then return without changing anything.
    Dim node As System.Xml.XmlNode = xmlNode.SelectSingleNode("MaterialOptions")

    If Not _MaterialOptions Is Nothing Then
      For i As Integer = 0 To _MaterialOptions.Count - 1
        If TypeOf (_MaterialOptions(i)) Is IModel Then
          RemoveHandler DirectCast(_MaterialOptions(i), System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.CalcOptions_PropertyChanged
        End If
      Next
    End If
    If Not _MaterialOptions Is Nothing Then
      ' Handlers were removed above and are attached again to the elements of the clone, so
      ' forwarding follows the list actually kept.
      _MaterialOptions = _MaterialOptions.Clone()
      For i As Integer = 0 To _MaterialOptions.Count - 1
        If TypeOf (_MaterialOptions(i)) Is IModel Then
          AddHandler DirectCast(_MaterialOptions(i), System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.CalcOptions_PropertyChanged
        End If
      Next
      For i As Integer = 0 To _MaterialOptions.Count - 1
        ' Every option reads from the same node, so two options using the same element name would
        ' both take that value.
        DirectCast(_MaterialOptions(i), IDataXMLValues).SetXMLValues(node)
      Next
    End If
  End Sub

#End Region

#Region "Protected"

  ''' <summary>
  ''' Prefixes the runtime type's short name, e.g. "Foo" becomes "HDBMaterialOptions.Foo".
  ''' </summary>
  Protected Sub OnPropertyChanged(ByVal info As String)
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
  End Sub

  Protected Sub OnPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(sender, e)
  End Sub

#End Region

#End Region

#Region "Events"

  Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements SellaVia.Common.IModel.PropertyChanged

#End Region

End Class
