<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditValue
    Inherits System.Windows.Forms.Form

    ''' <param name="disposing">True, um verwaltete und nicht verwaltete Ressourcen zu löschen; 
    ''' andernfalls "False", um nur nicht verwaltete Ressourcen freizugeben.</param>
    ''' <remarks>Überschreiben Sie Dispose erst, wenn alle Bereinigungen im
    ''' Code für jede benutzerdefinierte Dispose-Methode abgeschlossen sind.</remarks>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    ' Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    ' Das Bearbeiten ist mit dem Windows Form Designer möglich. Bearbeiten Sie sie
    ' nicht mit dem Code-Editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MeasureLabel = New System.Windows.Forms.Label()
        Me.ValueNumEdit = New Windows.NumEdit()
        Me.MarkingLabel = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MeasureLabel
        '
        Me.MeasureLabel.AutoSize = True
        Me.MeasureLabel.Location = New System.Drawing.Point(185, 7)
        Me.MeasureLabel.Name = "MeasureLabel"
        Me.MeasureLabel.Size = New System.Drawing.Size(35, 13)
        Me.MeasureLabel.TabIndex = 7
        Me.MeasureLabel.Text = "label2"
        '
        'ValueNumEdit
        '
        Me.ValueNumEdit.Location = New System.Drawing.Point(97, 3)
        Me.ValueNumEdit.Max = 10000.0R
        Me.ValueNumEdit.Min = 0R
        Me.ValueNumEdit.Name = "ValueNumEdit"
        Me.ValueNumEdit.RangeOfValue = Windows.NumEdit.RangeValue.Between
        Me.ValueNumEdit.Size = New System.Drawing.Size(67, 20)
        Me.ValueNumEdit.TabIndex = 6
        Me.ValueNumEdit.Text = "0"
        Me.ValueNumEdit.Value = "0"
        '
        'MarkingLabel
        '
        Me.MarkingLabel.AutoSize = True
        Me.MarkingLabel.Location = New System.Drawing.Point(13, 7)
        Me.MarkingLabel.Name = "MarkingLabel"
        Me.MarkingLabel.Size = New System.Drawing.Size(35, 13)
        Me.MarkingLabel.TabIndex = 5
        Me.MarkingLabel.Text = "label1"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmEditValue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(233, 26)
        Me.Controls.Add(Me.MeasureLabel)
        Me.Controls.Add(Me.ValueNumEdit)
        Me.Controls.Add(Me.MarkingLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MinimumSize = New System.Drawing.Size(219, 26)
        Me.Name = "frmEditValue"
        Me.ShowInTaskbar = False
        Me.Text = "frmEditValue"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents MeasureLabel As System.Windows.Forms.Label
    Friend WithEvents ValueNumEdit As Windows.NumEdit
    Private WithEvents MarkingLabel As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
