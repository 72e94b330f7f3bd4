' Project data root for HDB files, built on StructureData. The constructor registers converters
' for the "HDB" and "XML" extensions and hooks delegates that add extra XML to the saved document
' and to its header, and read it back. The extra body XML comes from optional Movex and order-list
' services plus ProgramOptions; the header gets the current date. Changed compares an MD5 hash of
' the current XML with the hash taken when Changed was last set to False.
Imports SOLRITO.Contracts
Imports SellaVia.Data
Imports SellaVia.Common
Imports ASFrame.Extensions
Imports System.Windows
Imports SellaVia
Imports SellaVia.Services
Imports System.Text
Imports System.Xml

Public Class HdbData
    Inherits StructureData

    ''' <summary>
    ''' The field initializer below reads this shared value when each instance is created, so
    ''' changing it affects only instances created later.
    ''' </summary>
    Public Shared StartProgramMode As EnumDictionary.ProgramMode = EnumDictionary.ProgramMode.Steel


#Region "Private Membervariables"
    Private _ProgramMode As EnumDictionary.ProgramMode = StartProgramMode


    Public Property ProgramMode As EnumDictionary.ProgramMode
        Get
            Return _ProgramMode
        End Get
        Set
            If _ProgramMode <> Value Then
                _ProgramMode = Value
                OnPropertyChanged("ProgramMode")
            End If
        End Set
    End Property

#End Region
    Friend Sub New()
        MyBase.New(GetType(HdbData).Assembly, "")
        DefaultFileExtension = "HDB"

        ' Fügt den speziellen Dateinconverter für HDB Daten hinzu
        FileConverterList.Add("HDB", New HdbFileXmlConverter)
        ' Fügt den Standard Dateinconverter für XML Daten hinzu
        FileConverterList.Add("XML", New AllPlanFileXmlConverter)

        ' The base class receives these methods as delegates for writing and reading the extra
        ' body and header XML.
        AppendXMLString = AddressOf GetAppendXMLString
        ReadAppendXMLString = AddressOf ReadAppendXMLStrings

        HeaderAppendXMLString = AddressOf GetHeaderAppendXMLString
        HeaderReadAppendXMLString = AddressOf HeaderReadAppendXMLStrings
    End Sub


    Protected Function GetAppendXMLString() As String
        Dim strBuilder As StringBuilder = New StringBuilder
        Dim movexService As IMovexService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IMovexService)), IMovexService)
        ' If a service is not registered, its section is simply left out of the saved XML.
        If Not movexService Is Nothing Then strBuilder.Append(movexService.GetXML)

        Dim orderListService As IOrderListService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IOrderListService)), IOrderListService)
        If Not orderListService Is Nothing Then strBuilder.Append(orderListService.GetXML)
        strBuilder.Append(_ProgramOptions.GetXML)
        Return strBuilder.ToString
    End Function

    Protected Sub ReadAppendXMLStrings(xmldoc As System.Xml.XmlDocument)
        Dim orderListService As IOrderListService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IOrderListService)), IOrderListService)
        If Not orderListService Is Nothing Then
            orderListService.ReadXML(xmldoc)
        End If
        _ProgramOptions.ReadXML(xmldoc)

    End Sub

    Protected Function GetHeaderAppendXMLString() As String
        Return String.Format("<Date value=""{0}""/>", DateTime.Now.ToShortDateString)
    End Function

    Protected Sub HeaderReadAppendXMLStrings(xmldoc As System.Xml.XmlDocument)
        Dim headerNode As XmlNode = xmldoc.DocumentElement.SelectSingleNode("HEADER")
        If Not headerNode Is Nothing Then
            Dim strDate As String = XML.GetAttributes(Of String)(headerNode.SelectSingleNode("Date"), "value", String.Empty)
        End If


    End Sub


#Region "File Converter"
    Public Overrides Function GetFileConverter(xmlDoc As XmlDocument) As IFileXMLConverter
        Dim dafaultFileConverter As IFileXMLConverter = Me.FileConverterList("HDB")
        Dim docNode As XmlNode = xmlDoc.SelectSingleNode("DOCUMENT")
        If (Not docNode Is Nothing) Then
            docNode = docNode.SelectSingleNode("HEADER")
            If (Not docNode Is Nothing) Then
                Dim versionHeader As XmlElement = docNode.Item("Version")
                If (Not versionHeader Is Nothing) Then
                    Dim hdbVersion As XmlAttribute = versionHeader.Attributes("HDB")
                    If (Not hdbVersion Is Nothing) Then
                        Dim strVersion As String = hdbVersion.Value.Replace(".", "")
                        Dim version As Integer
                        Integer.TryParse(strVersion, version)
                        If version >= 1000 Then
                            Return Nothing
                        End If


                    End If

                End If

            End If
        End If
        Return dafaultFileConverter

    End Function

#End Region

    Private hash As String = String.Empty
    ''' <summary>
    ''' The getter ignores the base value and reports True whenever the XML hash differs from the
    ''' stored baseline. Because hash starts empty and BitConverter output never is, Changed stays
    ''' True until it is first set to False.
    ''' </summary>
    Public Overrides Property Changed As Boolean
        Get
            Return Not hash.Equals(GetHashCodeFromXML)
        End Get
        Set(value As Boolean)
            ' Setting False records the current XML hash as the new unchanged baseline.
            MyBase.Changed = value
            If Not value Then
                hash = GetHashCodeFromXML()
            End If

        End Set
    End Property
    Private _ProgramOptions As New ProgramOptions
    Private Function GetHashCodeFromXML() As String
        ' A Nothing result from GetXML is hashed as an empty string.
        Dim inputBuf = Encoding.UTF8.GetBytes(If(Me.GetXML, String.Empty))
        Using provider = New Security.Cryptography.MD5CryptoServiceProvider()
            Dim byteHash As Byte() = provider.ComputeHash(inputBuf)
            ' BitConverter gives hyphen-separated hex, which is used only for the equality check
            ' in Changed.
            Return BitConverter.ToString(byteHash)
        End Using
    End Function
End Class
