''' <summary>A concrete class a design code offers: its name (e.g. "C20/25") and its Ecm in N/mm².</summary>
Public Class Concrete

    Public Sub New(name As String, ecm As Double)
        Me.Name = name
        Me.Ecm = ecm
    End Sub

    Public ReadOnly Property Name As String

    Public ReadOnly Property Ecm As Double

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
