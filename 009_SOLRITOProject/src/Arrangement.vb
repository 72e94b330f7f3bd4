' Model for an arrangement that holds a Combinations object, a Designation, an HDBArt value, a
' Z-arrangement choice, a safe-arrangement flag and an anchor choice, with change notification and
' an XML round trip. The handler added in the constructor forwards change events from Combinations
' unchanged. Its own setters raise events prefixed with the runtime type name and also drop that
' name from the missing-property list. FillComponentList stores the design code and geometry case
' it passes on, and SetIsBladeColumn reuses them, so FillComponentList must run before it.
Imports System.ComponentModel
Imports System.Xml
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Commons
Imports SellaVia.Data

<Serializable()> _
Public Class Arrangement
    Inherits AMissingPropertyBase
    Implements IModel, IDataXMLValues

    <NonSerialized()>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements IModel.PropertyChanged

    Public Sub New()
        ' Field initializers run before this body, so _Combinations already exists when the
        ' handler is attached.
        AddHandler DirectCast(_Combinations, INotifyPropertyChanged).PropertyChanged, AddressOf Arrangement_PropertyChanged
    End Sub

    Protected Sub OnPropertyChanged(info As String)

        ' A property assigned through a setter is no longer reported as missing from the loaded
        ' XML.
        If Me.m_missingProperties.Contains(info) Then
            Me.m_missingProperties.Remove(info)
        End If

        ' For example, setting Art on an Arrangement raises "Arrangement.Art".
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub
    Protected Sub OnPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub


#Region "Public properties"
    Private _Combinations As Combinations = New Combinations
    Public ReadOnly Property Combinations() As Combinations
        Get
            Return (_Combinations)
        End Get

    End Property

    Private _Designation As Designation = New Designation
    Public ReadOnly Property Designation As Designation
        Get
            Return _Designation
        End Get
    End Property


    Private _Art As SOLRITO.Contracts.EnumDictionary.HDBArt
    Public Property Art() As SOLRITO.Contracts.EnumDictionary.HDBArt
        Get

            Return (_Art)
        End Get
        Set(ByVal value As SOLRITO.Contracts.EnumDictionary.HDBArt)
            If _Art <> value Then
                _Art = value
                OnPropertyChanged("Art")
            End If
        End Set
    End Property

    Private m_hdbZArangement As EHdbZArrangement = EHdbZArrangement.FixedAxis_HdbZOnAxis
    Public Property HdbZArrangement() As EHdbZArrangement
        Get
            Return (m_hdbZArangement)
        End Get
        Set(ByVal value As EHdbZArrangement)
            If m_hdbZArangement <> value Then
                m_hdbZArangement = value
                OnPropertyChanged("HdbZArrangement")
            End If
        End Set
    End Property

    Private _isSafeArrangement As Boolean
    Public Property IsSafeArrangement As Boolean
        Get
            Return _isSafeArrangement
        End Get
        Set(value As Boolean)
            ' Unlike the other setters, this one raises no change event and leaves the
            ' missing-property list untouched.
            If _isSafeArrangement <> value Then _isSafeArrangement = value
        End Set
    End Property


    Private _anchorChoice As String = "auto"
    Public Property AnchorChoice As String
        Get
            Return _anchorChoice
        End Get
        Set(value As String)
            If _anchorChoice <> value Then
                _anchorChoice = value
                OnPropertyChanged("AnchorChoice")
            End If

        End Set
    End Property

    Private _IsBladeColumn As Boolean
    Public Property IsBladeColumn As Boolean
        Get
            Return _IsBladeColumn
        End Get
        Private Set(value As Boolean)
            If _IsBladeColumn <> value Then
                _IsBladeColumn = value
                OnPropertyChanged("IsBladeColumn")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds the component list for the blade-column case: one blade side gives geometry case 2,
    ''' both sides give 4, and neither falls back to the stored geometry case. A change event for
    ''' the options list is raised only when some option from before the rebuild is gone; options
    ''' that were only added raise nothing.
    ''' </summary>
    Public Sub SetIsBladeColumn(isABladeColumn As Boolean, isBBladeColumn As Boolean)
        ' ToList takes a copy of the options before the refill, so there is something to compare
        ' against afterwards.
        Dim std As List(Of String) = Me.Combinations.ListOfArrangementOptions.ToList
        If isABladeColumn Or isBBladeColumn Then
            Dim newGeometryCase As Integer = 2
            If isABladeColumn And isBBladeColumn Then newGeometryCase = 4
            _Combinations.FillComponentList(_currentDesignCode, newGeometryCase)
        Else
            _Combinations.FillComponentList(_currentDesignCode, _currentGeometryCase)
        End If
        ' The property goes through its private setter, which raises "IsBladeColumn" only on an
        ' actual change.
        IsBladeColumn = isABladeColumn Or isBBladeColumn

        If std.Except(Me.Combinations.ListOfArrangementOptions).Any Then
            OnPropertyChanged("Combinations.ListOfArrangementOptions")
        End If
    End Sub

    Private _currentDesignCode As String
    Private _currentGeometryCase As Integer
    ''' <summary>
    ''' The stored arguments let SetIsBladeColumn refill the list later with the same design code.
    ''' </summary>
    Public Sub FillComponentList(designCode As String, geometryCase As Integer)
        _currentDesignCode = designCode
        _currentGeometryCase = geometryCase
        _Combinations.FillComponentList(designCode, geometryCase)
    End Sub
#End Region

    Private Sub Arrangement_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        OnPropertyChanged(sender, e)
    End Sub

#Region "Public XML"

    ''' <summary>
    ''' Returns the XML values of this class
    ''' </summary>
    Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
        ' Combinations and Designation are wrapped in elements of the same name, which
        ' SetXMLValues selects again. IsSafeArrangement is written through Boolean.ToString as
        ' "True" or "False".
        Return String.Empty &
                "<Combinations>" & _Combinations.GetXMLValues & "</Combinations>" &
                "<Designation>" & _Designation.GetXMLValues & "</Designation>" &
                XML.ValueString("Art", _Art.ToString) &
                XML.ValueString("HdbZArrangement", Me.m_hdbZArangement.ToString) &
                XML.ValueString("IsSafeArrangement", _isSafeArrangement.ToString) &
                XML.ValueString("AnchorChoice", _anchorChoice)
    End Function

    ''' <summary>
    ''' Sets all values based on the Xml Node
    ''' </summary>
    ''' <param name="xmlNode">Xml Node</param>
    Public Sub SetXMLValues(xmlNode As System.Xml.XmlNode) Implements IDataXMLValues.SetXMLValues
        ' A Nothing node leaves every value unchanged.
        If (Not xmlNode Is Nothing) Then
            Dim exists As Boolean = False

            _Combinations.SetXMLValues(xmlNode.SelectSingleNode("Combinations"))
            _Designation.SetXMLValues(xmlNode.SelectSingleNode("Designation"))
            ' Current values serve as defaults, so absent entries keep them and are recorded as
            ' missing. Fields are written directly, so reading raises no change events.
            _Art = Me.ParseEnum(Of SOLRITO.Contracts.EnumDictionary.HDBArt)(xmlNode, "Art", _Art, exists)
            Me.m_hdbZArangement = Me.ParseEnum(Of SOLRITO.Contracts.EHdbZArrangement)(xmlNode, "HdbZArrangement", Me.m_hdbZArangement, exists)

            _isSafeArrangement = Me.GetXMLAttribut(Of Boolean)(xmlNode, "IsSafeArrangement", _isSafeArrangement, exists)
            _anchorChoice = Me.GetXMLAttribut(Of String)(xmlNode, "AnchorChoice", _anchorChoice, exists)
            ' The stored anchor values "10" and "18" are read back as "auto".
            If _anchorChoice = "10" Or _anchorChoice = "18" Then _anchorChoice = "auto"
        End If
    End Sub

#End Region

End Class
