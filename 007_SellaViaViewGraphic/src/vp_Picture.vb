Option Explicit On 
Option Strict On

Imports System.Drawing.Printing
Imports System.Drawing
Imports SellaVia.Common
Imports SellaVia.Windows

''' <summary>
''' Klasse zur Verwaltung zusammenhängender, 
''' aggregierter Ansichtsobjekte
''' </summary>
<Serializable()>
Public Class vp_PartPicture
    Inherits vp_ViewBase


    '*** List of all objects ***
    Protected m_ObjList As List(Of vp_ViewBase)

    ''' <summary>
    ''' Liefert die Zeichenordnung  eines Ansichtsobjektes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property ZOrder(ByVal ViewObj As vp_ViewBase) As Integer
        Get
            ' The list index is the stacking order. Draw runs from index 0 upward, so higher
            ' indices paint over lower ones. Objects not in this picture report -1.
            If m_ObjList.Contains(ViewObj) Then
                Return m_ObjList.IndexOf(ViewObj)
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Integer)
            ' The index counts after removal. Negative values clamp to 0, while a value above
            ' the last index makes List.Insert throw ArgumentOutOfRangeException.
            If m_ObjList.Contains(ViewObj) Then
                m_ObjList.Remove(ViewObj)
                m_ObjList.Insert(System.Math.Max(0, Value), ViewObj)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property List() As System.Collections.Generic.List(Of vp_ViewBase)
        Get
            Return m_ObjList
        End Get
    End Property

    Public ReadOnly Property Collection() As List(Of vp_ViewBase)
        Get
            Return m_ObjList
        End Get
    End Property

    Public Sub New()
        m_ObjList = New List(Of vp_ViewBase)
        m_ObjList.Clear()
    End Sub
    Public Sub New(ByVal _Viewport As vp_Viewport)
        m_ObjList = New List(Of vp_ViewBase)
        Me.Viewport = _Viewport
        m_ObjList.Clear()
    End Sub

    ''' <summary>
    ''' Einfuegen eines neuen Ansichtsobjektes
    ''' </summary>
    ''' <param name="ViewObj">Neues Ansichtsobjekt</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal ViewObj As vp_ViewBase)

        ' Nothing is ignored. The child takes this picture's viewport. Duplicates are not
        ' checked, so adding an object twice lists it twice.
        If Not ViewObj Is Nothing Then
            ViewObj.Viewport = Me.Viewport
            m_ObjList.Add(ViewObj)
        End If

    End Sub

    ''' <summary>
    ''' Loeschen eines Ansichtsobjektes
    ''' </summary>
    ''' <param name="ViewObj">Ansichtsobjekt</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal ViewObj As vp_ViewBase)

        If Not ViewObj Is Nothing Then
            ' List.Remove drops only the first occurrence.
            m_ObjList.Remove(ViewObj)
        End If

    End Sub

    ''' <summary>
    ''' Bringt das Ansichtsobjekt in den Hintergrund der Zeichenordnung
    ''' </summary>
    ''' <param name="viewObj"></param>
    ''' <remarks></remarks>
    Public Sub BringToBack(ByVal viewObj As vp_ViewBase)

        If m_ObjList.Contains(viewObj) Then
            m_ObjList.Remove(viewObj)
            m_ObjList.Insert(0, viewObj)
        End If

    End Sub

    ''' <summary>
    ''' Bringt das zu verschiebende Ansichtsobjekt unmittelbar vor das Referenzansichtsobjekt in die Zeichenordnung
    ''' </summary>
    ''' <param name="viewObj">Das zu verschiebende Ansichtsobjekt</param>
    ''' <param name="refrenceViewObj">Das Referenzansichtsobjekt</param>
    ''' <remarks></remarks>
    Public Sub BringToBack(ByVal viewObj As vp_ViewBase, ByVal refrenceViewObj As vp_ViewBase)

        If m_ObjList.Contains(viewObj) Then

            Dim index As Integer = 0

            ' The reference index is read after the removal, so the object lands directly
            ' before the reference and is drawn just beneath it. A reference not in the list,
            ' or the object itself, gives index 0.
            m_ObjList.Remove(viewObj)

            If m_ObjList.Contains(refrenceViewObj) Then index = m_ObjList.IndexOf(refrenceViewObj)

            m_ObjList.Insert(index, viewObj)

        End If

    End Sub

    ''' <summary>
    ''' Bringt das Ansichtsobjekt in den Vordergrund der Zeichenordnung
    ''' </summary>
    ''' <param name="viewObj"></param>
    ''' <remarks></remarks>
    Public Sub BringToFront(ByVal viewObj As vp_ViewBase)

        If m_ObjList.Contains(viewObj) Then
            m_ObjList.Remove(viewObj)
            m_ObjList.Add(viewObj)
        End If

    End Sub

    ''' <summary>
    ''' Bringt das zu verschiebende Ansichtsobjekt unmittelbar hinter das Referenzansichtsobjekt in die Zeichenordnung
    ''' </summary>
    ''' <param name="viewObj"></param>
    ''' <param name="refrenceViewObj"></param>
    ''' <remarks></remarks>
    Public Sub BringToFront(ByVal viewObj As vp_ViewBase, ByVal refrenceViewObj As vp_ViewBase)

        If m_ObjList.Contains(viewObj) Then

            Dim index As Integer = m_ObjList.Count - 1

            m_ObjList.Remove(viewObj)

            ' Adding 1 places the object directly after the reference. The index is read after
            ' removal, so the object's own old slot does not shift it.
            If m_ObjList.Contains(refrenceViewObj) Then index = m_ObjList.IndexOf(refrenceViewObj) + 1

            m_ObjList.Insert(index, viewObj)

        End If

    End Sub

    ''' <summary>
    ''' Methode zum Leeren der List
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Clear()
        'Clear of all Child-Picture
        ClearList(m_ObjList)
        ' The list is emptied only after every child has been disposed.
        m_ObjList.Clear()

    End Sub

    Private Sub ClearList(ByVal list As List(Of vp_ViewBase))

        Dim vo As vp_ViewBase
        For i As Integer = 0 To list.Count - 1
            vo = list.Item(i)
            '
            If TypeOf vo Is IMouseClick Then
                With CType(vo, IMouseClick)
                    .allowMouseOver = False
                    .allowMouseClick = False
                End With
            End If

            'TypeOf keyword is used to determine if an object is of a
            'certain class.
            'Determine if vo an vp_PartPicture
            If TypeOf vo Is vp_PartPicture Then
                'Clear the vo
                ClearList(CType(vo, vp_PartPicture).List)
                'Clear the List
                vo.Clear()
            End If

            ' Nested pictures are emptied depth first before the object itself is disposed.
            vo.Dispose()
        Next i

    End Sub


    ''' <summary>
    ''' Methode zum Zeichnen aller Objekte
    ''' </summary>
    ''' <param name="objG">System.Drawing.Graphics Objekt</param>
    ''' <remarks></remarks>
    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        ' An invisible picture draws nothing, and invisible children are skipped.
        If Visible Then
            For i As Integer = 0 To m_ObjList.Count - 1
                If m_ObjList(i).Visible Then m_ObjList(i).Draw(objG)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Schreiben in ein DXF-File
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub DXF()

        If Visible Then
            For i As Integer = 0 To m_ObjList.Count - 1
                If m_ObjList(i).Visible Then m_ObjList(i).DXF()
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Spiegel aller Objekte um eine Spiegelachse
    ''' </summary>
    ''' <param name="BasisPoint">Aufpunkt der Spiegelachse</param>
    ''' <param name="Angle">Drehwinkel der Spiegelachse</param>
    ''' <remarks></remarks>
    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        'get the locked state of the MinMax-handling before Suspending
        Dim locked As Boolean = Me.Viewport.MinMaxXYLocked
        ' For an invisible picture MinMaxXY is locked so the children's moved points do not
        ' widen the viewport extents. The previous lock state is restored rather than cleared,
        ' so a lock held by an outer picture survives.
        If Not Visible Then Me.Viewport.MinMaxXYLocked = True
        Dim i As Integer
        For i = 0 To m_ObjList.Count - 1
            m_ObjList(i).Mirror(BasisPoint, Angle)
        Next i
        'send the method to the viewport with the Settings before
        If Not Visible Then Me.Viewport.MinMaxXYLocked = locked
    End Sub

    ''' <summary>
    ''' Verschieben aller Objekte um (dx, dy, dz)
    ''' </summary>
    ''' <param name="dx">Entfernung in X</param>
    ''' <param name="dy">Entfernung in Y</param>
    ''' <param name="dz">Entfernung in Z</param>
    ''' <remarks></remarks>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        'get the locked state of the MinMax-handling before Suspending
        Dim locked As Boolean = Me.Viewport.MinMaxXYLocked
        ' This uses the same lock pattern as Mirror. SetMinMax below acts only when the
        ' picture is visible.
        If Not Visible Then Me.Viewport.MinMaxXYLocked = True
        Dim i As Integer

        For i = 0 To m_ObjList.Count - 1
            m_ObjList(i).Move(dx, dy, dz)
        Next i
        ' call directly SetMinMax()
        SetMinMax()
        'send the method to the viewport with the Settings before
        If Not Visible Then Me.Viewport.MinMaxXYLocked = locked

    End Sub

    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        'Mittelpunkt, Winkel
        'Drehen der Objekte um einen Punkt
        Dim i As Integer
        'get the locked state of the MinMax-handling before Suspending
        Dim locked As Boolean = Me.Viewport.MinMaxXYLocked
        ' This uses the same lock pattern as Mirror.
        If Not Visible Then Me.Viewport.MinMaxXYLocked = True

        For i = 0 To m_ObjList.Count - 1
            m_ObjList(i).Drive(DrivePoint, Angle)
        Next i
        'send the method to the viewport with the Settings before
        If Not Visible Then Me.Viewport.MinMaxXYLocked = locked
    End Sub

    ''' <summary>
    ''' Drucken aller Objekte mit Zoomfaktor 1
    ''' </summary>
    ''' <param name="objG"></param>
    ''' <remarks></remarks>
    Public Overloads Overridable Sub Print(ByRef objG As System.Drawing.Graphics)
        Call Print(objG, 1)
    End Sub

    ''' <summary>
    ''' Drucken aller Objekte mit Zoomfaktor
    ''' </summary>
    ''' <param name="objG">System.Drawing.Graphics</param>
    ''' <param name="zoom">Skalierfaktor</param>
    ''' <remarks></remarks>
    Public Overloads Overridable Sub Print(ByRef objG As System.Drawing.Graphics, ByVal zoom As Double)
        ' Call Print the Object to the Graphic-Object with zoom
        Viewport.StartDoc(zoom)
        ' StartDoc and EndDoc must bracket the drawing.
        Me.Draw(objG)
        Call Viewport.EndDoc()
    End Sub

    Public Overrides Sub Reset()

        If Me.Visible Then
            SetMinMax()
        End If

    End Sub

    Protected Overrides Sub SetMinMax()

        If Visible Then
            Dim i As Integer
            ' Only visible children are reset, and through their own SetMinMax they report to
            ' the viewport extents. Bounds are built afterwards from their updated Bounds.
            For i = 0 To m_ObjList.Count - 1
                'Get only the State from Visible otherwise 
                'the Reset would not be actualized
                If m_ObjList(i).Visible Then m_ObjList(i).Reset()
            Next i

            'get the Bounds of the XYValues
            SetBounds()
        End If

    End Sub

    Protected Overrides Sub SetBounds()

        ' An empty picture keeps its previous bounds.
        If m_ObjList.Count = 0 Then Exit Sub

        ' The first visible child replaces these extremes. The result is the union of the
        ' visible children's rectangles. For example, (0, 0, 2, 1) and (1, -1, 2, 1) give X 0,
        ' Y -1, width 3, height 2.
        Dim min As New System.Drawing.PointF(Single.MaxValue, Single.MaxValue)
        Dim max As New System.Drawing.PointF(Single.MinValue, Single.MinValue)

        For i As Integer = 0 To m_ObjList.Count - 1

            If m_ObjList(i).Visible Then

                min.X = System.Math.Min(min.X, m_ObjList(i).Bounds.X)
                max.X = System.Math.Max(max.X, m_ObjList(i).Bounds.X + m_ObjList(i).Bounds.Width)
                '
                min.Y = System.Math.Min(min.Y, m_ObjList(i).Bounds.Y)
                max.Y = System.Math.Max(max.Y, m_ObjList(i).Bounds.Y + m_ObjList(i).Bounds.Height)

            End If

        Next

        If min.X > max.X Then Exit Sub

        mBounds.X = min.X
        mBounds.Y = min.Y
        mBounds.Width = max.X - min.X
        mBounds.Height = max.Y - min.Y

    End Sub

    Private Sub SetViewPort(ByVal obj As vp_ViewBase)

        ' Recursion through List reaches every nested level and stops at objects whose List is
        ' Nothing.
        If Not obj Is Nothing AndAlso Not obj.List Is Nothing Then
            For i As Integer = 0 To obj.List.Count - 1
                obj.List.Item(i).Viewport = Me.Viewport
                SetViewPort(obj.List.Item(i))
            Next i
        End If

    End Sub

    Public Overrides Function Clone() As vp_ViewBase

        ' SetViewPort gives every nested object of the clone this viewport, at any depth.
        Dim obj As vp_PartPicture = CType(MyBase.Clone(), vp_PartPicture)

        obj.Viewport = Me.Viewport

        SetViewPort(obj)

        Return obj

    End Function

    ''' <summary>
    ''' Scaling the Bounds of PartPicture
    ''' </summary>
    ''' <param name="x">Scalingfactor in x</param>
    ''' <param name="y">Scalingfactor in y</param>
    ''' <param name="z">Scalingfactor in z</param>
    ''' <remarks></remarks>
    Public Overrides Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'get the locked state of the MinMax-handling before Suspending
        Dim locked As Boolean = Me.Viewport.MinMaxXYLocked
        ' This uses the same lock pattern as Mirror.
        If Not Visible Then Me.Viewport.MinMaxXYLocked = True
        Dim i As Integer
        For i = 0 To m_ObjList.Count - 1
            m_ObjList(i).Scaling(x, y, z)
        Next i
        ' call directly SetMinMax()
        SetMinMax()
        'send the method to the viewport with the Settings before
        If Not Visible Then Me.Viewport.MinMaxXYLocked = locked
    End Sub

    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)

        ' Bounds are refreshed first because the shift is measured from their X and Y. x and y
        ' target the bounds' minimum corner, while z is passed through as a shift.
        SetBounds()
        Move(x - Me.Bounds.X, y - Me.Bounds.Y, z)

    End Sub

End Class

''' <summary>
''' Klasse zur Verwaltung von Ansichtsobjekten in einer 
''' vp_Viewport-Hülle
''' </summary>
<Serializable()> _
Public NotInheritable Class vp_Picture
    Inherits vp_PartPicture


#Region "private members"

    Private WithEvents mViewPort As vp_Viewport
    Private m_BackColor As Color
    Private _MeasureDistance As IMeasureDistance
    Private _ContextMenuProvider As IContextMenuProvider
    Private _IsClearing As Boolean = False

#End Region


    Public Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' This acts only on a real change. Becoming visible rebuilds the extents and
            ' repaints, and becoming invisible does not repaint.
            If Not MyBase.Visible = Value Then
                MyBase.Visible = Value
                If Value Then
                    Me.Reset()
                    Me.Viewport.Refresh()
                End If
            End If
        End Set
    End Property

    Public Property ContextMenuProvider() As IContextMenuProvider
        Get
            Return _ContextMenuProvider
        End Get
        Set(ByVal value As IContextMenuProvider)
            _ContextMenuProvider = value
        End Set
    End Property
    Public Property MeasureDistance() As IMeasureDistance
        Get
            Return _MeasureDistance
        End Get
        Set(ByVal value As IMeasureDistance)
            _MeasureDistance = value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal Value As Color)
            m_BackColor = Value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_ObjList.Count
        End Get
    End Property

    Public Sub New(ByVal _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        Me.m_BackColor = Color.White
        _MeasureDistance = New MeasureDistance(Me)
        _ContextMenuProvider = New ContextMenuProvider(Me)
        ' The same viewport is kept WithEvents so its Change and SetLimits events reach this
        ' picture.
        mViewPort = _Viewport

    End Sub
    Public Overloads Sub Clear(ByVal refreshCanvas As Boolean)
        ' _IsClearing stays true while the children and the viewport are cleared, and
        ' mViewPort_Change reads it to decide whether to wipe the background. Refresh needs a
        ' Cover.
        _IsClearing = True
        MyBase.Clear()
        mViewPort.Clear()
        If refreshCanvas AndAlso Not Me.mViewPort.Cover Is Nothing Then mViewPort.Refresh()
        _IsClearing = False
    End Sub

    Public Overrides Sub Clear()
        ' This behaves the same as Clear(True).
        _IsClearing = True
        MyBase.Clear()
        mViewPort.Clear()
        If Not Me.mViewPort.Cover Is Nothing Then mViewPort.Refresh()
        _IsClearing = False
    End Sub

    Public Sub CopyToClipboard()
        mViewPort.CopyToClipboard()
    End Sub
    Public Overloads Sub Print(ByVal Printer As Print_PHYSICAL, ByVal objG As System.Drawing.Graphics)
        objG.PageUnit = GraphicsUnit.Millimeter
        objG.PageScale = 1

        ' The clip is saved after switching to millimetres, so it is restored in the same
        ' units once the margin clip has served the drawing.
        Dim SaveClipBounds As RectangleF = objG.VisibleClipBounds
        objG.SetClip(Printer.MarginBounds)
        mViewPort.StartDoc(Printer)
        Me.Draw(objG)
        mViewPort.EndDoc()
        objG.SetClip(SaveClipBounds)
    End Sub

    Public Sub DXF(ByVal FileName As String)
        ' Nothing is written if DXF_Start fails. Limits and viewport come from the viewport
        ' extents. Unlike the base DXF, children are exported without checking Visible.
        If DXFFormat.Obj.DXF_Start(FileName, 1) Then
            DXFFormat.Obj.DXF_Limiten(Viewport.Min.X, Viewport.Max.X, Viewport.Min.Y, Viewport.Max.Y)
            DXFFormat.Obj.DXF_VPORT(Viewport.Min.X, Viewport.Max.X, Viewport.Min.Y, Viewport.Max.Y)
            DXFFormat.Obj.DXF_Layer(Me.DXFLayer)
            For i As Integer = 0 To m_ObjList.Count - 1
                m_ObjList(i).DXF()
            Next i
            DXFFormat.Obj.DXF_Close()
        End If
    End Sub


    Private Sub mViewPort_Change() Handles mViewPort.Change

        'Zeichenvorgang auf der Hintergrundgrafik
        If Not Me.Viewport.UnderCover Is Nothing Then
            ' Drawing goes into the UnderCover image, and Cover is refreshed afterwards to
            ' show it.
            Dim objG As Graphics = Graphics.FromImage(Me.Viewport.UnderCover)
            ' The background is wiped unless a clear is under way while the viewport is
            ' frozen. In that case the previous image stays and only visible content is drawn
            ' over it.
            If Not _IsClearing Or Not Me.Viewport.IsFrozen Then objG.Clear(Me.m_BackColor)

            If Me.Visible Then Me.Draw(objG)
            objG.Dispose()

            'Nach dem Unterlegen auf dem Cover anzeigen
            If Not Me.Viewport.Cover Is Nothing Then
                Me.Viewport.Cover.Refresh()
            End If
        End If
    End Sub


    Public Sub Size(ByVal BasisX As Single, ByVal BasisY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Refresh As Boolean)
        Me.mViewPort.Size(BasisX, BasisY, Width, Height, Refresh)
    End Sub

    Public Overloads Sub Save(ByVal FileName As String)
        ' GIF is the default format.
        Me.Save(FileName, System.Drawing.Imaging.ImageFormat.Gif)
    End Sub

    Public Overloads Sub Save(ByVal FileName As String, ByVal ImageFormat As System.Drawing.Imaging.ImageFormat)
        Me.mViewPort.Save(FileName, ImageFormat)
    End Sub

    Public Overrides Sub Reset()
        ' mViewPort.Reset runs before the children report their extents through MyBase.Reset,
        ' and SetScale runs only after they have.
        Me.mViewPort.Reset()
        MyBase.Reset()
        Me.mViewPort.SetScale()
    End Sub

    ''' <summary>
    ''' This picture's bounds are the viewport extents, not the union of its children.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        'BasisClass with place from Viewport
        ' IMPORTANT: Normally mBounds represents the
        ' rectangle without the pens width!
        mBounds.X = Me.Viewport.Min.X
        mBounds.Y = Me.Viewport.Min.Y
        mBounds.Width = Me.Viewport.Max.X - Me.Viewport.Min.X
        mBounds.Height = Me.Viewport.Max.Y - Me.Viewport.Min.Y
    End Sub

    Private Sub mViewPort_SetLimits(ByVal Sender As Object, ByVal e As EventArgs) Handles mViewPort.SetLimits
        ' The viewport's SetLimits event rebuilds the extents and scale through Reset.
        Reset()
    End Sub

End Class

<Serializable()>
Public MustInherit Class vp_DimensionalObject
    Inherits vp_PartPicture
    Implements IEditable

    Public Enum DL_Typ
        eDLTyp_Standard = 0
        eDLTyp_LeftOpen = 1
        eDLTyp_RightOpen = 2
    End Enum
    Public Enum DL_TextAlign
        eDLText_Left = 2
        eDLText_Center = 6
        eDLText_Right = 0
    End Enum
    Protected ML_lo As Single
    Protected ML_lu As Single
    Protected ML_Abst As Single
    Protected ML_u As Single
    Protected ML_ls As Single
    Protected ML_AbMt As Single

    ''' <summary>
    ''' Maßstabsfaktor für die Längen
    ''' </summary>
    Protected ML_Fakt As Single = 1
    ''' <summary>
    ''' The getter returns the factor after the unit multiplication, so writing back a value
    ''' read here multiplies it once more.
    ''' </summary>
    Public Property MLFakt() As Single
        Get
            Return ML_Fakt
        End Get
        Set(ByVal Value As Single)
            ML_Fakt = Value
            SetMLDimension()
        End Set
    End Property

    ''' <summary>
    ''' This is the upper plus the lower length, 213.75 in the millimetre example.
    ''' </summary>
    Public ReadOnly Property Height() As Single
        Get
            Return ML_lo + ML_lu
        End Get
    End Property

    ''' <summary>
    ''' Position der Offsetpunkte der Maßketten
    ''' </summary>
    Protected TP(1) As System.Drawing.PointF

    Protected TextWinkel As Double

    ''' <summary>
    ''' Text für die Beschriftung der Maßkette
    ''' </summary>
    Protected mText_Text As String = String.Empty

    ''' <summary>
    ''' Von der Maßkette berechneter Maßwert
    ''' </summary>
    Protected mText_Zahl As String = String.Empty

    ''' <summary>
    ''' Position des Maßtextes
    ''' </summary>
    Protected TextPunkt As System.Drawing.PointF = New System.Drawing.PointF

    ''' <summary>
    ''' Der Maßtext
    ''' </summary>
    Protected mDLText As vp_Text

    ''' <summary>
    ''' Textausrichtung des Maßtextes
    ''' </summary>
    Protected mDL_TextAlign As DL_TextAlign = DL_TextAlign.eDLText_Center

    ''' <summary>
    ''' Typ der Maßkette
    ''' </summary>
    Protected mDL_Typ As DL_Typ = DL_Typ.eDLTyp_Standard

    ''' <summary>
    ''' Zuordnung für Nutzerspezifische Funktionen wie z.B. selektieren von Maßketten
    ''' </summary>
    ''' <remarks></remarks>
    Private _ID As String
    Protected mID As String = String.Empty
    Protected mEnabled As Boolean = True
    ''' <summary>
    ''' Multiplikator des Messwertes vor Anzeige in der Annotation
    ''' </summary>
    Protected mMultiplier As Integer = 0

    Public Property Multiplier() As Integer
        Get
            Return mMultiplier
        End Get
        Set(ByVal Value As Integer)
            mMultiplier = Value
        End Set
    End Property

    ' **************************************************************
    Public Enum eTextPortrayal
        ViewPort = 0
        Text = 1
        Number = 2
        TextAndNumber = 3
    End Enum
    ' **************************************************************
    Protected mTextPortrayal As eTextPortrayal
    Public Property TextPortrayal() As eTextPortrayal
        Get
            Return mTextPortrayal
        End Get
        Set(ByVal Value As eTextPortrayal)
            mTextPortrayal = Value
        End Set
    End Property

    Public ToolTipText As String = String.Empty

#Region " Base-IView "

    Public Sub New(ByRef _Viewport As vp_Viewport)
        ' The base constructor sets Viewport first, and SetMLDimension reads its
        ' PrimeLMeasure.
        MyBase.New(_Viewport)
        SetMLDimension()

        mDLText = New vp_Text
        ' The text is a child of this picture, so it is drawn, moved and cleared with the
        ' dimension.
        Me.Add(mDLText)
        mDLText.DXFColor = 7

    End Sub

    ''' <summary>
    ''' ML_Fakt is multiplied, not assigned, so each call scales it again. For example, in
    ''' millimetres with ML_Fakt 1 the factor becomes 1000, with ML_lo 150, ML_lu 63.75, ML_Abst
    ''' 150, ML_u 37.5, ML_ls 75 and ML_AbMt 10. Other units leave the factor as it is.
    ''' </summary>
    Protected Sub SetMLDimension()
        ' *** Multiplaktor für Maßzahl ***
        Select Case Viewport.PrimeLMeasure
            Case vp_Viewport.eLongMeasure.e_MM : ML_Fakt *= 1000
            Case vp_Viewport.eLongMeasure.e_CM : ML_Fakt *= 100
            Case vp_Viewport.eLongMeasure.e_M : ML_Fakt *= 1
        End Select
        ML_lo = CSng(0.15 * ML_Fakt) : ML_lu = CSng(0.425 * ML_lo)
        ML_Abst = ML_lo : ML_u = ML_lo / 4 : ML_ls = ML_lo / 2
        ML_AbMt = CSng(0.01 * ML_Fakt)
    End Sub

    Public MustOverride Function MouseOver(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Implements IMouseOver.MouseOver

    Public MustOverride Sub SetHightLighting(ByVal g As System.Drawing.Graphics, ByVal hightLighting As Boolean) Implements IHightLighting.SetHightLighting

    Public Property allowEdit() As Boolean Implements IEditable.allowEdit
        Get
            ' Editing shares the mouse click flag.
            Return allowMouseClick
        End Get
        Set(ByVal value As Boolean)
            allowMouseClick = value
        End Set
    End Property

    Private _allowMouseClick As Boolean
    Public Property allowMouseClick() As Boolean Implements IMouseClick.allowMouseClick
        Get
            Return _allowMouseClick
        End Get
        Set(ByVal value As Boolean)
            ' Registration with the viewport happens only on a change, so repeated sets never
            ' add twice. Viewport must implement IMouseClickHandler or the cast throws.
            If _allowMouseClick <> value Then
                _allowMouseClick = value
                With CType(Viewport, IMouseClickHandler)
                    If _allowMouseClick Then
                        .Add(Me)
                    Else
                        .Remove(Me)
                    End If
                End With
            End If
        End Set
    End Property

    Private _allowHightlighting As Boolean = True
    Public Property allowHightlighting() As Boolean Implements IHightLighting.allowHightlighting
        Get
            Return _allowHightlighting
        End Get
        Set(ByVal value As Boolean)
            _allowHightlighting = value
        End Set
    End Property

    Private _allowMouseOver As Boolean = False
    Public Property allowMouseOver() As Boolean Implements IMouseOver.allowMouseOver
        Get
            Return _allowMouseOver
        End Get
        Set(ByVal value As Boolean)
            ' Registration happens only on a change. Viewport must implement IMouseOverHandler
            ' or the cast throws.
            If _allowMouseOver <> value Then
                _allowMouseOver = value
                With CType(Viewport, IMouseOverHandler)
                    If _allowMouseOver Then
                        .Add(Me)
                    Else
                        .Remove(Me)
                    End If
                End With
            End If
        End Set
    End Property

    Public Property ID() As String Implements IMouseClick.ID
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows re-declares Tag to implement IMouseClick.Tag, and the value is stored in the
    ''' base Tag.
    ''' </summary>
    Public Shadows Property Tag() As Object Implements IMouseClick.Tag
        Get
            Return MyBase.Tag
        End Get
        Set(ByVal value As Object)
            MyBase.Tag = value
        End Set
    End Property
#End Region

End Class
