''' <summary>
''' ALLPLAN 文件读取HDB文件的转换器
''' </summary>
Public Class AllPlanFileXmlConverter : Implements SellaVia.Data.IFileXMLConverter

    ''' <summary>
    ''' Asks the global service locator for the ALLPLAN service, keeps its XML text in m_OuterXml,
    ''' and reports success only when that text is not empty. If the service returns Nothing, VB
    ''' string comparison treats it as empty, so the result is False.
    ''' </summary>
    Public Function Load(ByVal fileName As String) As Boolean Implements SellaVia.Data.IFileXMLConverter.Load
        Dim converter As Contracts.IAllPlanService = ApplicationServices.GetInstance().GetService(GetType(Contracts.IAllPlanService))
        If Not converter Is Nothing Then
            m_OuterXml = converter.Load(fileName)
        Else
            ' Without the service, the XML is reset, so OuterXml never keeps the XML from an
            ' earlier load.
            m_OuterXml = String.Empty
        End If
        Return m_OuterXml <> String.Empty
    End Function

    Public ReadOnly Property OuterXml As String Implements SellaVia.Data.IFileXMLConverter.OuterXml
        Get
            Return m_OuterXml
        End Get
    End Property

    ''' <summary>
    ''' Holds the text from the last Load. Before any Load it is empty.
    ''' </summary>
    Private m_OuterXml As String = String.Empty
End Class
