' Computes an angular sector layout around the St object it is given, with angles in degrees that
' wrap at 360. It stores the width of each of up to twelve sectors (mAlfa), their start and end
' angles (mAlfa_A, mAlfa_E), which sectors are on (mSektor), and one open range WhS_A to WhS_E.
' SetValue is the entry point: it resets the sector arrays and then dispatches on PL.norm to
' SetValue_ZUL or SetValue_DIN, which branch on the St.Fall string and the PL.Rand_* flags.
' Results stay in fields until the next SetValue call and are read through WhS_A, WhS_E, beta and
' Fall.
Imports SOLRITO.Common
Imports SOLRITO.Contracts
Imports SOLRITO.Kernel
Imports SellaVia.Foundation
Imports ASFrame.Extensions
<Service(False, True)>
Partial Public Class clsSOLRITO_u

    ''' <summary>
    ''' Backing caches for the ST and PL properties, filled on first read from the calculation
    ''' kernel service. Inside SetValue and its helpers, the parameters named St and PL shadow these
    ''' properties, so the helpers work on the passed objects.
    ''' </summary>
    Private _St As clsSOLRITO_Stütze = Nothing
    Private _PL As clsSOLRITO_Platte = Nothing
    ''' <summary>
    ''' Index 1 to 12 hold per-sector values. mAlfa(0) is written only in the ZUL branch for fall1
    ''' to fall4 and fall9, where it receives the sum of all twelve widths.
    ''' </summary>
    Private mAlfa(12) As Double
    Private mAlfa_A(12) As Double
    Private mAlfa_E(12) As Double
    ''' <summary>
    ''' Only indices 1 to 4 are written. SetValue does not reset this array, so any entry a branch
    ''' leaves alone keeps its value from the previous call.
    ''' </summary>
    Private mBeta(4) As Double
    Private mGamma1 As Double
    Private mGamma2 As Double
    Private mG1(12) As Double
    Private mG2(12) As Double
    ''' <summary>
    ''' Open range between the last on sector and the next one. WhS_E may exceed 360 when the range
    ''' crosses 0, for example 288 to 432.
    ''' </summary>
    Private mWhS_A As Double
    Private mWhS_E As Double
    ''' <summary>
    ''' Index 13 is never assigned here, so it stays False and acts as the stop marker for the
    ''' sector scans near the end of SetValue_ZUL.
    ''' </summary>
    Private mSektor(13) As Boolean
    Private mFall As String
    Private mFall_Old As String
    Private mC As Double
    Private mSa As Double
    Private mSb As Double


    Private m_serviceContainer As IApplicationService
    Private m_calculationKernelService As CalculationKernelServices


    ''' <summary>
    ''' Only stores the two service containers. ST, PL and SIA resolve their objects lazily on first
    ''' access.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
    End Sub


    ''' <summary>
    ''' Returns the selected design-code variant only when the calculation strategy supports
    ''' variants; otherwise it returns Nothing. The CType to ISIAClass throws if the selected
    ''' variant does not implement that interface.
    ''' </summary>
    Private ReadOnly Property SIA As ISIAClass
        Get
            Dim calcService As ICalculationService = m_serviceContainer.GetService(Of ICalculationService)()

            If (Not calcService Is Nothing) AndAlso (TypeOf calcService.CalculationStrategy Is IDesignCodeVariantsCalculation) Then
                Return CType(CType(calcService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, ISIAClass)
            End If

            Return Nothing
        End Get
    End Property

    Private ReadOnly Property SIA262 As ISIAClass
        Get
            Dim calcService As ICalculationService = m_serviceContainer.GetService(Of ICalculationService)()

            If (Not calcService Is Nothing) AndAlso (TypeOf calcService.CalculationStrategy Is IDesignCodeVariantsCalculation) Then
                Return CType(CType(calcService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, ISIAClass)
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Lazy fetch: the service is asked only while _PL is Nothing, so later reads return the same
    ''' instance.
    ''' </summary>
    Private ReadOnly Property PL() As clsSOLRITO_Platte
        Get

            If _PL Is Nothing Then _PL = m_calculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            Return _PL

        End Get
    End Property

    Private ReadOnly Property ST() As clsSOLRITO_Stütze
        Get

            If _St Is Nothing Then _St = m_calculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            Return _St

        End Get
    End Property

    Public ReadOnly Property WhS_A() As Double
        Get
            WhS_A = mWhS_A
        End Get
    End Property

    Public ReadOnly Property WhS_E() As Double
        Get
            WhS_E = mWhS_E
        End Get
    End Property

    ''' <summary>
    ''' Byte indexing rules out negative indices. Index 0 is never written, and any index above 4
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property beta(ByVal Index As Byte) As Double
        Get
            beta = mBeta(Index)
        End Get
    End Property

    Public ReadOnly Property Fall() As String
        Get
            Fall = mFall
        End Get
    End Property

    ''' <summary>
    ''' Callers must use this method rather than the private helpers, because the helpers only
    ''' switch sectors off and rely on the reset done here.
    ''' </summary>
    Public Sub SetValue(ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte)
        Dim i As Byte

        ' mFall is updated before the norm dispatch, so Fall reflects St even when the norm
        ' matches no case.
        mFall = St.Fall
        ' Every sector 0 to 12 starts on with zero widths and angles. Sectors a branch never sets
        ' keep these zeros.
        For i = 0 To 12
            mAlfa(i) = 0
            mAlfa_A(i) = 0
            mAlfa_E(i) = 0
            mSektor(i) = True
        Next i

        ' For any other norm nothing is computed, and WhS_A, WhS_E and mBeta keep their values
        ' from the last call.
        Select Case PL.norm
            Case eNorm.ZUL, eNorm.POLEN_ZUL
                SetValue_ZUL(St, PL)
            Case eNorm.DIN, eNorm.POLEN_DIN
                SetValue_DIN(St, PL)
            Case Else

        End Select

    End Sub

    Private Sub SetValue_DIN(ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte)
        Dim i As Byte
        Dim NumOfSektor As Byte
        With St
            ' Cal_C runs on St before .Fall is read below.
            .Cal_C()

            ' Beta1 -> Eingangswert
            ' Beta2 -> Winkel, der zum Beta1 dazu addiert wird
            ' Beta3 -> Winkelstellung, bezogen auf das PK
            Select Case .Fall
                Case "fall1", "fall5"
                    mBeta(1) = 0
                    mBeta(2) = 360
                    mBeta(3) = 0
                Case "fall2", "fall3", "fall6", "fall9" 'Stütze an Plattenecke
                    ' Gives mBeta(1) = 144 and mBeta(2) = 216. The four Rand flags are tested in
                    ' order, and the first True one sets mBeta(3). If none is set, mBeta(3) keeps
                    ' its earlier value.
                    mBeta(1) = 90 * 1.6
                    mBeta(2) = 360 - mBeta(1)
                    If PL.Rand_Oben Then
                        mBeta(3) = 90 + mBeta(1) / 2
                    ElseIf PL.Rand_Links Then
                        mBeta(3) = 180 + mBeta(1) / 2
                    ElseIf PL.Rand_Unten Then
                        mBeta(3) = 270 + mBeta(1) / 2
                    ElseIf PL.Rand_Rechts Then
                        mBeta(3) = 0 + mBeta(1) / 2
                    End If
                Case "fall4", "fall7", "fall8" ' Sütze an Plattenrand
                    ' Gives mBeta(1) = 252 and mBeta(2) = 108. The nested flag test picks one of
                    ' four fixed start angles.
                    mBeta(1) = 252
                    mBeta(2) = 360 - mBeta(1)
                    If PL.Rand_Oben Then
                        If PL.Rand_Links Then
                            mBeta(3) = 261
                        Else
                            mBeta(3) = 171
                        End If
                    Else
                        If PL.Rand_Links Then
                            mBeta(3) = 351
                        Else
                            mBeta(3) = 81
                        End If
                    End If
            End Select

            ' DIN uses one sector of width mBeta(2) that starts at mBeta(3). For fall1 and fall5
            ' this is 0 to 360 with no open range.
            mAlfa(1) = mBeta(2)
            mAlfa_A(1) = mBeta(3)
            mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

            ' A sector that runs past 360 is split at 0. For fall2 with Rand_Oben, 162 + 216 =
            ' 378, so sector 1 becomes 162 to 360 (198 wide) and sector 2 becomes 0 to 18.
            If mAlfa_E(1) > 360 Then
                mAlfa(2) = mAlfa_E(1) - 360
                mAlfa_A(2) = 0
                mAlfa_E(2) = mAlfa(2)

                mAlfa(1) = mAlfa(1) - mAlfa(2)
                mAlfa_E(1) = 360
                NumOfSektor = 3
            Else
                NumOfSektor = 2
            End If

            ' NumOfSektor is the first unused index, so only sector 1, or sectors 1 and 2, stay
            ' on.
            For i = NumOfSektor To 12
                mSektor(i) = False
            Next i

            mWhS_A = 0
            mWhS_E = 0

            ' The open range ends where sector 1 starts and is mBeta(1) wide. For the fall2
            ' Rand_Oben case this gives 18 to 162.
            mWhS_E = mAlfa_A(1)
            mWhS_A = mWhS_E - mBeta(1)
            ' Keeps WhS_A non-negative by shifting both ends up by 360. With Rand_Rechts, 72 - 144
            ' = -72 becomes WhS_A = 288 and WhS_E = 432.
            If mWhS_A < 0 Then
                mWhS_E += 360
                mWhS_A = 360 + mWhS_A
            End If
        End With
    End Sub

    Private Sub SetValue_ZUL(ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte)
        Dim X As Double
        Dim Y As Double
        Dim e As Double
        Dim i As Integer
        Dim NumOfSektor As Byte

        With St
            ' e is half of PL.hm and serves as the reference length for the gamma angles.
            e = PL.hm / 2
            ' All four beta angles default to 45. Each Fall case overrides only the ones it needs,
            ' and the second Select reads all four.
            mBeta(1) = 45
            mBeta(2) = 45
            mBeta(3) = 45
            mBeta(4) = 45
            mGamma1 = 0
            mGamma2 = 0

            Select Case St.Fall
                Case "fall2" ' Sütze an Rand
                    ' Gamma is capped at 45 once ry reaches e/√2. Below that it is atan(ry/e)
                    ' converted to degrees; for example, ry = e/2 gives about 26.57.
                    If .ry >= e / Math.Sqrt(2) Then
                        mGamma1 = 45
                    Else
                        mGamma1 = (Math.Atan(.ry / e)) * 180 / Math.PI
                    End If
                    mGamma2 = mGamma1

                    ' The Rand_Oben flag decides which pair of betas takes gamma and which three
                    ' sectors are switched off: 3 to 5 with the flag, 9 to 11 without.
                    If PL.Rand_Oben Then
                        mBeta(1) = mGamma1
                        mBeta(2) = mBeta(1)
                        For i = 3 To 5
                            mSektor(i) = False
                        Next
                    Else
                        mBeta(3) = mGamma1
                        mBeta(4) = mBeta(3)
                        For i = 9 To 11
                            mSektor(i) = False
                        Next
                    End If
                Case "fall3" ' Sütze an Rand
                    If .rx >= e / Math.Sqrt(2) Then
                        mGamma1 = 45
                    Else
                        mGamma1 = (Math.Atan(.rx / e)) * 180 / Math.PI
                    End If
                    mGamma2 = mGamma1

                    ' Like fall2 but uses rx. The affected betas get 90 - gamma, and the sectors
                    ' switched off are 6 to 8, or 1, 2 and 12.
                    If PL.Rand_Links Then
                        mBeta(2) = 90 - mGamma1
                        mBeta(3) = mBeta(2)
                        For i = 6 To 8
                            mSektor(i) = False
                        Next
                    Else
                        mBeta(1) = 90 - mGamma1
                        mBeta(4) = mBeta(1)
                        For i = 1 To 2
                            mSektor(i) = False
                        Next
                        mSektor(12) = False
                    End If
                Case "fall4" ' Sütze an Ecke
                    If .ry >= e / Math.Sqrt(2) Then
                        mGamma1 = 45
                    Else
                        mGamma1 = (Math.Atan(.ry / e)) * 180 / Math.PI
                    End If
                    If .rx >= e / Math.Sqrt(2) Then
                        mGamma2 = 45
                    Else
                        mGamma2 = (Math.Atan(.rx / e)) * 180 / Math.PI
                    End If

                    ' Both gammas are used. Each of the four flag combinations sets two betas and
                    ' switches off six sectors, wrapping through 12 and 1 where needed.
                    If PL.Rand_Oben Then
                        If PL.Rand_Links Then
                            mBeta(1) = mGamma1
                            mBeta(3) = 90 - mGamma2
                            For i = 3 To 8
                                mSektor(i) = False
                            Next
                        Else
                            mBeta(2) = mGamma1
                            mBeta(4) = 90 - mGamma2
                            For i = 1 To 5
                                mSektor(i) = False
                            Next
                            mSektor(12) = False
                        End If
                    Else
                        If PL.Rand_Links Then
                            mBeta(2) = 90 - mGamma2
                            mBeta(4) = mGamma1
                            For i = 6 To 11
                                mSektor(i) = False
                            Next
                        Else
                            mBeta(1) = 90 - mGamma2
                            mBeta(3) = mGamma1
                            For i = 9 To 12
                                mSektor(i) = False
                            Next
                            For i = 1 To 2
                                mSektor(i) = False
                            Next
                        End If
                    End If

                Case "fall5" ' Sütze an Rand
                    ' Full circle, as in DIN. mBeta(4) keeps its default of 45 but is not read on
                    ' the fall5 path.
                    mBeta(1) = 0
                    mBeta(2) = 360
                    mBeta(3) = 0
                Case "fall6" ' Sütze an Ecke
                    X = .ry + .d / 2
                    ' Capping X keeps the ratio 2X/(d + hm) at most 1/√2, which gives a fixed
                    ' upper bound for the distance used.
                    If X > (.d + PL.hm) / (2 * Math.Sqrt(2)) Then X = (.d + PL.hm) / (2 * Math.Sqrt(2))
                    ' mBeta(1) is twice the ACosGrad result and mBeta(2) is the rest of 360. The
                    ' start angle mBeta(3) is then chosen by the first True Rand flag, as in DIN.
                    mBeta(1) = 2 * ACosGrad(2 * X / (.d + PL.hm))
                    mBeta(2) = 360 - mBeta(1)
                    If PL.Rand_Oben Then
                        mBeta(3) = 90 + mBeta(1) / 2
                    ElseIf PL.Rand_Links Then
                        mBeta(3) = 180 + mBeta(1) / 2
                    ElseIf PL.Rand_Unten Then
                        mBeta(3) = 270 + mBeta(1) / 2
                    ElseIf PL.Rand_Rechts Then
                        mBeta(3) = 0 + mBeta(1) / 2
                    End If
                Case "fall7" ' Sütze an Ecke
                    X = .ry + .d / 2
                    If X > (.d + PL.hm) / (2 * Math.Sqrt(2)) Then X = (.d + PL.hm) / (2 * Math.Sqrt(2))
                    Y = .rx + .d / 2
                    If Y > (.d + PL.hm) / (2 * Math.Sqrt(2)) Then Y = (.d + PL.hm) / (2 * Math.Sqrt(2))

                    ' Combines the capped X and Y ratios in the same way as fall6. The flag pair
                    ' selects which ACosGrad term offsets the start angle from 0, 90, 180 or 270.
                    mBeta(1) = 90 + ACosGrad(2 * X / (.d + PL.hm)) + ACosGrad(2 * Y / (.d + PL.hm))
                    mBeta(2) = 360 - mBeta(1)
                    If PL.Rand_Oben Then
                        If PL.Rand_Links Then
                            mBeta(3) = 180 + ACosGrad(2 * Y / (.d + PL.hm))
                        Else
                            mBeta(3) = 90 + ACosGrad(2 * X / (.d + PL.hm))
                        End If
                    Else
                        If PL.Rand_Links Then
                            mBeta(3) = 270 + ACosGrad(2 * X / (.d + PL.hm))
                        Else
                            mBeta(3) = ACosGrad(2 * Y / (.d + PL.hm))
                        End If
                    End If
                Case "fall8" ' Sütze an Rand und an Platte mit Stahlbetondom
                    ' fall8 only switches sectors off here. Each flag combination leaves four
                    ' consecutive sectors on, whose angles are set in the second Select.
                    If PL.Rand_Oben Then
                        If PL.Rand_Links Then
                            For i = 2 To 9
                                mSektor(i) = False
                            Next
                        Else
                            For i = 1 To 6
                                mSektor(i) = False
                            Next
                            For i = 11 To 12
                                mSektor(i) = False
                            Next
                        End If
                    Else
                        If PL.Rand_Links Then
                            For i = 5 To 12
                                mSektor(i) = False
                            Next
                        Else
                            For i = 1 To 3
                                mSektor(i) = False
                            Next
                            For i = 8 To 12
                                mSektor(i) = False
                            Next
                        End If
                    End If
                Case "fall9" ' Sütze an Rand und an Platte mit Stahlbetonrand
                    ' The flags are tested in order. The edge found sets its beta pair to 0 or 90
                    ' and switches off the three sectors facing that edge.
                    If PL.Rand_Oben Then
                        mBeta(1) = 0
                        mBeta(2) = 0
                        For i = 3 To 5
                            mSektor(i) = False
                        Next
                    ElseIf PL.Rand_Unten Then
                        mBeta(3) = 0
                        mBeta(4) = 0
                        For i = 9 To 11
                            mSektor(i) = False
                        Next
                    ElseIf PL.Rand_Links Then
                        mBeta(2) = 90
                        mBeta(3) = 90
                        For i = 6 To 8
                            mSektor(i) = False
                        Next
                    ElseIf PL.Rand_Rechts Then
                        mBeta(1) = 90
                        mBeta(4) = 90
                        For i = 1 To 2
                            mSektor(i) = False
                        Next
                        mSektor(12) = False
                    End If
            End Select 'St.Fall

            Select Case St.Fall
                Case "fall1", "fall2", "fall3", "fall4", "fall9" 'Stütze an Rand oder Ecke mit Stahlbetonrand
                    ' Sectors 1, 4, 7 and 10 are centred on the axes and sized from d, b and hm.
                    ' Sector 7 copies 1 and sector 10 copies 4.
                    mAlfa(1) = 2 * AtanGrad((.d + PL.hm), .b)
                    X = e * CosGrad(mBeta(1))
                    Y = e * SinGrad(mBeta(1))
                    ' Each pair of neighbouring sectors (2 and 3, 5 and 6, 8 and 9, 11 and 12)
                    ' shares the span left by AtanGrad(d, b + hm) minus half the axis sector. The
                    ' split point comes from the beta of that quadrant projected at distance e.
                    mAlfa(2) = AtanGrad(.d / 2 + X, .b / 2 + Y) - mAlfa(1) / 2
                    mAlfa(3) = AtanGrad(.d, .b + PL.hm) - mAlfa(1) / 2 - mAlfa(2)
                    mAlfa(4) = 2 * AtanGrad((.b + PL.hm), .d)

                    mAlfa(7) = mAlfa(1)
                    X = e * CosGrad(mBeta(2))
                    Y = e * SinGrad(mBeta(2))
                    mAlfa(6) = AtanGrad(.d / 2 + X, .b / 2 + Y) - mAlfa(7) / 2
                    mAlfa(5) = AtanGrad(.d, .b + PL.hm) - mAlfa(7) / 2 - mAlfa(6)


                    X = e * CosGrad(mBeta(3))
                    Y = e * SinGrad(mBeta(3))
                    mAlfa(8) = AtanGrad(.d / 2 + X, .b / 2 + Y) - mAlfa(7) / 2
                    mAlfa(9) = AtanGrad(.d, .b + PL.hm) - mAlfa(7) / 2 - mAlfa(8)

                    mAlfa(10) = mAlfa(4)
                    X = e * CosGrad(mBeta(4))
                    Y = e * SinGrad(mBeta(4))
                    mAlfa(12) = AtanGrad(.d / 2 + X, .b / 2 + Y) - mAlfa(1) / 2
                    mAlfa(11) = AtanGrad(.d, .b + PL.hm) - mAlfa(1) / 2 - mAlfa(12)

                    ' The total is accumulated here, but the chaining below does not use it.
                    mAlfa(0) = mAlfa(1)
                    For i = 2 To 12
                        mAlfa(0) = mAlfa(0) + mAlfa(i)
                    Next i

                    'Berechnung von Alfa_Am u. Alfa_Em
                    'Berechnung der Winkel AMR, AER
                    mAlfa_A(1) = -mAlfa(1) / 2
                    ' Chains the sectors end to end, so A(i+1) = E(i), starting from -mAlfa(1)/2
                    ' to centre sector 1 on 0.
                    For i = 1 To 11
                        mAlfa_E(i) = mAlfa_A(i) + mAlfa(i)
                        mAlfa_A(i + 1) = mAlfa_E(i)
                    Next
                    mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)

                    ' Sector 1 is then moved to straddle 360, so E(1) = 360 + mAlfa(1)/2. The WhS
                    ' scan subtracts 360 when it uses this end.
                    mAlfa_A(1) = 360 - mAlfa(1) / 2
                    mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

                Case "fall5", "fall6", "fall7" ' Sütze an Rand oder Ecke
                    ' Same single-sector layout and split at 0 as SetValue_DIN, using the betas
                    ' from the first Select.
                    mAlfa(1) = mBeta(2)
                    mAlfa_A(1) = mBeta(3)
                    mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

                    If mAlfa_E(1) > 360 Then
                        mAlfa(2) = mAlfa_E(1) - 360
                        mAlfa_A(2) = 0
                        mAlfa_E(2) = mAlfa(2)

                        mAlfa(1) = mAlfa(1) - mAlfa(2)
                        mAlfa_E(1) = 360
                        NumOfSektor = 3
                    Else
                        NumOfSektor = 2
                    End If

                    For i = NumOfSektor To 12
                        mSektor(i) = False
                    Next i

                Case "fall8" ' Sütze an Rand und an Platte mit Stahlbetondom
                    ' Each branch lays four touching sectors: two axis sectors of half-width t =
                    ' AtanGrad(d + hm, d), with two equal sectors between them that meet at a
                    ' 45-degree diagonal.
                    If PL.Rand_Oben Then
                        If PL.Rand_Links Then
                            mAlfa_A(10) = 270 - AtanGrad(.d + PL.hm, .d)
                            mAlfa_E(10) = 270 + AtanGrad(.d + PL.hm, .d)
                            mAlfa(10) = mAlfa_E(10) - mAlfa_A(10)

                            ' With Rand_Oben and Rand_Links: E(10) = 270 + t, sector 11 is 45 - t
                            ' wide, and E(12) = 360 - t, which equals the start of sector 1 after
                            ' it is moved up by 360.
                            mAlfa_A(11) = mAlfa_E(10)
                            mAlfa_E(11) = 315
                            mAlfa(11) = mAlfa_E(11) - mAlfa_A(11)
                            mAlfa(12) = mAlfa(11)
                            mAlfa_A(12) = mAlfa_E(11)
                            mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)

                            mAlfa_A(1) = -AtanGrad(.d + PL.hm, .d)
                            mAlfa_E(1) = AtanGrad(.d + PL.hm, .d)
                            mAlfa(1) = mAlfa_E(1) - mAlfa_A(1)
                            mAlfa_A(1) = 360 + mAlfa_A(1)
                            mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)
                        Else ' Stütze an Rand und Platte rechts 
                            mAlfa_A(7) = 180 - AtanGrad(.d + PL.hm, .d)
                            mAlfa_E(7) = 180 + AtanGrad(.d + PL.hm, .d)
                            mAlfa(7) = mAlfa_E(7) - mAlfa_A(7)
                            mAlfa_A(8) = mAlfa_E(7)
                            mAlfa_E(8) = 225
                            mAlfa(8) = mAlfa_E(8) - mAlfa_A(8)
                            mAlfa(9) = mAlfa(8)
                            mAlfa_A(9) = mAlfa_E(8)
                            mAlfa_E(9) = mAlfa_A(9) + mAlfa(9)
                            mAlfa_A(10) = 270 - AtanGrad(.d + PL.hm, .d)
                            mAlfa_E(10) = 270 + AtanGrad(.d + PL.hm, .d)
                            mAlfa(10) = mAlfa_E(10) - mAlfa_A(10)

                        End If
                    ElseIf PL.Rand_Links Then
                        ' Sectors 1 to 4 are set, with 1 centred on 0 and 4 on 90. E(3) = 90 - t =
                        ' A(4), so the run has no gaps.
                        mAlfa_A(1) = -AtanGrad(.d + PL.hm, .d)
                        mAlfa_E(1) = AtanGrad(.d + PL.hm, .d)
                        mAlfa(1) = mAlfa_E(1) - mAlfa_A(1)
                        mAlfa_A(2) = mAlfa_E(1)
                        mAlfa_E(2) = 45
                        mAlfa(2) = mAlfa_E(2) - mAlfa_A(2)
                        mAlfa(3) = mAlfa(2)
                        mAlfa_A(3) = mAlfa_E(2)
                        mAlfa_E(3) = mAlfa_A(3) + mAlfa(3)

                        mAlfa_A(4) = 90 - AtanGrad(.d + PL.hm, .d)
                        mAlfa_E(4) = 90 + AtanGrad(.d + PL.hm, .d)
                        mAlfa(4) = mAlfa_E(4) - mAlfa_A(4)

                        mAlfa_A(1) = 360 + mAlfa_A(1)
                        mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)
                    Else ' Stütze an Rand und Platte rechts/unter
                        ' Sectors 4 to 7 are set, with 4 centred on 90 and 7 on 180. The diagonal
                        ' at 135 makes E(6) = 180 - t = A(7).
                        mAlfa_A(4) = 90 - AtanGrad(.d + PL.hm, .d)
                        mAlfa_E(4) = 90 + AtanGrad(.d + PL.hm, .d)
                        mAlfa(4) = mAlfa_E(4) - mAlfa_A(4)
                        mAlfa_A(5) = mAlfa_E(4)
                        mAlfa_E(5) = 135
                        mAlfa(5) = mAlfa_E(5) - mAlfa_A(5)
                        mAlfa(6) = mAlfa(5)
                        mAlfa_A(6) = mAlfa_E(5)
                        mAlfa_E(6) = mAlfa_A(6) + mAlfa(6)

                        mAlfa_A(7) = 180 - AtanGrad(.d + PL.hm, .d)
                        mAlfa_E(7) = 180 + AtanGrad(.d + PL.hm, .d)
                        mAlfa(7) = mAlfa_E(7) - mAlfa_A(7)
                    End If

            End Select 'St.Fall

            'Berechnung von WhS_A und WhS_E
            'Schlitzöffnung ermitteln
            mWhS_A = 0
            mWhS_E = 0
            Select Case St.Fall
                ' Finds the open range by scanning the sector flags. It relies on at least one
                ' sector in 1 to 12 being on, which every branch for these Fall values leaves.
                Case "fall2", "fall3", "fall4", "fall8", "fall9" 'Stütze an Rand oder Ecke
                    NumOfSektor = 0
                    ' When sector 1 is on, the range starts after the run of on sectors that
                    ' begins at 1. For fall2 with Rand_Oben, the scan stops at 3, giving WhS_A =
                    ' E(2).
                    If mSektor(1) Then ' Immer bei Rand und Ecke der Fall
                        i = 1
                        Do
                            i = i + 1
                        Loop While mSektor(i)
                        mWhS_A = mAlfa_E(i - 1)
                        ' Only sector 1 ends above 360 after the shift, so only a stop at i = 2
                        ' needs bringing back below 360.
                        If i = 2 And mWhS_A > 360 Then
                            mWhS_A = mWhS_A - 360
                        End If
                        ' Skips off sectors up to the next on sector, or up to index 13.
                        Do
                            i = i + 1
                        Loop While Not (mSektor(i) Or i = 13)

                        ' If no on sector follows, the range closes at the start of sector 1.
                        If i <= 12 Then
                            mWhS_E = mAlfa_A(i)
                        Else
                            mWhS_E = mAlfa_A(1)
                        End If
                    Else
                        ' When sector 1 is off, the first on sector gives the end of the range,
                        ' shifted by 360 so it lies above the start.
                        i = 0
                        Do
                            i = i + 1
                        Loop While mSektor(i) = False
                        ' For fall8 with Rand_Oben only, sector 7 is the first on, so WhS_E = 540
                        ' - t. The run then ends at sector 10, so WhS_A = 270 + t.
                        mWhS_E = mAlfa_A(i) + 360
                        Do
                            i = i + 1
                        Loop While mSektor(i)
                        mWhS_A = mAlfa_E(i - 1)
                    End If
                Case "fall5", "fall6", "fall7"

                    ' Same rule as SetValue_DIN: the open range is mBeta(1) wide, ends at the
                    ' start of sector 1, and is shifted by 360 when it would start below 0.
                    mWhS_E = mAlfa_A(1)
                    mWhS_A = mWhS_E - mBeta(1)
                    If mWhS_A < 0 Then
                        mWhS_E = mWhS_E + 360
                        mWhS_A = 360 + mWhS_A
                    End If

            End Select 'St.Fall
        End With
    End Sub

End Class
