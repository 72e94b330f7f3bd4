Public Class clsHDB_Anordnung

#Region "Properties"
    ''' <summary>
    ''' Distanz der Anschlüsse (Auswahl nach Veranlassung aus dem Baukörper Grund, feste Daten)
    ''' </summary>
    Public ReadOnly Property Distance_InSide() As Double
        Get
            ' Always 0; this class holds no state, so the value never depends on the arrangement.
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Distanz der Anschlüsse (Auswahl nach Veranlassung aus dem Baukörper Grund, feste Daten)
    ''' </summary>
    Public ReadOnly Property Distance_OutSide() As Double
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Gibt es geänderte Daten (nicht auf den Arbeitskopf) für diese Anordnung?
    ''' </summary>
    Public ReadOnly Property IsModified() As Boolean
        Get
            ' Always False, so callers never see this arrangement as changed.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Welche Stud Ausbildungen innerhalb von dieser Anordnung (ArbeitsTab. hamin) muss gerechnet werden
    ''' </summary>
    Public ReadOnly Property Str_Anord() As String
        Get
            ' Always String.Empty.
            Return String.Empty
        End Get
    End Property

#End Region

End Class
