''' <summary>
''' Shows the given request text in a dialog and lets the user save it under a fixed file name in a
''' chosen folder, starting at the desktop. The save handler writes the file, checks the result,
''' then closes the form, so callers read Saved and FilePath after the dialog returns.
''' </summary>
Public Class frmDataTextRequest
    Private _EmailText As String = String.Empty
    Private Const _FileName As String = "Dalnono Terminal Server offline registration request.txt"
    Private _Saved As Boolean
    Private _FilePath As String = String.Empty

    Public Sub New(EmailText As String)
        InitializeComponent()
        Me.Text = String.Format(" {0}", My.Resources.OfflineRegistrationRequestTitle)
        _EmailText = EmailText
        txtEmailBody.Text = _EmailText.ToString.Trim
    End Sub

    Protected Overrides Sub OnShown(e As System.EventArgs)
        MyBase.OnShown(e)
        txtEmailBody.SelectionLength = 0
    End Sub

    Private Sub btnSaveToFile_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveToFile.Click
        FolderBrowserDialog.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        If FolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _FilePath = IO.Path.Combine(FolderBrowserDialog.SelectedPath, _FileName)
            Try
                ' Passing False overwrites any earlier file of the same name.
                My.Computer.FileSystem.WriteAllText(_FilePath, _EmailText, False)
            Catch ex As Exception

            End Try
        End If
        ' This also runs on cancel, when _FilePath keeps its earlier value, which is empty on
        ' first use.
        _Saved = CheckOutputFileOk()
        Me.Close()
    End Sub

    Private Function CheckOutputFileOk() As Boolean
        ' A file of 100 bytes or fewer counts as not saved.
        If Not String.IsNullOrEmpty(_FilePath) AndAlso My.Computer.FileSystem.FileExists(_FilePath) AndAlso My.Computer.FileSystem.GetFileInfo(_FilePath).Length > 100 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property FilePath() As String
        Get
            Return _FilePath
        End Get
    End Property

    Public ReadOnly Property Saved() As Boolean
        Get
            Return _Saved
        End Get
    End Property
End Class
