' Models a column by a case string, two sizes d and b, a centre and an angle, and derives from
' them its bounding box, cross-section area, an equivalent size c and points on its outline.
' Setting d, b, xM or yM calls SetMinMax, whose shape rule depends on the current case. Setting
' Fall or Alfa does not, so after changing either the caller must call SetMinMax or set a geometry
' property before reading the bounds. Cal_C must likewise run before c is read. The centre is also
' mirrored into a point object that GetPointOfColumn measures from.
Imports SOLRITO.Contracts
Imports SellaVia.Common.Contracts
Imports SellaVia.Math
Imports System.Math


<Service(False, True)>
Public Class clsSOLRITO_Stütze

#Region "Declarations"

    ''' <summary>
    ''' Cases are matched as exact lower-case strings such as "fall8"; any unlisted value takes the
    ''' default branch.
    ''' </summary>
    Private mFall As String
    Private mOldCase As String
    Private md As Double
    Private mB As Double
    Private mrx, mry As Double
    Private mQ As Double
    Private mQdyn As Double
    Private mQdynMin As Double
    Private mBetaDyn As Double
    Private mLEF As Double
    Private msym As Double
    Private m_a1 As Double
    Private m_b1 As Double

    Private m_anordnungsgruppe As String

    Private mxM As Double
    Private myM As Double
    Private mMinX As Double
    Private mMinY As Double
    Private mMaxX As Double
    Private mMaxY As Double
    Private mAlfa As Double
    Private mC As Double
    ''' <summary>
    ''' The Fall setter resets this to 0 whenever the new case is not "fall8".
    ''' </summary>
    Public Quadrant As Byte
    ''' <summary>
    ''' The xM and yM setters keep this point in step with the centre.
    ''' </summary>
    Private mMPunkt As New clsPoint

#End Region

#Region "Properties"
    Public Property Anordnungsgruppe As String
        Get
            Return m_anordnungsgruppe
        End Get
        Set(value As String)
            m_anordnungsgruppe = value
        End Set
    End Property
    Private mIsBladeColumn As Boolean
    Public Property IsBladeColumn As Boolean
        Get
            Return mIsBladeColumn
        End Get
        Set(value As Boolean)
            mIsBladeColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the ETA calculation when a blade column with a steel shear head shares its critical
    ''' section with the neighbouring perimeter.
    ''' </summary>
    Public Property IsSharedCriticalSection As Boolean


    Public Property Fall As String
        Get
            Return mFall
        End Get
        Set(value As String)
            ' Assigning the same case again still overwrites OldCase with that case.
            mOldCase = mFall
            mFall = value
            If mFall <> "fall8" Then Quadrant = 0
        End Set
    End Property


    Public ReadOnly Property OldCase As String
        Get
            Return mOldCase
        End Get
    End Property

    Public Property d As Double
        Get
            Return md
        End Get
        Set(value As Double)
            md = value
            SetMinMax()
        End Set
    End Property

    Public Property b As Double
        Get
            Return mB
        End Get
        Set(value As Double)
            mB = value
            SetMinMax()
        End Set
    End Property

    Public Property rx As Double
        Get
            Return mrx
        End Get
        Set(value As Double)
            mrx = value
        End Set
    End Property

    Public Property ry As Double
        Get
            Return mry
        End Get
        Set(value As Double)
            mry = value
        End Set
    End Property

    Public Property Q As Double
        Get
            Return mQ
        End Get
        Set(value As Double)
            mQ = value
        End Set
    End Property

    ''' <summary>
    ''' Vt and Vd are read-only views of the same stored value as Q.
    ''' </summary>
    Public ReadOnly Property Vt As Double
        Get
            Return mQ
        End Get
    End Property

    Public ReadOnly Property Vd As Double
        Get
            Return mQ
        End Get
    End Property

    Public Property Qdyn As Double
        Get
            Return mQdyn
        End Get
        Set(value As Double)
            mQdyn = value
        End Set
    End Property

    Public Property QdynMin As Double
        Get
            Return mQdynMin
        End Get
        Set(value As Double)
            mQdynMin = value
        End Set
    End Property

    Public Property BetaDyn As Double
        Get
            Return mBetaDyn
        End Get
        Set(value As Double)
            mBetaDyn = value
        End Set
    End Property

    Public Property LEF As Double
        Get
            Return mLEF
        End Get
        Set(value As Double)
            mLEF = value
            ' LEF is a percentage, so LEF 15 gives sym 1.15; sym changes only here and stays 0
            ' until LEF is first assigned.
            msym = 1 + mLEF / 100
        End Set
    End Property

    Public ReadOnly Property sym As Double
        Get
            Return msym
        End Get
    End Property


    Public ReadOnly Property mPunkt As clsPoint
        Get
            Return mMPunkt
        End Get
    End Property

    Public Property Alfa As Double
        Get
            Return mAlfa
        End Get
        Set(value As Double)
            mAlfa = value
        End Set
    End Property

    Public ReadOnly Property a As Double
        Get
            ' If b is 0.01 or less, the column is treated as a circle of diameter d in every case;
            ' d 50 gives about 1963.5.
            If mB > 0.01 Then
                Select Case mFall
                    Case Is = "fall8"
                        ' For fall8 with d ≥ b the area is 2·d·b − b², so d 50 and b 30 give 2100;
                        ' otherwise it is d².
                        If md >= mB Then
                            a = 2 * md * mB - mB ^ 2
                        Else
                            a = md ^ 2
                        End If
                    Case Is = "fall10"
                        If md >= mB Then
                            ' A circle of the smaller size plus a rectangle of the remaining
                            ' length: d 50 and b 30 give 706.9 + 600 ≈ 1306.9.
                            a = PI / 4 * mB ^ 2 + mB * (md - mB)
                        Else
                            a = PI / 4 * md ^ 2 + md * (mB - md)
                        End If
                    Case Is = "fall11"
                        'bedeutet KK rechtwinklig zum KG
                        'erforderl bei Dachhut
                        a = PI / 4 * (mB ^ 2) / 2 + mB * (md - mB / 2)
                    Case Else
                        ' Every other case is the plain rectangle d·b, which is 1500 for the
                        ' defaults.
                        a = md * mB
                End Select
            Else
                a = PI / 4 * md ^ 2
            End If
        End Get
    End Property

    Public ReadOnly Property c As Double
        Get
            Return mC
        End Get
    End Property

    Public Property xM As Double
        Get
            Return mxM
        End Get
        Set(value As Double)
            mxM = value
            mMPunkt.X = value
            SetMinMax()
        End Set
    End Property

    Public Property yM As Double
        Get
            Return myM
        End Get
        Set(value As Double)
            myM = value
            mMPunkt.Y = value
            SetMinMax()
        End Set
    End Property

    Public ReadOnly Property MinX As Double
        Get
            Return mMinX
        End Get
    End Property

    Public ReadOnly Property maxX As Double
        Get
            Return mMaxX
        End Get
    End Property

    Public ReadOnly Property MinY As Double
        Get
            Return mMinY
        End Get
    End Property

    Public ReadOnly Property MaxY As Double
        Get
            Return mMaxY
        End Get
    End Property

    Public Property a1 As Double
        Get
            Return m_a1
        End Get
        Set(value As Double)
            m_a1 = value
        End Set
    End Property

    Public Property b1 As Double
        Get
            Return m_b1
        End Get
        Set(value As Double)
            m_b1 = value
        End Set
    End Property


#End Region

#Region "Konstruktor"
    ''' <summary>
    ''' The defaults (fall1, d 50, b 30, at the origin) give x bounds −25..25 and y bounds −15..15.
    ''' </summary>
    Public Sub New()
        mFall = "fall1"
        mxM = 0
        myM = 0
        mrx = 0
        mry = 0
        md = 50
        mB = 30
        Quadrant = 0
        mAlfa = 0
        mIsBladeColumn = False
        SetMinMax()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The default rule puts d along x and b along y, centred on (xM, yM).
    ''' </summary>
    Public Sub SetMinMax()
        Select Case mFall
            Case Is = "fall8"
                SetMinMax_XY_Fall8()
            Case Is = "fall11"
                SetMinMax_XY_Fall11()
            Case Else
                SetMinMax_X()
                SetMinMax_Y()
        End Select

    End Sub

    ''' <summary>
    ''' fall8 gives a square of side d about the centre; b plays no part in the box.
    ''' </summary>
    Private Sub SetMinMax_XY_Fall8()
        mMinX = mxM - md / 2
        mMinY = myM - md / 2
        mMaxX = mMinX + md
        mMaxY = mMinY + md
    End Sub


    Private Sub SetMinMax_XY_Fall11()
        ' For fall11 at Alfa 90° or 270° (tolerance 0.0001) the sides swap, with b along x and d
        ' along y; any other angle uses the default rule.
        If Math.Abs(mAlfa - 90) < 0.0001 Or Math.Abs(mAlfa - 270) < 0.0001 Then
            'kurzseite quer zur tragwand
            mMinX = mxM - mB / 2
            mMaxX = mxM + mB / 2
            mMinY = myM - md / 2
            mMaxY = myM + md / 2
        Else
            SetMinMax_X()
            SetMinMax_Y()
        End If

    End Sub


    Private Sub SetMinMax_X()
        mMinX = mxM - md / 2
        mMaxX = mxM + md / 2
    End Sub
    Private Sub SetMinMax_Y()
        mMinY = myM - mB / 2
        mMaxY = myM + mB / 2
    End Sub

    Public Sub Cal_C()
        Select Case mFall
            Case Is = "fall1", "fall2", "fall3", "fall4", "fall9"   'Rechteck lang
                ' For the rectangular cases c = 1.13·√(d·b); d 50 and b 30 give about 43.8.
                mC = 1.13 * Math.Sqrt(md * mB)
            Case Is = "fall5", "fall6", "fall7"         'Kreis
                mC = md
            Case Is = "fall8"
                ' fall8 uses b alone, giving 1.13·|b|; unlisted cases such as fall10 and fall11
                ' leave c at its previous value.
                mC = 1.13 * Math.Sqrt(mB ^ 2)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the point where the ray from the column centre towards (Px, Py) meets the outline;
    ''' it returns Nothing for unlisted cases, or when no edge yields a point.
    ''' </summary>
    Public Function GetPointOfColumn(Px As Double, Py As Double) As clsPoint
        Dim iPt As New clsPoint()

        Select Case mFall
            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9"
                ' The edges are tried in the order bottom, top, left, right, and the first point
                ' Geo.CutLines returns is used.
                iPt = Geo.CutLines(mMPunkt.X, mMPunkt.Y, Px, Py, mMinX, mMinY, mMaxX, mMinY)
                If iPt IsNot Nothing Then Return iPt
                iPt = Geo.CutLines(mMPunkt.X, mMPunkt.Y, Px, Py, mMinX, mMaxY, mMaxX, mMaxY)
                If iPt IsNot Nothing Then Return iPt
                iPt = Geo.CutLines(mMPunkt.X, mMPunkt.Y, Px, Py, mMinX, mMinY, mMinX, mMaxY)
                If iPt IsNot Nothing Then Return iPt
                iPt = Geo.CutLines(mMPunkt.X, mMPunkt.Y, Px, Py, mMaxX, mMinY, mMaxX, mMaxY)
                If iPt IsNot Nothing Then Return iPt
            Case "fall5", "fall6", "fall7"
                ' For circular cases the result is half of d from the centre in the direction of
                ' P; centre (0,0), P (10,0) and d 50 give (25,0).
                Dim iWinkel As Double = Math.Atan2(Py - mMPunkt.Y, Px - mMPunkt.X)
                iPt = New clsPoint()
                iPt.X = mMPunkt.X + Cos(iWinkel) * md / 2
                iPt.Y = mMPunkt.Y + Sin(iWinkel) * md / 2
                Return iPt
            Case Else

        End Select

        Return Nothing
    End Function
#End Region
End Class

''' <summary>
''' Adds nothing to clsSOLRITO_Stütze.
''' </summary>
<Service(False, True)>
Public Class clsSOLRITO_St0
    Inherits clsSOLRITO_Stütze

End Class

''' <summary>
''' A serializable value type with five Double properties; as a Structure it is copied on every
''' assignment.
''' </summary>
<Serializable>
Public Structure GrenzeZoneC_Type

    Public Property ZulhmFakt As Double
    Public Property MaxÜberCM As Double
    Public Property MaxÜberPROZ As Double
    Public Property MaxUnterCM As Double
    Public Property MaxUnterPROZ As Double

End Structure
