Public Class frmEditValue

    '''<summary>Zeichnet einen Rahmen um dieses Formular</summary>
    Private Sub frmEditValue_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The form has no border, so a frame is drawn. The -1 keeps the right and bottom edges
        ' inside the client area.
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Width - 1, Height - 1)
    End Sub

    '''<summary>Zeigt das EditForm an einer Stelle an</summary>
    Public Sub Display(owner As System.Windows.Forms.IWin32Window, position As Point)
        ' The controller's values are loaded before ShowDialog, which blocks until
        ' DialogResult is set.
        MarkingLabel.Text = _EditController.GetCaption
        ValueNumEdit.Value = _EditController.GetValue
        MeasureLabel.Text = _EditController.GetUnitSymbol
        PScreen = position
        ShowDialog(owner)
    End Sub

    Private Sub frmEditValue_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The form is centred horizontally on the given position, with its top edge at that
        ' position.
        Location = New System.Drawing.Point(CInt(PScreen.X - Width / 2), PScreen.Y)
    End Sub

    '''<summary>Überprüft ob der Mauspointer im Fenster ist
    ''' falls nicht und setzt die Daten in EditComponenty ein</summary>
    Private Sub frmEditValue_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Coordinates outside the client area mean a click elsewhere, which commits the value.
        ' An invalid value keeps the form open and shows the error.
        If e.X < 0 Or e.Y < 0 Or e.X > Width Or e.Y > Height Then
            If SetValue() Then DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    '''<summary>Wenn der Benutzer den Mauspointer vom Fenster fortzieht, wird der
    ''' Mauspointer festgehalten</summary>
    Private Sub frmEditValue_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        ' Capturing the mouse makes clicks outside the form still arrive at MouseDown.
        Capture = True
    End Sub

    '''<summary>Bestimmt welche Funktion bei welcher Eingabe vorgenommen wird
    ''' Wenn der Benutzer ENTER drückt wird der Wert übernommen, wenn 
    ''' der Benutzer ESC drückt wird das Fenster geschlossen</summary>
    Private Sub ValueNumEdit_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ValueNumEdit.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If SetValue() Then DialogResult = System.Windows.Forms.DialogResult.OK
            Case Keys.Escape
                DialogResult = System.Windows.Forms.DialogResult.Cancel
                Close()
        End Select
    End Sub

    Private PScreen As Point

    Private _EditController As IEditController

    '''<summary>Überprüft den Wert ob er einen Fehler enthält, wenn er 
    ''' keinen Fehler enthält wird der Wert eingesetzt</summary>
    Private Function SetValue() As Boolean
        ErrorProvider1.Clear()
        ' The raw text is passed, so the controller alone decides whether the value is valid.
        If Not _EditController.SetValue(ValueNumEdit.Text) Then
            ErrorProvider1.SetError(ValueNumEdit, _EditController.Message)
            Return False
        End If
        Return True
    End Function

    '''<summary>Initialisierungsroutine</summary>
    Public Sub New(editController As IEditController)
        MyBase.New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Initialisieren Sie Komponenten.
        _EditController = editController
    End Sub
End Class
