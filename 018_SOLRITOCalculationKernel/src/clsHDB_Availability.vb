' Checks whether an anchor embedment depth ha can be made for each anchor diameter, and whether
' the chosen diameter needs a special construction. The constructor fills seven-slot tables of
' minimum, maximum and special depths. AnchorSpecification must run before Init, because Init uses
' the stored diameter to pick the limits it checks. Init resets the flags, evaluates every slot,
' calls the stud availability interface and raises Requesting events so a handler can show a
' message or answer a yes/no question. ErrorNr, SK, IsOk and IsSpecialHa then read the outcome.
Imports SOLRITO.Project
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports ASFrame.Extensions

Public Class clsHDB_Availability
    Implements IRequesting

    Public Event Requesting(sender As Object, e As RequestEventArgs) Implements IRequesting.Requesting

#Region " Privates "
    ''' <summary>
    ''' Slots 0 to 6 stand for diameters 10, 12, 14, 16, 18, 20 and 24/25 mm, as the Select Case
    ''' blocks below map them.
    ''' </summary>
    Private m_Ok(6) As Boolean
    Private m_SpezialAnchor(6) As Boolean
    Private m_minha(6) As Integer
    Private m_maxha(6) As Integer
    Private m_Specialha(6) As Integer
    Private m_ha As Integer
    Private m_ErrorCode As Integer
    Private m_AnchorDiameter As Integer
    Private m_SK As Boolean = False
    Private m_serviceContainer As IApplicationService
    Private m_calculationKernelService As CalculationKernelServices
#End Region

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService

        ' Every slot starts without an upper bound; only slot 4 gets a real maximum further down.
        For i As Integer = 0 To 6
            m_maxha(i) = Integer.MaxValue
        Next

        ' Example for 16 mm, slot 3: ha 150 is producible and special because 125 <= 150 <= 165,
        ' while ha 200 is producible and not special.
        m_minha(0) = 105
        m_Specialha(0) = 125
        m_minha(1) = 105
        m_Specialha(1) = 125
        m_minha(2) = 125
        m_Specialha(2) = 125
        m_minha(3) = 125
        m_Specialha(3) = 165
        ' The 18 mm slot is the only closed range, 205 to 295 mm. Its special depth of 0 means no
        ' positive ha counts as special.
        m_minha(4) = 205
        m_maxha(4) = 295
        m_Specialha(4) = 0
        m_minha(5) = 155
        m_Specialha(5) = 185
        m_minha(6) = 165
        m_Specialha(6) = 265
    End Sub

    'Die gewünschte Einbindetiefe des Ankers [mm]
    Public ReadOnly Property ha() As Integer
        Get
            Return m_ha
        End Get
    End Property

    Public ReadOnly Property ErrorNr() As Integer
        Get
            Return m_ErrorCode
        End Get
    End Property

    Public ReadOnly Property SK() As Boolean
        Get
            Return m_SK
        End Get
    End Property


    ''' <summary>
    ''' OK = Anker kann hergestellt werden, d.h. Einbindetiefe passt in das Sortiment
    ''' </summary>
    ''' <param name="dA">Ankerdurchmesser</param>
    Default Public ReadOnly Property IsOk(ByVal dA As Byte) As Boolean
        Get
            Select Case dA

                Case 10 'Durchmesser [mm]
                    ' 10 mm and 18 mm are only reported as producible in dBase3_HDB mode; in other
                    ' modes they give False whatever the table says.
                    If HdbData.StartProgramMode = ProgramMode.dBase3_HDB Then Return m_Ok(0) Else Return False

                Case 12 'Durchmesser [mm]
                    Return m_Ok(1)

                Case 14 'Durchmesser [mm]
                    Return m_Ok(2)

                Case 16 'Durchmesser [mm]
                    Return m_Ok(3)

                Case 18 'Durchmesser [mm]
                    If HdbData.StartProgramMode = ProgramMode.dBase3_HDB Then Return m_Ok(4) Else Return False

                Case 20 'Durchmesser [mm]
                    Return m_Ok(5)

                Case 24, 25 'Durchmesser [mm]
                    Return m_Ok(6)

                Case Else
                    ' Diameters outside the table never block, so they always report True.
                    Return True
            End Select

        End Get
    End Property

    Public ReadOnly Property IsSpecialHa(ByVal dA As Integer) As Boolean
        Get
            Dim spezialha As Integer
            Select Case dA
                Case 10 'Durchmesser [mm]
                    spezialha = m_Specialha(0)
                Case 12 'Durchmesser [mm]
                    spezialha = m_Specialha(1)
                Case 14 'Durchmesser [mm]
                    spezialha = m_Specialha(2)
                Case 16 'Durchmesser [mm]
                    spezialha = m_Specialha(3)
                Case 18 'Durchmesser [mm]
                    spezialha = m_Specialha(4)
                Case 20 'Durchmesser [mm]
                    spezialha = m_Specialha(5)
                Case 24, 25 'Durchmesser [mm]
                    spezialha = m_Specialha(6)
                ' spezialha stays 0 here, as in Init, so a diameter outside the table is special
                ' only for ha <= 0.
                Case Else
            End Select

            ' A depth at or below the special limit means special construction; for 12 mm, ha 125
            ' gives True and 126 gives False.
            Return m_ha <= spezialha
        End Get
    End Property

    ''' <summary>
    ''' Festlegung des Stud- und des Ankerdurchmesser
    ''' </summary>
    Public Sub AnchorSpecification(ByVal AnchorSize As Integer)
        ' Only stores the diameter; Init reads it, so call this first.
        m_AnchorDiameter = AnchorSize
    End Sub

    ''' <summary>
    ''' Initialisierung
    ''' </summary>
    ''' <param name="ha">Einbindetiefe des Ankers</param>
    ''' <param name="HDBCal">Schnittstelle zum Festlegen der Vorferfügbarkeitausstattung in H-Nut oder Anker-Kollektoren</param>
    ''' <remarks>hier erfolgt die Füllung der Daten auf die m_HDBHa entsprechend</remarks>
    Public Sub Init(ByVal ha As Integer, ByVal HDBCal As ISetStudAvailable)

        ' Reset so that an error or special flag from an earlier Init does not carry over.
        m_SK = False
        m_ErrorCode = 0

        'Die gewünschte Einbindetiefe des Ankers [mm]
        m_ha = ha

        Dim i As Integer
        For i = 0 To UBound(m_Ok)
            ' Example with ha 160: slots 0 to 3 become True, slot 4 False (below 205), slot 5
            ' True, slot 6 False (below 165).
            m_Ok(i) = (ha >= m_minha(i)) And (ha <= m_maxha(i))
            m_SpezialAnchor(i) = ha <= m_Specialha(i)
        Next

        Dim spezialha As Integer
        Dim minha As Integer
        Dim maxha As Integer

        Select Case m_AnchorDiameter
            Case 10
                minha = m_minha(0)
                maxha = m_maxha(0)
            Case 12
                minha = m_minha(1)
                maxha = m_maxha(1)
            Case 14
                minha = m_minha(2)
                maxha = m_maxha(2)
            Case 16
                minha = m_minha(3)
                maxha = m_maxha(3)
            Case 18
                minha = m_minha(4)
                maxha = m_maxha(4)
            Case 20
                minha = m_minha(5)
                maxha = m_maxha(5)
            Case 24, 25
                minha = m_minha(6)
                maxha = m_maxha(6)
            ' An unknown diameter gets the 10 mm lower bound of 105 mm and no upper bound.
            Case Else
                minha = m_minha(0)
                maxha = Integer.MaxValue
        End Select

        'Festlegung der Vorferfügbarkeitausstattung in H-Nut
        HDBCal.SetStudAvailable()

        ' The error code is set before any request. It therefore stays 1000 even when no view
        ' controller exists or data is being written back or copied; in that case no message is
        ' raised.
        If (ha < minha) Or (ha > maxha) Then
            m_ErrorCode = 1000

            Dim irequest As IViewController = m_serviceContainer.GetService(Of IViewController)()
            If irequest IsNot Nothing AndAlso irequest.IsDataWritingBack <> True _
            AndAlso irequest.IsDataCopying <> True Then
                ' The message carries whichever bound was broken: minha when ha is too small,
                ' otherwise maxha.
                If (ha < minha) Then
                    OnRequesting(New ParameterRequest(Of OkRequest)("AnchorHeightsCouldNotBeFabricated", 0,
                        New KeyValuePair(Of String, Double)("minha", minha),
                        New KeyValuePair(Of String, Double)("dA", m_AnchorDiameter)))
                Else
                    OnRequesting(New ParameterRequest(Of OkRequest)("AnchorHeightsCouldNotBeFabricated", 0,
                        New KeyValuePair(Of String, Double)("maxha", maxha),
                        New KeyValuePair(Of String, Double)("dA", m_AnchorDiameter)))
                End If
                Exit Sub
            End If

        Else
            ' Comparing with Nothing compares with 0, so a diameter that was never set skips the
            ' special check and SK stays False.
            If m_AnchorDiameter <> Nothing Then
                Select Case m_AnchorDiameter
                    Case 10
                        spezialha = m_Specialha(0)
                    Case 12
                        spezialha = m_Specialha(1)
                    Case 14
                        spezialha = m_Specialha(2)
                    Case 16
                        spezialha = m_Specialha(3)
                    Case 18
                        spezialha = m_Specialha(4)
                    Case 20
                        spezialha = m_Specialha(5)
                    Case 24
                        spezialha = m_Specialha(6)
                    Case 25
                        spezialha = m_Specialha(6)
                    Case Else
                        'z.B. 8mm Hilti Bolzen
                End Select

                ' An unknown diameter leaves spezialha at 0. Because ha has already passed the 105
                ' mm minimum, this branch is then never taken.
                If (ha <= spezialha) Then
                    Dim irequest As IViewController = m_serviceContainer.GetService(Of IViewController)()
                    ' Unlike the error branch, only write-back suppresses the question here. With
                    ' no controller, or during write-back, the special construction is accepted
                    ' without asking.
                    If irequest IsNot Nothing AndAlso irequest.IsDataWritingBack <> True Then
                        Dim paramReq = New ParameterRequest(Of YesNoRequest)("AnchorHeightTooSmallSpecialConstruction", 0)
                        OnRequesting(paramReq)
                        ' Only an explicit No rejects the depth, giving error 1000 with SK False.
                        ' Any other answer, including one left unset by handlers, sets SK.
                        If paramReq.Answer = YesNoRequest.No Then
                            m_ErrorCode = 1000
                            Exit Sub
                        End If
                        m_SK = True
                    Else
                        m_SK = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' RaiseEvent runs the handlers before returning, so an Answer they set on the request is
    ''' visible to Init right after this call.
    ''' </summary>
    Protected Sub OnRequesting(request As IRequest)
        RaiseEvent Requesting(Me, New RequestEventArgs(request))
    End Sub

End Class
