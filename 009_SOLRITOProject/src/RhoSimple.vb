' Holds two directly entered reinforcement ratios, Rho and RhoY, both starting at 1.0, and exposes
' them through IRho with no calculation or rounding. GetRoh and GetRohX both return Rho, and
' GetRohY returns RhoY. The values round-trip through a <Reinf_rho> element that holds one child
' per ratio.
Option Explicit On
Option Infer Off
Imports System.ComponentModel

Imports SOLRITO.Contracts
Imports SellaVia

<Serializable>
Public Class rhoSimple
    Implements IRho

#Region "Felder"
    Dim _rho As Double = 1.0
    Dim _rhoY As Double = 1.0
#End Region
#Region "Eigenschaften"
    ''' <summary>
    ''' <roh>Reinforcement ratio</roh>
    ''' </summary>
    Public Property Rho As Double
        Get
            Return _rho
        End Get
        Set(value As Double)
            ' Exact comparison, so only a real change raises PropertyChanged, named
            ' "rhoSimple.Rho" for this class.
            If _rho <> value Then
                _rho = value : OnPropertyChanged("Rho")
            End If
        End Set
    End Property
    ''' <summary>
    ''' <roh_y>Reinforcement ratio</roh_y>
    ''' </summary>
    Public Property RhoY As Double
        Get
            Return _rhoY
        End Get
        Set(value As Double)
            If _rhoY <> value Then
                _rhoY = value : OnPropertyChanged("RhoY")
            End If
        End Set
    End Property
#End Region
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub OnPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.[GetType]().Name, info)))
    End Sub
    Protected Sub OnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub
    Public Function GetXMLValues() As String Implements SellaVia.Data.IDataXMLValues.GetXMLValues
        Dim XMLString As String = ""
        ' Double.ToString with no arguments formats with the current culture.
        XMLString = "<Reinf_rho>" & SellaVia.XML.ValueString("Rho", _rho.ToString)
        XMLString = XMLString & SellaVia.XML.ValueString("RhoY", _rhoY.ToString)
        XMLString = XMLString & "</Reinf_rho>"
        Return XMLString.ToString
    End Function

    Public Sub SetXMLValues(ByVal xmlNode As System.Xml.XmlNode) Implements SellaVia.Data.IDataXMLValues.SetXMLValues
        ' Expects the parent of <Reinf_rho>, because GetXMLValues writes that wrapper itself. If
        ' no Reinf_rho child exists, both ratios keep their current values. The node passed in
        ' must not be Nothing.
        xmlNode = xmlNode.SelectSingleNode("Reinf_rho")
        If xmlNode IsNot Nothing Then
            ' Fields are written directly, so loading raises no PropertyChanged; 1.0 is passed as
            ' the default for a missing child.
            _rho = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("Rho"), "value", 1.0)
            _rhoY = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("RhoY"), "value", 1.0)
        End If
    End Sub

    Public Function GetRoh() As Double Implements IRho.GetRoh
        Return _rho
    End Function

    Public Function GetRohX() As Double Implements IRho.GetRohX
        Return _rho
    End Function

    Public Function GetRohY() As Double Implements IRho.GetRohY
        Return _rhoY
    End Function
End Class
