' Saves two calculation options from the registered options service as a <ProgramOptions> XML
' fragment, and restores them from a project document. What ReadXML does depends on the HDB
' version in the document header: older files get a fixed LimitZoneC1_0d value, and only current
' files read the stored values. Both methods look the service up again on each call, and neither
' touches any option when no service is registered.
Imports System.Xml
Imports SOLRITO.Contracts

Public Class ProgramOptions

    Public Sub New()
    End Sub

    Public Function GetXML() As String
        Dim sbXML As New Text.StringBuilder
        Dim optionsService As IOptionsService = CType(ApplicationServices.GetInstance().GetService(GetType(IOptionsService)), IOptionsService)

        ' Without an options service the result is an empty <ProgramOptions></ProgramOptions>
        ' element, so a later ReadXML finds the node but no children and changes nothing.
        sbXML.Append("<ProgramOptions>")
        If optionsService IsNot Nothing Then
            sbXML.Append(SellaVia.XML.ValueString("LimitZoneC1_0d", optionsService.OptionsCalculation.LimitZoneC1_0d.Value.ToString()))
            sbXML.Append(SellaVia.XML.ValueString("CalculationMinimumBarlengthsAccordingBooklet600", optionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value.ToString()))
        End If
        sbXML.Append("</ProgramOptions>")

        Return sbXML.ToString
    End Function

    Public Sub ReadXML(xmlDoc As System.Xml.XmlDocument)

        Dim optionsService As IOptionsService = CType(ApplicationServices.GetInstance().GetService(GetType(IOptionsService)), IOptionsService)
        If optionsService Is Nothing Then Return

        Try

            ' ####
            ' read program version 
            Dim xmlNode As System.Xml.XmlNode
            ' The version comes from the HDB attribute of HEADER/Version under the root. A missing
            ' node or attribute, or an unparsable version, throws here and lands in the Catch,
            ' which sets LimitZoneC1_0d to False.
            xmlNode = xmlDoc.DocumentElement.SelectSingleNode("HEADER")
            Dim versionString As String = xmlNode.Item("Version").Attributes("HDB").Value
            Dim xmlVersion As Version = New Version(versionString)
            Dim versionLimit As Version = New Version("11.41.0.0")
            Dim versionLimit2 As Version = New Version("11.41.0.2")

            If xmlVersion.CompareTo(versionLimit) < 0 Then
                optionsService.SetValue(Of Boolean)(optionsService.OptionsCalculation.LimitZoneC1_0d, True)
            ElseIf xmlVersion.CompareTo(versionLimit2) < 0 Then
                optionsService.SetValue(Of Boolean)(optionsService.OptionsCalculation.LimitZoneC1_0d, False)
            Else

                xmlNode = xmlDoc.DocumentElement.SelectSingleNode("ProgramOptions")
                If xmlNode IsNot Nothing Then

                    Dim xmlChild As XmlNode = xmlNode.SelectSingleNode("LimitZoneC1_0d")
                    If xmlChild IsNot Nothing Then
                        optionsService.SetValue(Of Boolean)(optionsService.OptionsCalculation.LimitZoneC1_0d, SellaVia.XML.GetAttributes(Of Boolean)(xmlChild, "value", False))
                    End If

                    xmlChild = xmlNode.SelectSingleNode("CalculationMinimumBarlengthsAccordingBooklet600")
                    If xmlChild IsNot Nothing Then
                        optionsService.SetValue(Of Boolean)(optionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600, SellaVia.XML.GetAttributes(Of Boolean)(xmlChild, "value", False))
                    End If
                Else
                    ' A current-version document without a ProgramOptions element gets True.
                    optionsService.SetValue(Of Boolean)(optionsService.OptionsCalculation.LimitZoneC1_0d, True)
                End If
            End If
        Catch ex As Exception
            optionsService.SetValue(Of Boolean)(optionsService.OptionsCalculation.LimitZoneC1_0d, False)
        End Try

    End Sub

End Class
