''' <summary>
''' A text box for one number: it takes only digits, one decimal separator and a leading minus,
''' and with RangeOfValue = Between it refuses to leave a value outside Min..Max.
''' </summary>
Public Class NumEdit
    Inherits TextBox

    Public Enum RangeValue
        None
        Between
    End Enum

    Public Property Min As Double
    Public Property Max As Double
    Public Property RangeOfValue As RangeValue = RangeValue.None

    ''' <summary>The number as text, the same as Text.</summary>
    Public Property Value As String
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property

    ''' <summary>True when the text is a number of the current culture within the range.</summary>
    Private ReadOnly Property IsValid As Boolean
        Get
            Dim number As Double
            If Not Double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, number) Then Return False
            Return RangeOfValue <> RangeValue.Between OrElse (number >= Min AndAlso number <= Max)
        End Get
    End Property

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        Dim separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse
                (e.KeyChar = "-"c AndAlso SelectionStart = 0 AndAlso Not Text.Contains("-")) OrElse
                (e.KeyChar.ToString = separator AndAlso Not Text.Contains(separator))) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
        e.Cancel = Not IsValid
        MyBase.OnValidating(e)
    End Sub

End Class
