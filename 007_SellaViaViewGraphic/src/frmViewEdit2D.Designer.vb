<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewEdit2D
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewEdit2D))
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ViewBox = New System.Windows.Forms.PictureBox()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ZoomAllToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ZoomPlusToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ZoomMinusToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ZoomToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MeasureDistanceToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PreViewToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.DXFToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.TopMostToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FontToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.FontSizeUpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.FontSizeDefaultToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.FontSizeDownToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListEdit = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripContainer1.BottomToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.ViewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.BottomToolStripPanel
        '
        Me.ToolStripContainer1.BottomToolStripPanel.Controls.Add(Me.StatusStrip1)
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.ViewBox)
        resources.ApplyResources(Me.ToolStripContainer1.ContentPanel, "ToolStripContainer1.ContentPanel")
        resources.ApplyResources(Me.ToolStripContainer1, "ToolStripContainer1")
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        '
        'ToolStripContainer1.TopToolStripPanel
        '
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.MainToolStrip)
        '
        'StatusStrip1
        '
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        Me.ToolStripStatusLabel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.ToolStripStatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        resources.ApplyResources(Me.ToolStripStatusLabel2, "ToolStripStatusLabel2")
        Me.ToolStripStatusLabel2.Spring = True
        '
        'ViewBox
        '
        Me.ViewBox.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.ViewBox, "ViewBox")
        Me.ViewBox.Name = "ViewBox"
        Me.ViewBox.TabStop = False
        '
        'MainToolStrip
        '
        resources.ApplyResources(Me.MainToolStrip, "MainToolStrip")
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomAllToolStripButton, Me.ZoomPlusToolStripButton, Me.ZoomMinusToolStripButton, Me.ZoomToolStripButton, Me.ToolStripSeparator1, Me.MeasureDistanceToolStripButton, Me.ToolStripSeparator2, Me.CopyToolStripButton, Me.PreViewToolStripButton, Me.PrintToolStripButton, Me.DXFToolStripButton, Me.ToolStripSeparator4, Me.TopMostToolStripButton, Me.ToolStripSeparator3, Me.FontToolStripButton, Me.FontSizeUpToolStripButton, Me.FontSizeDefaultToolStripButton, Me.FontSizeDownToolStripButton})
        Me.MainToolStrip.Name = "MainToolStrip"
        '
        'ZoomAllToolStripButton
        '
        Me.ZoomAllToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ZoomAllToolStripButton, "ZoomAllToolStripButton")
        Me.ZoomAllToolStripButton.Name = "ZoomAllToolStripButton"
        '
        'ZoomPlusToolStripButton
        '
        Me.ZoomPlusToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ZoomPlusToolStripButton, "ZoomPlusToolStripButton")
        Me.ZoomPlusToolStripButton.Name = "ZoomPlusToolStripButton"
        '
        'ZoomMinusToolStripButton
        '
        Me.ZoomMinusToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ZoomMinusToolStripButton, "ZoomMinusToolStripButton")
        Me.ZoomMinusToolStripButton.Name = "ZoomMinusToolStripButton"
        '
        'ZoomToolStripButton
        '
        Me.ZoomToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ZoomToolStripButton, "ZoomToolStripButton")
        Me.ZoomToolStripButton.Name = "ZoomToolStripButton"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'MeasureDistanceToolStripButton
        '
        Me.MeasureDistanceToolStripButton.CheckOnClick = True
        Me.MeasureDistanceToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.MeasureDistanceToolStripButton, "MeasureDistanceToolStripButton")
        Me.MeasureDistanceToolStripButton.Name = "MeasureDistanceToolStripButton"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'CopyToolStripButton
        '
        Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CopyToolStripButton, "CopyToolStripButton")
        Me.CopyToolStripButton.Name = "CopyToolStripButton"
        '
        'PreViewToolStripButton
        '
        Me.PreViewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PreViewToolStripButton, "PreViewToolStripButton")
        Me.PreViewToolStripButton.Name = "PreViewToolStripButton"
        '
        'PrintToolStripButton
        '
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PrintToolStripButton, "PrintToolStripButton")
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        '
        'DXFToolStripButton
        '
        Me.DXFToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.DXFToolStripButton, "DXFToolStripButton")
        Me.DXFToolStripButton.Name = "DXFToolStripButton"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'TopMostToolStripButton
        '
        Me.TopMostToolStripButton.CheckOnClick = True
        Me.TopMostToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.TopMostToolStripButton, "TopMostToolStripButton")
        Me.TopMostToolStripButton.Name = "TopMostToolStripButton"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'FontToolStripButton
        '
        Me.FontToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.FontToolStripButton, "FontToolStripButton")
        Me.FontToolStripButton.Name = "FontToolStripButton"
        '
        'FontSizeUpToolStripButton
        '
        Me.FontSizeUpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.FontSizeUpToolStripButton, "FontSizeUpToolStripButton")
        Me.FontSizeUpToolStripButton.Name = "FontSizeUpToolStripButton"
        '
        'FontSizeDefaultToolStripButton
        '
        Me.FontSizeDefaultToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.FontSizeDefaultToolStripButton, "FontSizeDefaultToolStripButton")
        Me.FontSizeDefaultToolStripButton.Name = "FontSizeDefaultToolStripButton"
        '
        'FontSizeDownToolStripButton
        '
        Me.FontSizeDownToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.FontSizeDownToolStripButton, "FontSizeDownToolStripButton")
        Me.FontSizeDownToolStripButton.Name = "FontSizeDownToolStripButton"
        '
        'PrintPreviewDialog1
        '
        resources.ApplyResources(Me.PrintPreviewDialog1, "PrintPreviewDialog1")
        Me.PrintPreviewDialog1.Document = Me.PrintDocument1
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        '
        'PrintDocument1
        '
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "")
        Me.ImageList1.Images.SetKeyName(10, "")
        Me.ImageList1.Images.SetKeyName(11, "")
        Me.ImageList1.Images.SetKeyName(12, "")
        '
        'ImageListEdit
        '
        Me.ImageListEdit.ImageStream = CType(resources.GetObject("ImageListEdit.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListEdit.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListEdit.Images.SetKeyName(0, "")
        Me.ImageListEdit.Images.SetKeyName(1, "")
        '
        'frmViewEdit2D
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.KeyPreview = True
        Me.Name = "frmViewEdit2D"
        Me.ToolStripContainer1.BottomToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.BottomToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.ViewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageListEdit As System.Windows.Forms.ImageList
    Friend WithEvents ZoomAllToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomPlusToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomMinusToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreViewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DXFToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FontToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FontSizeUpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FontSizeDefaultToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FontSizeDownToolStripButton As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Protected WithEvents ViewBox As System.Windows.Forms.PictureBox
    Friend WithEvents MeasureDistanceToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Protected WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Protected WithEvents TopMostToolStripButton As System.Windows.Forms.ToolStripButton
    Protected WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator

End Class
