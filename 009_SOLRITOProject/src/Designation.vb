' Designation texts for inside, outside and between, plus a count for between, with change
' notification and XML storage. Each setter raises an event named after the runtime type and the
' property only when the value differs. GetXMLValues writes one element per field, and
' SetXMLValues reads the same element names back from the node it is given.
Imports System.ComponentModel
Imports System.Xml
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Commons
Imports SellaVia.Data

<Serializable()> Public Class Designation
    Implements IModel, IDataXMLValues


    Public Sub New()


    End Sub
#Region "PropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements IModel.PropertyChanged

    Protected Sub OnPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub

    Protected Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub
#End Region

#Region "Public properties"
    Private _inside As String = String.Empty
    Public Property Inside() As String
        Get
            Return (_inside)
        End Get
        Set(ByVal value As String)

            If _inside <> value Then
                Me._inside = value
                OnPropertyChanged("Inside")
            End If
        End Set
    End Property
    Private _outside As String = String.Empty
    ''' <summary>
    ''' The lowercase names "outside" and "between" are also the XML element names and event names,
    ''' so renaming them changes the stored format.
    ''' </summary>
    Public Property outside() As String
        Get
            Return (_outside)
        End Get
        Set(ByVal value As String)
            If _outside <> value Then
                Me._outside = value
                OnPropertyChanged("outside")
            End If
        End Set
    End Property
    Private _between As String = String.Empty
    Public Property between() As String
        Get
            Return (_between)
        End Get
        Set(ByVal value As String)
            If _between <> value Then
                Me._between = value
                OnPropertyChanged("between")
            End If
        End Set
    End Property

    Private _NumBetween As Integer
    Public Property NumBetween() As Integer
        Get
            Return (_NumBetween)
        End Get
        Set(ByVal value As Integer)
            If _NumBetween <> value Then
                Me._NumBetween = value
                OnPropertyChanged("NumBetween")
            End If
        End Set
    End Property


#End Region

#Region "Public XML"

    ''' <summary>
    ''' Returns the XML values of this class
    ''' </summary>
    Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
        ' No wrapper element is written; Arrangement wraps this output in a Designation element.
        Return String.Empty &
                XML.ValueString("Inside", _inside) &
                XML.ValueString("outside", _outside) &
                XML.ValueString("between", _between) &
                XML.ValueString("NumBetween", _NumBetween.ToString)
    End Function

    ''' <summary>
    ''' Sets all values based on the Xml Node
    ''' </summary>
    ''' <param name="xmlNode">Xml Node</param>
    Public Sub SetXMLValues(xmlNode As System.Xml.XmlNode) Implements IDataXMLValues.SetXMLValues
        ' Unlike Arrangement, absent elements reset the fields to "" or 0 instead of keeping the
        ' current values. Fields are written directly, so no events are raised.
        If (Not xmlNode Is Nothing) Then
            _inside = XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("Inside"), "value", "")
            _outside = XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("outside"), "value", "")
            _between = XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("between"), "value", "")
            _NumBetween = XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("NumBetween"), "value", 0)
        End If
    End Sub

#End Region


End Class
