' The project's own resources (My Project\Resources.resx), read through My.Resources.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Citrix_TerminalServer_Config.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Private Function Text(name As String) As String
            Return ResourceManager.GetString(name, Culture)
        End Function

        Friend ReadOnly Property CanNotWrite_NoFileNameSpecified() As String
            Get
                Return Text("CanNotWrite_NoFileNameSpecified")
            End Get
        End Property

        Friend ReadOnly Property CanNotWrite_UnauthorizedException() As String
            Get
                Return Text("CanNotWrite_UnauthorizedException")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationFileMustEdit() As String
            Get
                Return Text("ConfigurationFileMustEdit")
            End Get
        End Property

        Friend ReadOnly Property Configurationfile_Caption() As String
            Get
                Return Text("Configurationfile_Caption")
            End Get
        End Property

        Friend ReadOnly Property EmailContactDetails() As String
            Get
                Return Text("EmailContactDetails")
            End Get
        End Property

        Friend ReadOnly Property EmailSoftwareRegistration() As String
            Get
                Return Text("EmailSoftwareRegistration")
            End Get
        End Property

        Friend ReadOnly Property Email_RequestAuthorisationCodeFor() As String
            Get
                Return Text("Email_RequestAuthorisationCodeFor")
            End Get
        End Property

        Friend ReadOnly Property Email_RequestCode() As String
            Get
                Return Text("Email_RequestCode")
            End Get
        End Property

        Friend ReadOnly Property Info_48_48_RGBA() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Info_48_48_RGBA", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Msg_NoEmail_Text() As String
            Get
                Return Text("Msg_NoEmail_Text")
            End Get
        End Property

        Friend ReadOnly Property Msg_NoEmail_Title() As String
            Get
                Return Text("Msg_NoEmail_Title")
            End Get
        End Property

        Friend ReadOnly Property NoConfigurationFileFound() As String
            Get
                Return Text("NoConfigurationFileFound")
            End Get
        End Property

        Friend ReadOnly Property OfflineRegistrationRequestTitle() As String
            Get
                Return Text("OfflineRegistrationRequestTitle")
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectValidPath() As String
            Get
                Return Text("PleaseSelectValidPath")
            End Get
        End Property

        Friend ReadOnly Property RequestRegForCitrixOrTerminalServer() As String
            Get
                Return Text("RequestRegForCitrixOrTerminalServer")
            End Get
        End Property

        Friend ReadOnly Property RequestSendThisEmailTo() As String
            Get
                Return Text("RequestSendThisEmailTo")
            End Get
        End Property

        Friend ReadOnly Property YouMustEnterValidUnlockCode() As String
            Get
                Return Text("YouMustEnterValidUnlockCode")
            End Get
        End Property

    End Module

End Namespace
