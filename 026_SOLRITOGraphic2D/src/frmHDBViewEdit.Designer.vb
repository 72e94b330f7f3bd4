<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHDBViewEdit
    Inherits SellaVia.ViewGraphic.frmViewEdit2D

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHDBViewEdit))
        Me.VisibilityToolStrip = New System.Windows.Forms.ToolStrip()
        Me.PlanToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.CutToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ReinforcementGridToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ReinforcementGridOptionsToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PerimeterToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.MotionCorridorsToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.MeasureContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.CompositeToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.EditContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LayingAreasToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        CType(Me.ViewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VisibilityToolStrip.SuspendLayout()
        Me.ToolsToolStrip.SuspendLayout()
        Me.EditContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1.ContentPanel
        '
        resources.ApplyResources(Me.ToolStripContainer1.ContentPanel, "ToolStripContainer1.ContentPanel")
        '
        'ViewBox
        '
        Me.ViewBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        '
        'VisibilityToolStrip
        '
        resources.ApplyResources(Me.VisibilityToolStrip, "VisibilityToolStrip")
        Me.VisibilityToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PlanToolStripButton, Me.CutToolStripButton, Me.ReinforcementGridToolStripButton, Me.ReinforcementGridOptionsToolStripButton, Me.PerimeterToolStripButton, Me.MotionCorridorsToolStripButton, Me.LayingAreasToolStripButton})
        Me.VisibilityToolStrip.Name = "VisibilityToolStrip"
        '
        'PlanToolStripButton
        '
        Me.PlanToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PlanToolStripButton, "PlanToolStripButton")
        Me.PlanToolStripButton.Name = "PlanToolStripButton"
        '
        'CutToolStripButton
        '
        Me.CutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CutToolStripButton, "CutToolStripButton")
        Me.CutToolStripButton.Name = "CutToolStripButton"
        '
        'ReinforcementGridToolStripButton
        '
        Me.ReinforcementGridToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ReinforcementGridToolStripButton, "ReinforcementGridToolStripButton")
        Me.ReinforcementGridToolStripButton.Name = "ReinforcementGridToolStripButton"
        '
        'ReinforcementGridOptionsToolStripButton
        '
        Me.ReinforcementGridOptionsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ReinforcementGridOptionsToolStripButton, "ReinforcementGridOptionsToolStripButton")
        Me.ReinforcementGridOptionsToolStripButton.Name = "ReinforcementGridOptionsToolStripButton"
        '
        'PerimeterToolStripButton
        '
        Me.PerimeterToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PerimeterToolStripButton, "PerimeterToolStripButton")
        Me.PerimeterToolStripButton.Name = "PerimeterToolStripButton"
        '
        'MotionCorridorsToolStripButton
        '
        Me.MotionCorridorsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.MotionCorridorsToolStripButton, "MotionCorridorsToolStripButton")
        Me.MotionCorridorsToolStripButton.Name = "MotionCorridorsToolStripButton"
        '
        'MeasureContextMenuStrip
        '
        Me.MeasureContextMenuStrip.Name = "MeasureContextMenuStrip"
        resources.ApplyResources(Me.MeasureContextMenuStrip, "MeasureContextMenuStrip")
        '
        'ToolsToolStrip
        '
        resources.ApplyResources(Me.ToolsToolStrip, "ToolsToolStrip")
        Me.ToolsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.CompositeToolStripButton})
        Me.ToolsToolStrip.Name = "ToolsToolStrip"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        '
        'CompositeToolStripButton
        '
        Me.CompositeToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CompositeToolStripButton, "CompositeToolStripButton")
        Me.CompositeToolStripButton.Name = "CompositeToolStripButton"
        '
        'EditContextMenuStrip
        '
        Me.EditContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.InsertToolStripMenuItem, Me.DeleteToolStripMenuItem})
        Me.EditContextMenuStrip.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.EditContextMenuStrip, "EditContextMenuStrip")
        '
        'CopyToolStripMenuItem
        '
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        '
        'InsertToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertToolStripMenuItem, "InsertToolStripMenuItem")
        Me.InsertToolStripMenuItem.Name = "InsertToolStripMenuItem"
        '
        'DeleteToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        '
        'LayingAreasToolStripButton
        '
        Me.LayingAreasToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.LayingAreasToolStripButton, "LayingAreasToolStripButton")
        Me.LayingAreasToolStripButton.Name = "LayingAreasToolStripButton"
        '
        'frmHDBViewEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolsToolStrip)
        Me.Controls.Add(Me.VisibilityToolStrip)
        Me.Name = "frmHDBViewEdit"
        Me.Controls.SetChildIndex(Me.ToolStripContainer1, 0)
        Me.Controls.SetChildIndex(Me.VisibilityToolStrip, 0)
        Me.Controls.SetChildIndex(Me.ToolsToolStrip, 0)
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        CType(Me.ViewBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VisibilityToolStrip.ResumeLayout(False)
        Me.VisibilityToolStrip.PerformLayout()
        Me.ToolsToolStrip.ResumeLayout(False)
        Me.ToolsToolStrip.PerformLayout()
        Me.EditContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents VisibilityToolStrip As ToolStrip
    Friend WithEvents PlanToolStripButton As ToolStripButton
    Friend WithEvents CutToolStripButton As ToolStripButton
    Friend WithEvents MeasureContextMenuStrip As ContextMenuStrip
    Friend WithEvents ToolsToolStrip As ToolStrip
    Friend WithEvents ToolStripLabel1 As ToolStripLabel
    Friend WithEvents CompositeToolStripButton As ToolStripButton
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents EditContextMenuStrip As ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReinforcementGridToolStripButton As ToolStripButton
    Friend WithEvents ReinforcementGridOptionsToolStripButton As ToolStripButton
    Friend WithEvents PerimeterToolStripButton As ToolStripButton
    Friend WithEvents MotionCorridorsToolStripButton As ToolStripButton
    Friend WithEvents LayingAreasToolStripButton As ToolStripButton
End Class
