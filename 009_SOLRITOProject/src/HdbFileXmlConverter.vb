Imports System.Xml

''' <summary>
''' Reads a project file of an earlier version (GetFileConverter picks it by the header version).
''' The document is taken as it stands: the rules of the earlier layouts are not in the repository.
''' </summary>
Public Class HdbFileXmlConverter : Implements SellaVia.Data.IFileXMLConverter

    Private m_OuterXml As String = String.Empty

    Public Function Load(ByVal fileName As String) As Boolean Implements SellaVia.Data.IFileXMLConverter.Load
        Return LoadXml(IO.File.ReadAllText(fileName))
    End Function

    ''' <summary>False, with OuterXml empty, when the text is no XML document.</summary>
    Public Function LoadXml(ByVal xml As String) As Boolean
        Dim doc As New XmlDocument
        Try
            doc.LoadXml(xml)
            m_OuterXml = doc.OuterXml
        Catch ex As XmlException
            m_OuterXml = String.Empty
        End Try
        Return m_OuterXml.Length > 0
    End Function

    Public ReadOnly Property OuterXml As String Implements SellaVia.Data.IFileXMLConverter.OuterXml
        Get
            Return m_OuterXml
        End Get
    End Property

End Class
