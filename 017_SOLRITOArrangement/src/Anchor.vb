' Represents one anchor: its four integer dimensions (da, dk, ha, hk), a spacing Distance and an
' HDBArt type. The long constructor derives hk from da through a fixed table, and the short
' constructor defaults dk from da. GetXMLValues and SetXMLValues write and read Distance, da, dk
' and ha under the element names Distance, Diameter, HeadDiameter and Height. Type and hk are not
' part of that XML.
Imports SOLRITO.Contracts
Imports SellaVia
Imports System.Xml

<Serializable()> _
Public Class Anchor
	Implements IAnchor

	Private _da As Integer = 0
	Private _dk As Integer = 0
	Private _ha As Integer = 0
	Private _Distance As Double = 0
	Private _type As EnumDictionary.HDBArt
	Private _hk As Integer = 0

	Public ReadOnly Property Type As EnumDictionary.HDBArt Implements IAnchor.Type
		Get
			Return _type
		End Get
	End Property

	Public Property da As Integer Implements IAnchor.da
		Get
			Return _da
		End Get
		Set(ByVal value As Integer)
			_da = value
		End Set
	End Property

	Public Property dk As Integer Implements IAnchor.dk
		Get
			Return _dk
		End Get
		Set(ByVal value As Integer)
			_dk = value
		End Set
	End Property

	Public Property hk As Integer Implements IAnchor.hk
		Get
			Return _hk
		End Get
		Set(ByVal value As Integer)
			_hk = value
		End Set
	End Property

	Public Property ha As Integer Implements IAnchor.ha
		Get
			Return _ha
		End Get
		Set(ByVal value As Integer)
			_ha = value
		End Set
	End Property

	Public Property Distance As Double Implements IAnchor.Distance
		Get
			Return _Distance
		End Get
		Set(ByVal value As Double)
			_Distance = value
		End Set
	End Property

	''' <summary>
	''' Every field keeps its initializer and Type keeps the enum default until the setters or
	''' SetXMLValues assign values.
	''' </summary>
	Friend Sub New()

	End Sub

	''' <summary>
	''' Sets dk to three times da, so da 10 gives dk 30, and the next constructor then sets hk to 5.
	''' </summary>
	Public Sub New(da As Integer, ha As Integer, distance As Double, type As EnumDictionary.HDBArt)
		Me.New(da, 3 * da, ha, distance, type)
	End Sub

	Public Sub New(da As Integer, dk As Integer, ha As Integer, distance As Double, type As EnumDictionary.HDBArt)
		_da = da
		_dk = dk
		_ha = ha
		_Distance = distance
		_type = type
		' Table from da to hk: 10→5, 12→6, 14 and 16→7, 18 and 20→9, 24 and 25→12. Any other da,
		' such as 22, leaves hk at its initial 0.
		Select Case da
			Case 10
				_hk = 5
			Case 12
				_hk = 6
			Case 14
				_hk = 7
			Case 16
				_hk = 7
			Case 18
				_hk = 9
			Case 20
				_hk = 9
			Case 24
				_hk = 12
			Case 25
				_hk = 12

		End Select

	End Sub

	''' <summary>
	''' Each fragment from XML.ValueString is appended in a fixed order. SetXMLValues reads the same
	''' element names back.
	''' </summary>
	Public Function GetXMLValues() As String Implements IAnchor.GetXMLValues
		Dim resultXML As String = String.Empty
		resultXML += XML.ValueString("Distance", _Distance.ToString)
		resultXML += XML.ValueString("Diameter", _da.ToString)
		resultXML += XML.ValueString("HeadDiameter", _dk.ToString)
		resultXML += XML.ValueString("Height", _ha.ToString)
		Return resultXML
	End Function

	''' <summary>
	''' A Nothing node leaves every field unchanged. Otherwise each of the four fields takes the
	''' "value" attribute of the child element written by GetXMLValues. hk and Type are left as they
	''' were.
	''' </summary>
	Public Sub SetXMLValues(ByVal xmlNode As XmlNode) Implements IAnchor.SetXMLValues

		If Not xmlNode Is Nothing Then

			_Distance = XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("Distance"), "value", 0)
			_da = XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("Diameter"), "value", 0)
			_dk = XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("HeadDiameter"), "value", 0)
			_ha = XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("Height"), "value", 0)

		End If

	End Sub

End Class
