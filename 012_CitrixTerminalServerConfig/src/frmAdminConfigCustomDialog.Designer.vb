<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdminConfigCustomDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdminConfigCustomDialog))
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnDSGVO = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnAccept = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.lblExcelWorkBookPath = New System.Windows.Forms.Label()
        Me.lblReserve = New System.Windows.Forms.Label()
        Me.lblUserSettingsPath = New System.Windows.Forms.Label()
        Me.btnExcel = New System.Windows.Forms.Button()
        Me.btnConfigFilePath = New System.Windows.Forms.Button()
        Me.btnUserSettingsPath = New System.Windows.Forms.Button()
        Me.txt_PathExcelWorkbook = New System.Windows.Forms.TextBox()
        Me.txt_Reserve = New System.Windows.Forms.TextBox()
        Me.txt_ConfigFileUserSettings = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblHint1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnOfflineRequest = New System.Windows.Forms.Button()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.txt_SoftwareRequestCode = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txt_SoftwareAuthorisationCode = New System.Windows.Forms.TextBox()
        Me.lbl_ConfigDialog_GeneralKey = New System.Windows.Forms.Label()
        Me.lblRegKey8 = New System.Windows.Forms.Label()
        Me.EMailLabel = New System.Windows.Forms.LinkLabel()
        Me.LabelDescriptionPathVar = New System.Windows.Forms.Label()
        Me.picEnvironmentVars = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.statusLblDSGVO = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLblDSGVOExist = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statusLblDSGVOok = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statusDSGVOConsent = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLblConfigfile = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLblConfigfileExist = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLblConfigfileOk = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLblConfigfileOkStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Version = New System.Windows.Forms.ToolStripStatusLabel()
        Me.VersionNo = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picEnvironmentVars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'picIcon
        '
        resources.ApplyResources(Me.picIcon, "picIcon")
        Me.picIcon.Name = "picIcon"
        Me.picIcon.TabStop = False
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.btnDSGVO)
        Me.Panel1.Controls.Add(Me.btnHelp)
        Me.Panel1.Controls.Add(Me.btnAccept)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Name = "Panel1"
        '
        'btnDSGVO
        '
        resources.ApplyResources(Me.btnDSGVO, "btnDSGVO")
        Me.btnDSGVO.Name = "btnDSGVO"
        Me.ToolTip1.SetToolTip(Me.btnDSGVO, resources.GetString("btnDSGVO.ToolTip"))
        Me.btnDSGVO.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.ToolTip1.SetToolTip(Me.btnHelp, resources.GetString("btnHelp.ToolTip"))
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnAccept
        '
        resources.ApplyResources(Me.btnAccept, "btnAccept")
        Me.btnAccept.Name = "btnAccept"
        Me.ToolTip1.SetToolTip(Me.btnAccept, resources.GetString("btnAccept.ToolTip"))
        Me.btnAccept.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, resources.GetString("btnCancel.ToolTip"))
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "Question_32_32_RGBA.png")
        Me.ImageList.Images.SetKeyName(1, "Warning_32_32_RGBA.png")
        Me.ImageList.Images.SetKeyName(2, "Info_32_32_RGBA.png")
        Me.ImageList.Images.SetKeyName(3, "Cancel_32_32_RGBA.png")
        Me.ImageList.Images.SetKeyName(4, "Ok_32_32_RGBA.png")
        Me.ImageList.Images.SetKeyName(5, "Stop_32_32_RGBA.png")
        '
        'lblExcelWorkBookPath
        '
        resources.ApplyResources(Me.lblExcelWorkBookPath, "lblExcelWorkBookPath")
        Me.lblExcelWorkBookPath.Name = "lblExcelWorkBookPath"
        '
        'lblReserve
        '
        resources.ApplyResources(Me.lblReserve, "lblReserve")
        Me.lblReserve.Name = "lblReserve"
        '
        'lblUserSettingsPath
        '
        resources.ApplyResources(Me.lblUserSettingsPath, "lblUserSettingsPath")
        Me.lblUserSettingsPath.Name = "lblUserSettingsPath"
        '
        'btnExcel
        '
        resources.ApplyResources(Me.btnExcel, "btnExcel")
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.UseVisualStyleBackColor = True
        '
        'btnConfigFilePath
        '
        resources.ApplyResources(Me.btnConfigFilePath, "btnConfigFilePath")
        Me.btnConfigFilePath.Name = "btnConfigFilePath"
        Me.btnConfigFilePath.UseVisualStyleBackColor = True
        '
        'btnUserSettingsPath
        '
        resources.ApplyResources(Me.btnUserSettingsPath, "btnUserSettingsPath")
        Me.btnUserSettingsPath.Name = "btnUserSettingsPath"
        Me.btnUserSettingsPath.UseVisualStyleBackColor = True
        '
        'txt_PathExcelWorkbook
        '
        resources.ApplyResources(Me.txt_PathExcelWorkbook, "txt_PathExcelWorkbook")
        Me.txt_PathExcelWorkbook.Name = "txt_PathExcelWorkbook"
        '
        'txt_Reserve
        '
        resources.ApplyResources(Me.txt_Reserve, "txt_Reserve")
        Me.txt_Reserve.Name = "txt_Reserve"
        '
        'txt_ConfigFileUserSettings
        '
        resources.ApplyResources(Me.txt_ConfigFileUserSettings, "txt_ConfigFileUserSettings")
        Me.txt_ConfigFileUserSettings.Name = "txt_ConfigFileUserSettings"
        '
        'lblHint1
        '
        resources.ApplyResources(Me.lblHint1, "lblHint1")
        Me.lblHint1.Name = "lblHint1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnOfflineRequest)
        Me.GroupBox1.Controls.Add(Me.btnRegister)
        Me.GroupBox1.Controls.Add(Me.txt_SoftwareRequestCode)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txt_SoftwareAuthorisationCode)
        Me.GroupBox1.Controls.Add(Me.lbl_ConfigDialog_GeneralKey)
        Me.GroupBox1.Controls.Add(Me.lblRegKey8)
        Me.GroupBox1.Controls.Add(Me.EMailLabel)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'btnOfflineRequest
        '
        resources.ApplyResources(Me.btnOfflineRequest, "btnOfflineRequest")
        Me.btnOfflineRequest.Name = "btnOfflineRequest"
        Me.ToolTip1.SetToolTip(Me.btnOfflineRequest, resources.GetString("btnOfflineRequest.ToolTip"))
        Me.btnOfflineRequest.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        resources.ApplyResources(Me.btnRegister, "btnRegister")
        Me.btnRegister.Name = "btnRegister"
        Me.ToolTip1.SetToolTip(Me.btnRegister, resources.GetString("btnRegister.ToolTip"))
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'txt_SoftwareRequestCode
        '
        resources.ApplyResources(Me.txt_SoftwareRequestCode, "txt_SoftwareRequestCode")
        Me.txt_SoftwareRequestCode.Name = "txt_SoftwareRequestCode"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txt_SoftwareAuthorisationCode
        '
        resources.ApplyResources(Me.txt_SoftwareAuthorisationCode, "txt_SoftwareAuthorisationCode")
        Me.txt_SoftwareAuthorisationCode.Name = "txt_SoftwareAuthorisationCode"
        Me.ToolTip1.SetToolTip(Me.txt_SoftwareAuthorisationCode, resources.GetString("txt_SoftwareAuthorisationCode.ToolTip"))
        '
        'lbl_ConfigDialog_GeneralKey
        '
        resources.ApplyResources(Me.lbl_ConfigDialog_GeneralKey, "lbl_ConfigDialog_GeneralKey")
        Me.lbl_ConfigDialog_GeneralKey.Name = "lbl_ConfigDialog_GeneralKey"
        '
        'lblRegKey8
        '
        Me.lblRegKey8.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblRegKey8, "lblRegKey8")
        Me.lblRegKey8.Name = "lblRegKey8"
        '
        'EMailLabel
        '
        resources.ApplyResources(Me.EMailLabel, "EMailLabel")
        Me.EMailLabel.Name = "EMailLabel"
        Me.EMailLabel.TabStop = True
        '
        'LabelDescriptionPathVar
        '
        Me.LabelDescriptionPathVar.BackColor = System.Drawing.SystemColors.Info
        resources.ApplyResources(Me.LabelDescriptionPathVar, "LabelDescriptionPathVar")
        Me.LabelDescriptionPathVar.Name = "LabelDescriptionPathVar"
        '
        'picEnvironmentVars
        '
        resources.ApplyResources(Me.picEnvironmentVars, "picEnvironmentVars")
        Me.picEnvironmentVars.Name = "picEnvironmentVars"
        Me.picEnvironmentVars.TabStop = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLblDSGVO, Me.StatusLblDSGVOExist, Me.statusLblDSGVOok, Me.statusDSGVOConsent, Me.StatusLblConfigfile, Me.StatusLblConfigfileExist, Me.StatusLblConfigfileOk, Me.StatusLblConfigfileOkStatus, Me.Version, Me.VersionNo})
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'statusLblDSGVO
        '
        Me.statusLblDSGVO.AutoToolTip = True
        Me.statusLblDSGVO.BackColor = System.Drawing.SystemColors.Info
        Me.statusLblDSGVO.Name = "statusLblDSGVO"
        resources.ApplyResources(Me.statusLblDSGVO, "statusLblDSGVO")
        '
        'StatusLblDSGVOExist
        '
        Me.StatusLblDSGVOExist.AutoToolTip = True
        resources.ApplyResources(Me.StatusLblDSGVOExist, "StatusLblDSGVOExist")
        Me.StatusLblDSGVOExist.Name = "StatusLblDSGVOExist"
        '
        'statusLblDSGVOok
        '
        Me.statusLblDSGVOok.AutoToolTip = True
        Me.statusLblDSGVOok.BackColor = System.Drawing.SystemColors.Info
        Me.statusLblDSGVOok.Name = "statusLblDSGVOok"
        resources.ApplyResources(Me.statusLblDSGVOok, "statusLblDSGVOok")
        '
        'statusDSGVOConsent
        '
        Me.statusDSGVOConsent.AutoToolTip = True
        Me.statusDSGVOConsent.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.statusDSGVOConsent, "statusDSGVOConsent")
        Me.statusDSGVOConsent.Name = "statusDSGVOConsent"
        '
        'StatusLblConfigfile
        '
        Me.StatusLblConfigfile.AutoToolTip = True
        Me.StatusLblConfigfile.BackColor = System.Drawing.SystemColors.Info
        Me.StatusLblConfigfile.Name = "StatusLblConfigfile"
        resources.ApplyResources(Me.StatusLblConfigfile, "StatusLblConfigfile")
        '
        'StatusLblConfigfileExist
        '
        Me.StatusLblConfigfileExist.AutoToolTip = True
        resources.ApplyResources(Me.StatusLblConfigfileExist, "StatusLblConfigfileExist")
        Me.StatusLblConfigfileExist.Name = "StatusLblConfigfileExist"
        '
        'StatusLblConfigfileOk
        '
        Me.StatusLblConfigfileOk.AutoToolTip = True
        Me.StatusLblConfigfileOk.BackColor = System.Drawing.SystemColors.Info
        Me.StatusLblConfigfileOk.Name = "StatusLblConfigfileOk"
        resources.ApplyResources(Me.StatusLblConfigfileOk, "StatusLblConfigfileOk")
        '
        'StatusLblConfigfileOkStatus
        '
        Me.StatusLblConfigfileOkStatus.AutoToolTip = True
        resources.ApplyResources(Me.StatusLblConfigfileOkStatus, "StatusLblConfigfileOkStatus")
        Me.StatusLblConfigfileOkStatus.Name = "StatusLblConfigfileOkStatus"
        '
        'Version
        '
        Me.Version.Name = "Version"
        resources.ApplyResources(Me.Version, "Version")
        '
        'VersionNo
        '
        Me.VersionNo.Name = "VersionNo"
        resources.ApplyResources(Me.VersionNo, "VersionNo")
        '
        'frmAdminConfigCustomDialog
        '
        Me.AcceptButton = Me.btnAccept
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.picEnvironmentVars)
        Me.Controls.Add(Me.LabelDescriptionPathVar)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblHint1)
        Me.Controls.Add(Me.txt_ConfigFileUserSettings)
        Me.Controls.Add(Me.txt_Reserve)
        Me.Controls.Add(Me.txt_PathExcelWorkbook)
        Me.Controls.Add(Me.btnUserSettingsPath)
        Me.Controls.Add(Me.btnConfigFilePath)
        Me.Controls.Add(Me.btnExcel)
        Me.Controls.Add(Me.lblUserSettingsPath)
        Me.Controls.Add(Me.lblReserve)
        Me.Controls.Add(Me.lblExcelWorkBookPath)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdminConfigCustomDialog"
        Me.TopMost = True
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.picEnvironmentVars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblInfo As Label
    Friend WithEvents picIcon As PictureBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents ImageList As ImageList
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnAccept As Button
    Friend WithEvents lblExcelWorkBookPath As Label
    Friend WithEvents lblReserve As Label
    Friend WithEvents lblUserSettingsPath As Label
    Friend WithEvents btnExcel As Button
    Friend WithEvents btnConfigFilePath As Button
    Friend WithEvents btnUserSettingsPath As Button
    Friend WithEvents txt_PathExcelWorkbook As TextBox
    Friend WithEvents txt_Reserve As TextBox
    Friend WithEvents txt_ConfigFileUserSettings As TextBox
    Friend WithEvents FolderBrowserDialog As FolderBrowserDialog
    Friend WithEvents lblHint1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnRegister As Button
    Friend WithEvents txt_SoftwareRequestCode As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txt_SoftwareAuthorisationCode As TextBox
    Friend WithEvents lbl_ConfigDialog_GeneralKey As Label
    Friend WithEvents lblRegKey8 As Label
    Friend WithEvents EMailLabel As LinkLabel
    Friend WithEvents btnHelp As Button
    Friend WithEvents LabelDescriptionPathVar As Label
    Friend WithEvents picEnvironmentVars As PictureBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents btnOfflineRequest As Button
    Friend WithEvents btnDSGVO As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents statusLblDSGVO As ToolStripStatusLabel
    Friend WithEvents StatusLblDSGVOExist As ToolStripStatusLabel
    Friend WithEvents StatusLblConfigfile As ToolStripStatusLabel
    Friend WithEvents StatusLblConfigfileExist As ToolStripStatusLabel
    Friend WithEvents statusLblDSGVOok As ToolStripStatusLabel
    Friend WithEvents statusDSGVOConsent As ToolStripStatusLabel
    Friend WithEvents StatusLblConfigfileOk As ToolStripStatusLabel
    Friend WithEvents StatusLblConfigfileOkStatus As ToolStripStatusLabel
    Friend WithEvents Version As ToolStripStatusLabel
    Friend WithEvents VersionNo As ToolStripStatusLabel
End Class
