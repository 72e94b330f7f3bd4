Imports System.Drawing.Imaging

''' <summary>
''' The context menu of a picture's viewport: copy, save as image and DXF export. It is put on
''' the viewport's cover control whenever the viewport gets one; GetFileName suggests the file
''' name for saving.
''' </summary>
Public Class ContextMenuProvider
    Implements IContextMenuProvider

    Private ReadOnly _Picture As vp_Picture
    Private _ContextMenu As ContextMenuStrip

    Public Sub New(picture As vp_Picture)
        _Picture = picture
        AddHandler picture.Viewport.CoverChanged, AddressOf Viewport_CoverChanged
    End Sub

    ''' <summary>Made on first use, so a picture drawn without a screen needs no menu control.</summary>
    Public Property ContextMenu As ContextMenuStrip Implements IContextMenuProvider.ContextMenu
        Get
            If _ContextMenu Is Nothing Then
                _ContextMenu = New ContextMenuStrip
                _ContextMenu.Items.Add("Copy", Nothing, Sub() _Picture.CopyToClipboard())
                _ContextMenu.Items.Add("Save as image...", Nothing, Sub() SaveImage())
                _ContextMenu.Items.Add("DXF export...", Nothing, Sub() SaveDXF())
            End If
            Return _ContextMenu
        End Get
        Set(value As ContextMenuStrip)
            _ContextMenu = value
        End Set
    End Property

    Public Property GetFileName As IContextMenuProvider.GetFileNameDelegate Implements IContextMenuProvider.GetFileName

    Private Sub Viewport_CoverChanged(sender As Object, e As EventArgs)
        If _Picture.Viewport.Cover IsNot Nothing Then _Picture.Viewport.Cover.ContextMenuStrip = ContextMenu
    End Sub

    Private Function AskFileName(filter As String) As String
        Using dlg As New SaveFileDialog
            dlg.Filter = filter
            ' The suggestion is cleaned of characters a file name cannot hold.
            If GetFileName IsNot Nothing Then dlg.FileName = String.Concat(GetFileName.Invoke.Split(IO.Path.GetInvalidFileNameChars))
            Return If(dlg.ShowDialog() = DialogResult.OK, dlg.FileName, Nothing)
        End Using
    End Function

    Private Sub SaveImage()
        Dim fileName As String = AskFileName("PNG (*.png)|*.png|JPEG (*.jpg)|*.jpg|Bitmap (*.bmp)|*.bmp")
        If fileName Is Nothing Then Return
        Select Case IO.Path.GetExtension(fileName).ToLowerInvariant
            Case ".jpg", ".jpeg" : _Picture.Viewport.Save(fileName, ImageFormat.Jpeg)
            Case ".bmp" : _Picture.Viewport.Save(fileName, ImageFormat.Bmp)
            Case Else : _Picture.Viewport.Save(fileName, ImageFormat.Png)
        End Select
    End Sub

    Private Sub SaveDXF()
        Dim fileName As String = AskFileName("DXF-Format (*.DXF)|*.DXF")
        If fileName IsNot Nothing Then _Picture.DXF(fileName)
    End Sub

End Class
