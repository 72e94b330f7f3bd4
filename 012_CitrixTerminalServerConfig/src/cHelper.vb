Imports System.IO
Imports System.Reflection

''' <summary>
''' State of the configuration file beside the executing assembly, for the status line of the dialog.
''' </summary>
Public NotInheritable Class cHelper

    Private Const _ConfigFileName As String = "Dalnono_config.cfg"

    Private Shared Function ConfigFilePath() As String
        Return Path.Combine(New FileInfo(Assembly.GetExecutingAssembly.Location).DirectoryName, _ConfigFileName)
    End Function

    Public Shared Function ConfgurationFileExist() As Boolean
        Return File.Exists(ConfigFilePath())
    End Function

    ''' <summary>
    ''' True when the file can be read and holds the unlock code, compared without case as Register
    ''' does; an empty key never counts.
    ''' </summary>
    Public Shared Function checkConfigFile(RegGeneralKey As String) As Boolean
        If String.IsNullOrEmpty(RegGeneralKey) OrElse Not ConfgurationFileExist() Then Return False
        Dim data = cXML_Serializer.XMLDeSerialize(Of cConfigData)(ConfigFilePath())
        Return data IsNot Nothing AndAlso String.Equals(data.AuthorisationCode, RegGeneralKey, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
