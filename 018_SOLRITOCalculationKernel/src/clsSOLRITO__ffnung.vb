' Represents an opening by its centre, its size dx/dy and a set of status flags, and keeps its
' bounds and its sector as seen from the origin up to date. Every geometry setter recomputes the
' affected bounds, reruns the sector calculation on this object and replaces the effective sector
' with a fresh copy. Any changes made earlier to the effective sector are therefore lost. Reset
' clears the flags and copies the sector values back into the effective sector. Refresh runs two
' methods of an OpeningFunctions service fetched from the kernel.
Imports SOLRITO.Contracts
Imports System.Math

Public Class clsSOLRITO_Öffnung
    Public ausserhalb_5hm As Boolean
    Public ausserhalb_Decke As Boolean
    Public hinter_Stütze As Boolean
    Public Überschneidung_Öffnung As Boolean
    Public Überschneidung_Winkel As Boolean
    Public Überschneidung_Stütze As Boolean
    Public Winkel_IM_Winkel As Boolean
    Public Winkel_HINTER_Stütze As Boolean
    Public Winkel_VOLLHINTER_Stütze As Boolean

    Public dui As Double
    Public dua As Double
    Public dAlfaA As Double


    Public innerhalb15hm As Boolean
    Public SektorRetangle As Byte
    Public GrMa_3 As Boolean
    Public pos As String
    Public ID As Integer
    ''' <summary>
    ''' The first sector is computed from the geometry; the second is a separate object that
    ''' effSchnittwinkel returns.
    ''' </summary>
    Private mSchnittWinkel As New clsSOLRITO_Schnittwinkel()
    Private mEffSchnittWinkel As New clsSOLRITO_Schnittwinkel()

    Private m_dx As Double
    Private m_dy As Double

    Private m_xM As Double
    Private m_yM As Double
    Private m_MinX As Double
    Private m_MinY As Double
    Private m_MaxX As Double
    Private m_MaxY As Double
    Private m_Radius As Double

    Private m_serviceContainer As IApplicationService
    Private m_calculationKernelService As CalculationKernelServices


    Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
        Reset()
    End Sub

    ''' <summary>
    ''' A circle uses dx as its diameter, so dx 20 gives about 314.2; a rectangle gives dx·dy.
    ''' </summary>
    Public ReadOnly Property a As Double
        Get
            ' Uses the same threshold as Lochform.
            If Lochform = EnumDictionary.eLochform.eRechteck Then
                a = m_dx * m_dy
            Else
                a = 0.25 * PI * m_dx ^ 2
            End If
        End Get
    End Property

    Public ReadOnly Property Schnittwinkel As clsSOLRITO_Schnittwinkel
        Get
            Return mSchnittWinkel
        End Get
    End Property
    Public ReadOnly Property effSchnittwinkel As clsSOLRITO_Schnittwinkel
        Get
            Return mEffSchnittWinkel
        End Get
    End Property

    ' *** PROPERTIES ***
    Public ReadOnly Property MinX() As Double
        Get
            Return m_MinX
        End Get
    End Property

    Public ReadOnly Property maxX() As Double
        Get
            Return m_MaxX
        End Get
    End Property
    Public ReadOnly Property MinY() As Double

        Get
            Return m_MinY
        End Get
    End Property


    Public ReadOnly Property MaxY() As Double
        Get
            MaxY = m_MaxY
        End Get
    End Property

    Public Property dx() As Double
        Get
            Return m_dx
        End Get
        Set(Value As Double)
            ' dx updates both axes because a circle also takes its y extent from dx.
            m_dx = Value
            SetMinMax()
        End Set
    End Property


    Public Property dy() As Double
        Get
            Return m_dy
        End Get
        Set(Value As Double)
            m_dy = Value
            ' Only the y side is updated, since the x bounds do not depend on dy.
            SetMinMax_Y()
        End Set
    End Property


    Public Property xM As Double
        Get
            Return m_xM
        End Get
        Set(Value As Double)
            m_xM = Value
            SetMinMax_X()
        End Set
    End Property

    Public Property yM As Double
        Get
            Return m_yM
        End Get
        Set(Value As Double)
            m_yM = Value
            SetMinMax_Y()
        End Set
    End Property

    Public ReadOnly Property Radius As Double
        Get
            Return m_Radius
        End Get
    End Property

    Public ReadOnly Property Lochform As EnumDictionary.eLochform
        Get
            ' A dy below 0.0001, including the unset value 0, makes the opening a circle of
            ' diameter dx.
            If m_dy < 0.0001 Then
                Lochform = EnumDictionary.eLochform.eKreis
            Else
                Lochform = EnumDictionary.eLochform.eRechteck
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the points, the angles and deltaAlpha are copied back; the effective sector keeps its
    ''' own x01..y02.
    ''' </summary>
    Public Sub Reset()
        ausserhalb_5hm = False
        ausserhalb_Decke = False
        hinter_Stütze = False
        Überschneidung_Öffnung = False
        Überschneidung_Winkel = False
        Überschneidung_Stütze = False
        Winkel_IM_Winkel = False
        Winkel_HINTER_Stütze = False
        Winkel_VOLLHINTER_Stütze = False
        innerhalb15hm = False
        SektorRetangle = 0
        GrMa_3 = False
        If mEffSchnittWinkel IsNot Nothing Then
            mEffSchnittWinkel.x1 = mSchnittWinkel.x1
            mEffSchnittWinkel.y1 = mSchnittWinkel.y1
            mEffSchnittWinkel.x2 = mSchnittWinkel.x2
            mEffSchnittWinkel.y2 = mSchnittWinkel.y2
            mEffSchnittWinkel.Alpha1 = mSchnittWinkel.Alpha1
            mEffSchnittWinkel.Alpha2 = mSchnittWinkel.Alpha2
            mEffSchnittWinkel.deltaAlpha = mSchnittWinkel.deltaAlpha
        End If
    End Sub


    Public Sub Refresh()

        ' The service is looked up on each call, and the two methods run in the order shown.
        Dim openingServices As OpeningFunctions = m_calculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions))

        openingServices.Öff_Check_Kollision()
        openingServices.Öff_delta_ui(0, True)
    End Sub

    Private Sub SetMinMax()
        SetMinMax_X()
        SetMinMax_Y()
    End Sub

    Private Sub SetMinMax_X()
        m_MinX = m_xM - m_dx / 2
        m_MaxX = m_xM + m_dx / 2
        ' The radius is half of dx, for a rectangle as well.
        m_Radius = m_dx / 2

        ' Each X or Y update recomputes the sector, so SetMinMax runs it twice, and Clone runs it
        ' five times before the last setter leaves the final result.
        mSchnittWinkel.Berechnen(Me)

        ' A new object replaces the effective sector, so a reference taken earlier from
        ' effSchnittwinkel no longer follows this opening.
        mEffSchnittWinkel = Nothing
        mEffSchnittWinkel = mSchnittWinkel.Clone
    End Sub
    Private Sub SetMinMax_Y()
        If Lochform = EnumDictionary.eLochform.eRechteck Then
            m_MinY = m_yM - m_dy / 2
            m_MaxY = m_yM + m_dy / 2
        Else
            ' A circle also takes its y extent from its diameter dx.
            m_MinY = m_yM - m_dx / 2
            m_MaxY = m_yM + m_dx / 2
        End If

        mSchnittWinkel.Berechnen(Me)

        mEffSchnittWinkel = Nothing
        mEffSchnittWinkel = mSchnittWinkel.Clone
    End Sub

    ''' <summary>
    ''' Flags are copied first and geometry last. The geometry setters recompute both sectors, so
    ''' the copy's effective sector comes from its geometry, not from the source.
    ''' </summary>
    Public Function Clone() As clsSOLRITO_Öffnung
        Clone = New clsSOLRITO_Öffnung(m_serviceContainer, m_calculationKernelService)

        Clone.ausserhalb_5hm = ausserhalb_5hm
        Clone.ausserhalb_Decke = ausserhalb_Decke
        Clone.hinter_Stütze = hinter_Stütze
        Clone.Überschneidung_Öffnung = Überschneidung_Öffnung
        Clone.Überschneidung_Winkel = Überschneidung_Winkel
        Clone.Überschneidung_Stütze = Überschneidung_Stütze
        Clone.Winkel_IM_Winkel = Winkel_IM_Winkel
        Clone.Winkel_HINTER_Stütze = Winkel_HINTER_Stütze
        Clone.Winkel_VOLLHINTER_Stütze = Winkel_VOLLHINTER_Stütze

        Clone.dui = dui
        Clone.dua = dua
        Clone.dAlfaA = dAlfaA

        Clone.innerhalb15hm = innerhalb15hm
        Clone.SektorRetangle = SektorRetangle
        Clone.GrMa_3 = GrMa_3
        Clone.pos = pos
        Clone.ID = ID
        Clone.dx = dx
        Clone.dy = dy
        Clone.xM = xM
        Clone.yM = yM
    End Function

End Class
