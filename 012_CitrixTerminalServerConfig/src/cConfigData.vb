''' <summary>
''' The content of the configuration file Dalnono_config.cfg, written and read by cXML_Serializer.
''' </summary>
Public Class cConfigData
    Public Property RequestKey As String = String.Empty
    Public Property GeneralKey As String = String.Empty
    Public Property AuthorisationCode As String = String.Empty
    Public Property Path_ExcelWorkbook As String = String.Empty
    Public Property Path_ConfigFileUser As String = String.Empty
End Class
