' Implements an administrator dialog for unlocking the application and choosing the paths that are
' saved to its configuration file. On load, the form reads or creates the consent data and enables
' the path inputs only when the typed authorisation code matches the general key. Register checks
' that code and then enables the inputs. The OK button copies the text boxes into Data and, if the
' user path looks valid, enables Accept, which serialises Data as XML next to the executing
' assembly. A registration request can be sent as a mailto link or shown as plain text for offline
' sending, and the consent form can be reopened at any time.
Imports System.IO
Imports System.Text
Imports SellaVia.SoftRegAuto.HandleDSGVO
Imports SellaVia.SoftRegAuto
Imports System.ComponentModel
Imports System.Reflection
Imports SellaVia.UserInfo


Public Class frmAdminConfigCustomDialog
    '----------------------------------------------
    'Mail style
    Private Shared ReadOnly _TargetAdress As String = "software-registration.dalnono.de@meldator.com"

    ''' <summary>
    ''' Percent-encoded CR LF pair, used as the line break inside the mailto body, where raw line
    ''' breaks cannot appear.
    ''' </summary>
    Private Shared ReadOnly STR_newLine As String = "%0d%0a"
    ''' <summary>
    ''' Divider line of sixty underscores, written into both the mailto body and the offline request
    ''' text.
    ''' </summary>
    Private Shared ReadOnly STR_line As String = New String("_"c, 60)
    '----------------------------------------------

    Private _data As New cConfigData
    ''' <summary>
    ''' Caption for this form's own message boxes, built once from the application's product name
    ''' and version.
    ''' </summary>
    Private ReadOnly _MessageBoxCaption As String = $"Dalnono - {Application.ProductName} {Application.ProductVersion}"
    ''' <summary>
    ''' File name used by btnAccept_Click as the save target in the executing assembly's folder, and
    ''' appended by btnConfigFilePath_Click to the chosen folder.
    ''' </summary>
    Private ReadOnly _ConfigFileName As String = "Dalnono_config.cfg"
    ''' <summary>
    ''' Consent data taken from GetInstance in GetDSGVOFile; it stays Nothing until OnLoad runs, so
    ''' OnShown and ShowDSGVORegistrationForm test it for Nothing.
    ''' </summary>
    Private _DataDSVGO As DSGVO_Data
    ''' <summary>
    ''' Records whether the consent file existed before GetDSGVOFile ran; it is not updated after
    ''' that method writes the file.
    ''' </summary>
    Private _isExistDSGVOFile As Boolean
    Private _RegGeneralKey As String = String.Empty

    ''' <summary>
    ''' Edit selects which information message is shown and whether the general key is filled in and
    ''' checked at once. In edit mode, Fill_Fields runs first and the authorisation text box is then
    ''' overwritten with RegGeneralKey, so Register always finds a match and enables the inputs.
    ''' </summary>
    Public Sub New(RegCode As String, RegGeneralKey As String, Optional Edit As Boolean = False)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        If Edit Then
            MessageBox.Show(My.Resources.ConfigurationFileMustEdit,
                            String.Format(My.Resources.Configurationfile_Caption, Application.ProductName, Application.ProductVersion),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Else
            MessageBox.Show(My.Resources.NoConfigurationFileFound,
                            String.Format(My.Resources.Configurationfile_Caption, Application.ProductName, Application.ProductVersion),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            ' In the non-edit path this status label is set before OnLoad, which later replaces it
            ' with the result of cHelper.checkConfigFile.
            StatusLblConfigfileOkStatus.Text = "ü"
        End If
        FolderBrowserDialog.Description = My.Resources.PleaseSelectValidPath

        'Set Icon for Warning. 
        picIcon.Image = ImageList.Images(1)
        'Set Icon for environmentvariable. 
        picEnvironmentVars.Image = ImageList.Images(2)

        ' Must be set before Fill_Fields and Register, because Register compares the typed code
        ' against this property.
        Me.RegGeneralKey = RegGeneralKey

        Fill_Fields(RegCode, RegGeneralKey)
        If Edit Then
            txt_SoftwareAuthorisationCode.Text = RegGeneralKey.ToString
            StatusLblConfigfileOkStatus.Text = " "
            Register()
        End If


        ' Raises and repaints the form so it is visible above the message box shown a few lines
        ' earlier.
        Me.BringToFront()
        Me.Update()
    End Sub

    ''' <summary>
    ''' OnLoad has already run by this point and filled _isExistDSGVOFile and _DataDSVGO. The
    ''' consent form therefore opens automatically only on a first run without a consent file and
    ''' only while consent has not been given.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        If Not _isExistDSGVOFile AndAlso _DataDSVGO IsNot Nothing AndAlso Not _DataDSVGO.IsConsentRegistration Then
            ShowDSGVORegistrationForm()
        End If

    End Sub


    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        GetDSGVOFile()
        ' The inputs stay disabled unless a stored authorisation code exists and the text box
        ' matches RegGeneralKey exactly; String.Equals is case-sensitive here, unlike Register.
        If String.IsNullOrEmpty(Data.AuthorisationCode.ToString) Or Not txt_SoftwareAuthorisationCode.Text.Equals(RegGeneralKey) Then
            RegKeyOk(False)
        Else
            RegKeyOk(True)
        End If

        ' Each status label shows "ü" when its check is true and a blank when it is false.
        StatusLblDSGVOExist.Text = IIf(_isExistDSGVOFile, "ü", " ")
        statusDSGVOConsent.Text = IIf(_DataDSVGO.IsConsentRegistration, "ü", " ")
        StatusLblConfigfileExist.Text = IIf(cHelper.ConfgurationFileExist(), "ü", " ")
        StatusLblConfigfileOkStatus.Text = IIf(cHelper.checkConfigFile(RegGeneralKey), "ü", " ")


    End Sub

    ''' <summary>
    ''' Checks for the consent file before taking the shared instance's data. If the file is absent,
    ''' it stamps the data and writes it, so the file exists after the first run.
    ''' </summary>
    Private Sub GetDSGVOFile()

        Dim file As IO.FileInfo
        file = My.Computer.FileSystem.GetFileInfo(GetFileName_DataDSGVO)
        _isExistDSGVOFile = file.Exists
        _DataDSVGO = GetInstance.DataDSGVO
        If _isExistDSGVOFile = False Then
            SetTimeStampDSGVOAndWriteFile()
        End If

    End Sub

    ''' <summary>
    ''' The comparison lowercases both sides, so "AbC" typed against key "abc" is accepted. On
    ''' success, the text exactly as typed is stored in Data.GeneralKey. An empty text box always
    ''' shows the unlock message and keeps the inputs disabled.
    ''' </summary>
    Private Sub Register()
        Dim _sofwareregcode As String = txt_SoftwareAuthorisationCode.Text.ToLower
        If Not String.IsNullOrEmpty(_sofwareregcode) Then

            If _sofwareregcode = RegGeneralKey.ToLower Then
                RegKeyOk(True)
                Data.GeneralKey = txt_SoftwareAuthorisationCode.Text
            Else
                If String.IsNullOrEmpty(_sofwareregcode) Or Not _sofwareregcode = RegGeneralKey Then
                    MessageNoValidUnlockCode()
                End If
                RegKeyOk(False)
            End If
        Else
            MessageNoValidUnlockCode()
            RegKeyOk(False)
        End If

    End Sub

    Private Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        Register()
    End Sub

    Private Sub MessageNoValidUnlockCode()
        MessageBox.Show(String.Format(My.Resources.YouMustEnterValidUnlockCode, Environment.NewLine), _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Switches the picture to the first image list icon and shows the request key produced by
    ''' SoftwareRegistration from the two codes. It then refills the text boxes from Data, turning
    ''' null values into empty strings.
    ''' </summary>
    Sub Fill_Fields(RegCode As String, RegGeneralKey As String)
        picIcon.Image = ImageList.Images(0)
        Dim Handler As New SoftwareRegistration(RegCode, RegGeneralKey)

        txt_SoftwareRequestCode.Text = Handler.Requestkey.ToString

        If Me.Data IsNot Nothing Then
            ' Bereits im Dialog schon identifiziert 
            txt_SoftwareAuthorisationCode.Text = IIf(String.IsNullOrEmpty(Data.AuthorisationCode), String.Empty, Data.AuthorisationCode)
            txt_PathExcelWorkbook.Text = IIf(String.IsNullOrEmpty(Data.Path_ExcelWorkbook), String.Empty, Data.Path_ExcelWorkbook)
            txt_ConfigFileUserSettings.Text = IIf(String.IsNullOrEmpty(Data.Path_ConfigFileUser), String.Empty, Data.Path_ConfigFileUser)
        End If
    End Sub

    ''' <summary>
    ''' Copies the trimmed text boxes into Data and returns False only if one of those assignments
    ''' throws. btnOK_Click relies on this result.
    ''' </summary>
    Private Function Wrote_Fields() As Boolean
        Wrote_Fields = True
        Try

            Data.RequestKey = txt_SoftwareRequestCode.Text.Trim
            Data.Path_ExcelWorkbook = txt_PathExcelWorkbook.Text.Trim
            Data.AuthorisationCode = txt_SoftwareAuthorisationCode.Text.Trim
            Data.Path_ConfigFileUser = txt_ConfigFileUserSettings.Text.Trim

        Catch ex As Exception
            Wrote_Fields = False
        End Try
    End Function

    ''' <summary>
    ''' Starts as a new cConfigData from the field initializer. A caller may replace it before the
    ''' form loads, and Fill_Fields then shows the replacement's values.
    ''' </summary>
    Public Property Data As cConfigData
        Get
            Return _data
        End Get
        Set(value As cConfigData)
            _data = value
        End Set
    End Property

    ''' <summary>
    ''' Accept is enabled only when the copy succeeded and the user path contains a drive separator:
    ''' "C:\Users\cfg" passes, while "\\server\share" or an empty box disables Accept and shows the
    ''' message.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim _ok As Boolean = Wrote_Fields()
        If Not String.IsNullOrEmpty(Data.Path_ConfigFileUser) AndAlso Data.Path_ConfigFileUser.Contains(":\") Then
            If _ok Then
                btnAccept.Enabled = True
                Exit Sub
            End If
        End If
        btnAccept.Enabled = False
        MessageBox.Show("The user path is not determined.", _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub btnAccept_Click(sender As Object, e As EventArgs) Handles btnAccept.Click

        Try

            ' Writes Data to the configuration file in the folder of the executing assembly. Any
            ' failure is reported and turned into a Cancel result, and the form closes in both
            ' cases.
            cXML_Serializer.XMLSerialize(Data, Path.Combine(New FileInfo(Assembly.GetExecutingAssembly.Location).DirectoryName, _ConfigFileName))
            DialogResult = DialogResult.OK

        Catch ex As Exception
            MessageBox.Show($"Citrix_TerminalServer_Config.frmAdminConfigCustomDialog.btnAccept(){Environment.NewLine}{ex.GetType()}{Environment.NewLine}{ex.Message}{Environment.NewLine}{ex.TargetSite}{Environment.NewLine}{ex.StackTrace}", _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = DialogResult.Cancel
        End Try
        Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub txt_SoftwareAuthorisationCode_Leave(sender As Object, e As EventArgs) Handles txt_SoftwareAuthorisationCode.Leave
        txt_SoftwareAuthorisationCode.Text = txt_SoftwareAuthorisationCode.Text.Trim
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Dim value = txt_PathExcelWorkbook.Text.Trim()
        If Not String.IsNullOrEmpty(value) AndAlso Directory.Exists(value) Then
            FolderBrowserDialog.SelectedPath = value
        End If
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            txt_PathExcelWorkbook.Text = FolderBrowserDialog.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other path buttons, this one stores the chosen folder joined with
    ''' _ConfigFileName, for example "D:\Cfg" becomes "D:\Cfg\" followed by that file name.
    ''' </summary>
    Private Sub btnConfigFilePath_Click(sender As Object, e As EventArgs) Handles btnConfigFilePath.Click
        Dim value = txt_Reserve.Text.Trim()

        If Not String.IsNullOrEmpty(value) AndAlso File.Exists(value) Then
            FolderBrowserDialog.SelectedPath = value
        End If
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            txt_Reserve.Text = $"{FolderBrowserDialog.SelectedPath}\{_ConfigFileName}"
        End If
    End Sub

    Private Sub btnUserSettingsPath_Click(sender As Object, e As EventArgs) Handles btnUserSettingsPath.Click
        Dim value = txt_ConfigFileUserSettings.Text.Trim()
        If Not String.IsNullOrEmpty(value) AndAlso Directory.Exists(value) Then
            FolderBrowserDialog.SelectedPath = value
        End If
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            txt_ConfigFileUserSettings.Text = FolderBrowserDialog.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Joins the address, subject and body into one mailto URI. The subject must start with "?" and
    ''' the body with "&amp;" for the URI to separate them. Shell execution hands the URI to the
    ''' registered mail handler, and when no handler exists, Start throws the Win32Exception that
    ''' the caller catches.
    ''' </summary>
    Private Shared Sub SendEmailWithRequestForRegistrationExtracted(_mailBody As String, _mailSubject As String, aMailApp As Process)
        With aMailApp
            .StartInfo.FileName = $"mailto:{_TargetAdress}{_mailSubject}{_mailBody}"
            .StartInfo.UseShellExecute = True
            .StartInfo.RedirectStandardOutput = False
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Builds the same request as the mail link, but with real line breaks, for display in
    ''' frmDataTextRequest. If Info fails, the error is shown and the text is still built: the
    ''' UserID line is left out and the OS line falls back to Environment.OSVersion.
    ''' </summary>
    Private Function BuildEmailText() As String
        Dim body As New StringBuilder()
        Dim userID As String = String.Empty
        Dim oS As String = String.Empty

        Try
            userID = Info.UserRegID()
            oS = Info.WindowsVersion()
        Catch ex As Exception
            MessageBox.Show($"Citrix_TerminalServer_Config.frmAdminConfigCustomDialog.EMailLabel(){Environment.NewLine}{ex.GetType()}{Environment.NewLine}{ex.Message}{Environment.NewLine}{ex.TargetSite}{Environment.NewLine}{ex.StackTrace}", _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        With body
            .Append($"{My.Resources.RequestSendThisEmailTo}: {My.Resources.EmailSoftwareRegistration}")
            ' AppendLine with a NewLine argument writes two breaks, leaving a blank line between
            ' sections.
            .AppendLine(Environment.NewLine)
            .AppendLine($"{My.Resources.RequestRegForCitrixOrTerminalServer}")
            .AppendLine(Environment.NewLine)
            .AppendLine($"{My.Resources.Email_RequestCode}: {txt_SoftwareRequestCode.Text}")
            .AppendLine(Environment.NewLine)
            If Not String.IsNullOrEmpty(userID) Then
                .AppendLine($"{"UserID"}: {userID}")
                .AppendLine(Environment.NewLine)
            End If
            If Not String.IsNullOrEmpty(oS) Then
                .AppendLine($"{"OS"}: {oS}")
            Else
                .AppendLine($"{"OS"}: {Environment.OSVersion()}")
            End If
            .AppendLine(Environment.NewLine)
            .AppendLine($"{STR_line}")
            .AppendLine($"{My.Resources.EmailContactDetails}")
            Return .ToString()
        End With

    End Function
    ''' <summary>
    ''' Builds a mailto subject and body from the request code, user ID and OS version, then opens
    ''' the default mail client. A missing mail client is reported through Msg_NoEmailClient, and
    ''' other errors are shown in full.
    ''' </summary>
    Private Sub EMailLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles EMailLabel.LinkClicked
        Dim body As New StringBuilder()
        Dim _mailbody As String = String.Empty
        Dim _mailsubject As String = String.Empty
        Dim userID As String = String.Empty
        Dim oS As String = String.Empty

        Try
            userID = Info.UserRegID()
            oS = Info.WindowsVersion()
        Catch ex As Exception
            MessageBox.Show($"Citrix_TerminalServer_Config.frmAdminConfigCustomDialog.EMailLabel(){Environment.NewLine}{ex.GetType()}{Environment.NewLine}{ex.Message}{Environment.NewLine}{ex.TargetSite}{Environment.NewLine}{ex.StackTrace}", _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try

            Using aMailApp As New Process()

                ' The leading "?" starts the query part of the mailto URI that
                ' SendEmailWithRequestForRegistrationExtracted assembles.
                _mailsubject = $"?subject={ My.Resources.Email_RequestAuthorisationCodeFor}  {Application.ProductName} {Application.ProductVersion}"

                With body
                    'Body mit LF, normal mit %0a und  "%0a","%0d"
                    .Append("&body=")
                    ' AppendLine also adds a raw Environment.NewLine after each encoded break; these are
                    ' taken out below.
                    .AppendLine(STR_newLine)
                    .AppendLine($"{My.Resources.RequestRegForCitrixOrTerminalServer}")
                    .AppendLine(STR_newLine)
                    .AppendLine($"{My.Resources.Email_RequestCode}: {txt_SoftwareRequestCode.Text}")
                    .AppendLine(STR_newLine)
                    If Not String.IsNullOrEmpty(userID) Then
                        .AppendLine($"{"UserID"}: {userID}")
                        .AppendLine(STR_newLine)
                    End If
                    If Not String.IsNullOrEmpty(oS) Then
                        .AppendLine($"{"OS"}: {oS}")
                    Else
                        .AppendLine($"{"OS"}: {Environment.OSVersion()}")
                    End If
                    .AppendLine(STR_newLine)
                    .AppendLine(STR_line)
                    .AppendLine(STR_newLine)
                    .AppendLine(STR_newLine)
                    .AppendLine($"{My.Resources.EmailContactDetails}")
                    ' After the raw breaks are removed, "&body=%0d%0a" followed by a line of text
                    ' becomes one continuous string whose breaks are all in encoded form.
                    _mailbody = .ToString().Replace(Environment.NewLine, String.Empty)
                End With

                SendEmailWithRequestForRegistrationExtracted(_mailbody, _mailsubject, aMailApp)
            End Using

        Catch eX As System.ComponentModel.Win32Exception
            Msg_NoEmailClient()
        Catch ex As Exception
            MessageBox.Show($"Citrix_TerminalServer_Config.frmAdminConfigCustomDialog.EMailLabel(){Environment.NewLine}{ex.GetType()}{Environment.NewLine}{ex.Message}{Environment.NewLine}{ex.TargetSite}{Environment.NewLine}{ex.StackTrace}", _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Any exception from showing the message is swallowed, so this never throws to its callers.
    ''' </summary>
    Public Shared Sub Msg_NoEmailClient()
        Try
            MessageBox.Show(My.Resources.Msg_NoEmail_Text, My.Resources.Msg_NoEmail_Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
        End Try
    End Sub

    Public Property RegGeneralKey As String
        Get
            Return _RegGeneralKey
        End Get
        Set(value As String)
            _RegGeneralKey = value
        End Set
    End Property

    ''' <summary>
    ''' Enables or disables the path inputs and the OK button together. btnAccept is not changed
    ''' here; only btnOK_Click enables or disables it.
    ''' </summary>
    Private Sub RegKeyOk(status As Boolean)
        lblExcelWorkBookPath.Enabled = status
        lblReserve.Enabled = status
        lblUserSettingsPath.Enabled = status
        txt_ConfigFileUserSettings.Enabled = status
        txt_Reserve.Enabled = status
        txt_PathExcelWorkbook.Enabled = status
        btnExcel.Enabled = status
        btnUserSettingsPath.Enabled = status
        btnOK.Enabled = status
    End Sub

    ''' <summary>
    ''' Hides this form while the modal text dialog is open and shows it again once that dialog
    ''' closes.
    ''' </summary>
    Private Sub btnOfflineRequest_Click(sender As Object, e As EventArgs) Handles btnOfflineRequest.Click
        Dim _Mailtext As String
        Me.Hide()
        _Mailtext = BuildEmailText()
        Using aRequeDialog As New frmDataTextRequest(_Mailtext)
            aRequeDialog.ShowDialog()
        End Using
        Me.Show()
    End Sub

    Private Sub btnDSGVO_Click(sender As Object, e As EventArgs) Handles btnDSGVO.Click
        ShowDSGVORegistrationForm()

    End Sub

    ''' <summary>
    ''' Does nothing until OnLoad has loaded the consent data. The consent label is refreshed after
    ''' the modal dialog closes, because that dialog works on the same _DataDSVGO object.
    ''' </summary>
    Private Sub ShowDSGVORegistrationForm()
        If _DataDSVGO IsNot Nothing Then
            Using DsgvoDialog As New frmDSGVO(_DataDSVGO)
                DsgvoDialog.ShowDialog()
            End Using
            statusDSGVOConsent.Text = IIf(_DataDSVGO.IsConsentRegistration, "ü", " ")

            If _DataDSVGO.IsDSGVOFormClosedViaAcceptedButton Then
                If _DataDSVGO.IsConsentRegistration Then

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets all three timestamps to the current time by formatting it and parsing the result back
    ''' to a Date, marks the data as sent, and writes it through the shared instance. It is called
    ''' only when no consent file was found.
    ''' </summary>
    Private Sub SetTimeStampDSGVOAndWriteFile()

        _DataDSVGO.TimeStampLastSendingToDalnono = CType(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now), Date)
        _DataDSVGO.TimeStampLastModified = CType(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now), Date)
        _DataDSVGO.TimestampDataCreated = CType(String.Format("{0:yyyy/MM/dd HH:mm:ss.ffff z}", DateTime.Now), Date)
        _DataDSVGO.HasBeenSentToDalnono = True

        GetInstance.Write_DSGVO_Data()
    End Sub

    ''' <summary>
    ''' Picks the German or English help file name in TEMP from the UI culture and deletes any
    ''' existing copy of it before EnsureUnpacked runs for that folder. It then opens the file
    ''' through Process.Start. FileInfo.Delete does not throw when the file is absent.
    ''' </summary>
    Private Async Function btnHelp_ClickAsync(sender As Object, e As EventArgs) As Task Handles btnHelp.Click
        Dim handler = New ExtractEmbeddedPDF()

        Try
            Dim path As String = System.Environment.GetEnvironmentVariable("TEMP")
            Dim filename As String = String.Empty
            If Threading.Thread.CurrentThread.CurrentUICulture.Name.StartsWith("de") Then
                filename = $"{path}\HowTo_DE.pdf"
                My.Computer.FileSystem.GetFileInfo(filename.ToString).Delete()
            Else
                filename = $"{path}\HowTo_EN.pdf"
                My.Computer.FileSystem.GetFileInfo(filename.ToString).Delete()
            End If

            Await handler.EnsureUnpacked(path)

            Process.Start(filename)
        Catch ex As Exception
            MessageBox.Show($"Citrix_TerminalServer_Config.frmAdminConfigCustomDialog.btnHelp(){Environment.NewLine}{ex.GetType()}{Environment.NewLine}{ex.Message}{Environment.NewLine}{ex.TargetSite}{Environment.NewLine}{ex.StackTrace}", _MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Sends this form behind other windows so the opened help document is not hidden by it.
        Me.SendToBack()
    End Function
End Class
