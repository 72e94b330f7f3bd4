''' <summary>
''' Shared fields: every reader and writer uses the same values process-wide.
''' </summary>
Public Class VARIABLE
    ''' <summary>
    ''' Verteilungbreite
    ''' </summary>
    Public Shared B As Double = 0
    ''' <summary>
    ''' Verteilungtiefe
    ''' </summary>
    Public Shared D As Double = 0
    ''' <summary>
    ''' Anordnungsgruppe
    ''' </summary>
    Public Shared Anordnungsgruppe As String = String.Empty
End Class
