Imports SOLRITO.Contracts

Public Class clsHDB_DATA_Öffnungen

    Dim DatenCol As Collection
    Dim DatenID As Integer
    Dim RestoreDatenCol As Collection
    Private m_Change As Boolean
    Private m_IsCopyData As Boolean
#Region "privates Arbeitgeberobjekt als Schnittstelle nach außen"
    Private m_serviceContainer As IApplicationService
    Private m_calculationKernelService As CalculationKernelServices
#End Region

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService

        DatenCol = New Collection
        DatenID = 1
        m_Change = False
        m_IsCopyData = False
    End Sub

    Public Property Change() As Boolean
        Get
            Return m_Change
        End Get
        Set(ByVal Wert As Boolean)
            m_Change = Wert
        End Set
    End Property
    Public ReadOnly Property IsCopyData() As Boolean
        Get
            Return m_IsCopyData
        End Get
    End Property

    ''' <summary>
    ''' hinzufügen einer neuen Öffnung in die Liste Datenöffnung
    ''' </summary>
    ''' <param name="Position">Pos der Öffnung</param>
    ''' <returns>neue Öffnung</returns>
    Public Function add(ByVal Position As String) As clsSOLRITO_Öffnung
        Dim aOpening As New clsSOLRITO_Öffnung(m_serviceContainer, m_calculationKernelService)
        aOpening.pos = Position
        aOpening.ID = DatenID
        ' Str puts a leading space before positive numbers, e.g. Str(3) = " 3", so string-key
        ' lookups through Item must use the same form.
        DatenCol.Add(aOpening, Str(DatenID))
        ' IDs keep rising after Remove and are not reused until Clear or Restore.
        DatenID += 1
        add = aOpening
        aOpening = Nothing
        m_Change = True
    End Function

    ''' <summary>
    ''' Rückgabe der Öffnunng, die an Stelle ItemNr steht
    ''' </summary>
    ''' <param name="ItemNr">ItemNr</param>
    ''' <returns>Datenöffnung item</returns>
    Default Public ReadOnly Property Item(ByVal ItemNr As Object) As clsSOLRITO_Öffnung
        Get
            'ItemNr ist entweder die Index-Nummer (Integer) oder der Key (String) in der Collection
            Return DatenCol.Item(ItemNr)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = DatenCol.Count
        End Get
    End Property

    Public Sub Clear()
        Dim AnzDaten As Integer
        Dim i As Integer

        AnzDaten = Count()
        ' The Collection is 1-based and closes gaps, so removing position 1 Count times empties
        ' it.
        For i = 1 To AnzDaten
            Remove(1)
        Next

        DatenID = 1
        ' Clear counts as unchanged, although each Remove set m_Change to True.
        m_Change = False
    End Sub

    ''' <summary>
    ''' ItemNr is the position, not the string key.
    ''' </summary>
    Public Sub Remove(ByVal ItemNr As Integer)
        DatenCol.Remove(ItemNr)
        m_Change = True
    End Sub

    Public Sub Restore_Save()
        RestoreDatenCol = New Collection
        Dim aOpening As clsSOLRITO_Öffnung
        For n As Integer = 1 To DatenCol.Count
            aOpening = DatenCol.Item(n)
            ' Clones are kept so later edits to the openings do not alter the snapshot.
            RestoreDatenCol.Add(aOpening.Clone)
        Next
    End Sub

    ''' <summary>
    ''' Needs an earlier Restore_Save; otherwise RestoreDatenCol is Nothing and the loop fails. Copies
    ''' of the snapshot objects go into the list with keys renumbered from " 1", and m_Change is
    ''' not touched.
    ''' </summary>
    Public Sub Restore()
        DatenCol = Nothing : DatenCol = New Collection
        DatenID = 1
        For n As Integer = 1 To RestoreDatenCol.Count
            DatenCol.Add(CType(RestoreDatenCol(n), clsSOLRITO_Öffnung).Clone, Str(DatenID))
            DatenID += 1
        Next
    End Sub

    Public Sub Restore_Free()
        RestoreDatenCol = Nothing
    End Sub
End Class
