' Maps a world-coordinate drawing onto a PictureBox or an off-screen bitmap and handles pan, zoom,
' printing and mouse interaction for it. SetScale turns the current view's world rectangle, the
' pixel size, the zoom and the base offset into one scale and one origin. TransformPoint, X_phys
' and Y_phys read that scale and origin, so any change to base, zoom, size or view must be
' followed by SetScale before drawing or hit-testing. The cover's paint handler copies the
' under-cover bitmap to the screen, and the Change event asks the host to redraw. Mouse and key
' events on the cover drive zoom-window rubber banding, middle-button panning, wheel zoom and the
' hover, click and drag target lists. StartDoc saves the screen geometry and swaps in print
' geometry, and EndDoc restores it.
Imports SellaVia.Common
Imports SellaVia.Controls
Imports SellaVia.Math
Imports UtilCSharp


''' <summary>
''' The ExpandableObjectConverter lets a property grid show the viewport's public properties as an
''' expandable node.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter)), Serializable()>
Public Class vp_Viewport
    Implements IMouseOverHandler, IMouseClickHandler, IDragHandler

#Region "Declarations"

    ''' <summary>
    ''' One selectable world window: Min and Max bound the world rectangle and Margin is the pixel
    ''' border that SetScale keeps free on each side.
    ''' </summary>
    Private Class View

        Private _Min As MyPointF
        Private _Max As MyPointF
        Private _Margin As MyPointF

        Public ReadOnly Property Min() As MyPointF
            Get
                Min = _Min
            End Get
        End Property

        Public ReadOnly Property Max() As MyPointF
            Get
                Max = _Max
            End Get
        End Property

        Public ReadOnly Property Margin() As MyPointF
            Get
                Margin = _Margin
            End Get
        End Property

        Public Sub New(ByVal Min As MyPointF, ByVal Max As MyPointF, ByVal Margin As MyPointF)
            _Min = Min
            _Max = Max
            _Margin = Margin
        End Sub
    End Class

    ''' <summary>
    ''' Typed wrapper over CollectionBase, so the view list hands out View objects without casts at
    ''' each call site.
    ''' </summary>
    Private Class ViewCollection
        Inherits CollectionBase

        Default Public Property Item(ByVal index As Integer) As View
            Get
                Return CType(List(index), View)
            End Get
            Set(ByVal Value As View)
                List(index) = Value
            End Set
        End Property

        Public Sub Add(ByVal objViewBase As View)
            List.Add(objViewBase)
        End Sub

    End Class

    ' Konstanten und Variablen
    Public Event Change()
    ''' <summary>
    ''' Raised by both SetPictureControls overloads after the cover or under-cover bitmap has been
    ''' replaced.
    ''' </summary>
    Friend Event CoverChanged(ByVal Sender As Object, ByVal e As EventArgs)

    Public Delegate Sub MouseDownDelegate(ByVal sender As Object, ByVal e As MouseEventArgs)

    ''' <summary>
    ''' Weights that ConvertColor applies to R, G and B. They sum to 1, so the weighted gray value
    ''' stays within 0 to 255.
    ''' </summary>
    Private fColor() As Single = New Single() {0.3, 0.59, 0.11}
    Public Event MouseDown As MouseDownDelegate
    Public Event FontSize(ByVal Sender As Object, ByVal deltaSize As Single)
    Public Event FontChanged(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event SetLimits(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Limits for the accumulated zoom factor. ZoomFenster caps zooming in at MaxZoom.
    ''' </summary>
    Private Const MinZoom As Single = 0.01
    Private Const MaxZoom As Single = 500
    ''' <summary>
    ''' WithEvents wires the mouse, key, paint and resize handlers below to whichever PictureBox is
    ''' assigned here; setting it to Nothing unhooks them.
    ''' </summary>
    Private WithEvents m_Cover As PictureBox
    ''' <summary>
    ''' Off-screen image that the paint handler and the rubber-band code copy onto the cover.
    ''' </summary>
    Private m_UnderCover As Bitmap
    ''' <summary>
    ''' True from a mouse-down in zoom-window mode until the mouse-up that performs the zoom; while
    ''' set, mouse moves draw the rubber band.
    ''' </summary>
    Private m_ZoomRectangle As Boolean
    Private m_MouseStart As Point = New Point()
    Private m_Status As eStatus
    ''' <summary>
    ''' Pixel position of world point (0,0), computed by SetScale; every world-to-screen and
    ''' screen-to-world conversion starts from it.
    ''' </summary>
    Protected m_P_help As PointF = New PointF()
    ''' <summary>
    ''' Pixels per world unit, already multiplied by m_ZoomValue.
    ''' </summary>
    Protected m_GlobalScale As Double
    Private m_ZoomValue As Double
    ''' <summary>
    ''' Pixel offset of the view. Panning and window zoom move it, and Size and ZoomAll reset it to
    ''' m_FirstBase.
    ''' </summary>
    Private m_Base As PointF = New PointF()
    Private m_FirstBase As PointF = New PointF()
    Private m_Width As Double
    Private m_Height As Double
    Private m_Margin As MyPointF = New MyPointF
    Private m_Min As MyPointF = New MyPointF
    Private m_Max As MyPointF = New MyPointF
    ''' <summary>
    ''' Screen point onto which the centre of the current view's world rectangle is mapped (mM0_phys
    ''' is that centre in world units).
    ''' </summary>
    Private mM0_graf As PointF = New PointF()
    Private mM0_phys As PointF = New PointF()
    ''' <summary>
    ''' Multiplier from world units to print units, set by PrinterMeasure: 1 for mm, 10 for cm, 1000
    ''' for m.
    ''' </summary>
    Private m_PrintScaleFactor As Integer = 1
    ''' <summary>
    ''' When True, the next MinMaxXY call starts a new bounding box instead of growing the old one.
    ''' </summary>
    Private m_Change As Boolean
    Private m_IsSelect As Boolean = False
    Private m_TextPortrayal As eTextPortrayal
    Private m_PrinterScale As Double
    Private m_CurrentFontSize As Single
    Private m_BaseFontSize As Single = 10.0!
    Private m_Empty As Boolean
    Private m_DXFLayer As String
    Private m_IsPrinting As Boolean = False
    Private m_PrimeLMeasure As eLongMeasure = eLongMeasure.e_MM
    Private m_SecondaryLMeasure As eLongMeasure = eLongMeasure.e_MM
    ''' <summary>
    ''' Geometry saved by StartDoc and put back by EndDoc.
    ''' </summary>
    Private m_OLD_ZoomValue As Double
    Private m_OLD_Base As PointF = New PointF()
    Private m_OLD_Width As Double
    Private m_OLD_Height As Double

#End Region

    Private _Font As Font
    ''' <summary>
    ''' Setting a font also takes its size as the current font size and raises FontChanged.
    ''' </summary>
    Public Property Font() As Font
        Set(ByVal value As Font)
            _Font = value
            m_CurrentFontSize = _Font.Size
            RaiseEvent FontChanged(Me, EventArgs.Empty)
        End Set
        Get
            Return _Font
        End Get
    End Property

    Public Property CurrentFontSize() As Single
        Get
            Return m_CurrentFontSize
        End Get
        Set(ByVal value As Single)
            If value < 1.0 Then value = 1.0!
            If value > 72.0 Then value = 72.0!
            m_CurrentFontSize = value
            _Font = New Font(_Font.Name, m_CurrentFontSize, _Font.Style)
        End Set
    End Property

    Public ReadOnly Property BaseFontSize() As Single
        Get
            Return m_BaseFontSize
        End Get
    End Property

    Private _Enabled As Boolean = False
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property

    Public Property IsSelect() As Boolean
        Get
            Return m_IsSelect
        End Get
        Set(value As Boolean)
            m_IsSelect = value
        End Set
    End Property

    Public ReadOnly Property IsPrinting() As Boolean
        Get
            Return m_IsPrinting
        End Get
    End Property

    Public Property PrintScale() As Single
        Get
            Return m_PrintScale
        End Get
        Set(ByVal value As Single)
            m_PrintScale = value
        End Set
    End Property

    Public Property Printer() As Print_PHYSICAL
        Get
            Return m_Printer
        End Get
        Set(ByVal value As Print_PHYSICAL)
            m_Printer = value
        End Set
    End Property
    Private m_PrintScale As Single
    Private m_Printer As Print_PHYSICAL

    Private Enum eStatus
        Null
        ZoomWindow
    End Enum

    Public Enum eLongMeasure
        e_MM
        e_CM
        e_M
        e_Scale
    End Enum

    Public Enum eForceMeasure
        e_N = 1
        e_kN
        e_MN
    End Enum

    Public Enum eTextPortrayal
        Text = 1
        Number
        TextAndNumber
    End Enum

    Public Enum eRepresentation
        e_2D = 1
        e_3D
    End Enum

    ''' <summary>
    ''' Turning it on only arms the mode and shows a cross cursor. Turning it off repaints the cover
    ''' from the under-cover bitmap, which erases any rubber band, and clears the rectangle flag.
    ''' </summary>
    Public Property ZoomWindow() As Boolean
        Get
            Return m_Status = eStatus.ZoomWindow
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                m_Status = eStatus.ZoomWindow
                m_Cover.Cursor = Cursors.Cross
            Else
                Dim g As Graphics
                Dim rgn As Rectangle
                g = m_Cover.CreateGraphics
                rgn = New Rectangle(0, 0, m_Cover.Width, m_Cover.Height)
                g.DrawImage(m_UnderCover, 0, 0, rgn, GraphicsUnit.Pixel)
                g.Dispose()
                m_Cover.Cursor = Cursors.Default
                m_Status = eStatus.Null
                m_ZoomRectangle = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Inverse of TransformPoint for x: pixel column to world x. With origin 10 and scale 4, pixel
    ''' 410 gives 100.
    ''' </summary>
    Default Public ReadOnly Property X_phys(ByVal X As Double) As Double
        Get
            X_phys = (X - m_P_help.X) / m_GlobalScale
        End Get
    End Property

    ''' <summary>
    ''' Inverse of TransformPoint for y. Screen y grows downward and world y upward, so the
    ''' difference is taken the other way round.
    ''' </summary>
    Public ReadOnly Property Y_phys(ByVal Y As Double) As Double
        Get
            Y_phys = (m_P_help.Y - Y) / m_GlobalScale
        End Get
    End Property

    Public ReadOnly Property [Cover]() As PictureBox
        Get
            Cover = m_Cover
        End Get
    End Property

    Public ReadOnly Property UnderCover() As Bitmap
        Get
            UnderCover = m_UnderCover
        End Get
    End Property

    Public ReadOnly Property PrimeLMeasure() As eLongMeasure
        Get
            PrimeLMeasure = m_PrimeLMeasure
        End Get
    End Property

    ''' <summary>
    ''' Chooses the world-to-print factor used by GetPrintScale_PageFrame and StartDoc(Printer).
    ''' e_Scale leaves the factor as it was but still becomes the prime measure.
    ''' </summary>
    Public WriteOnly Property PrinterMeasure() As eLongMeasure
        Set(ByVal Value As eLongMeasure)
            Select Case Value
                Case eLongMeasure.e_MM : m_PrintScaleFactor = 1
                Case eLongMeasure.e_CM : m_PrintScaleFactor = 10
                Case eLongMeasure.e_M : m_PrintScaleFactor = 1000
            End Select
            m_PrimeLMeasure = Value
        End Set
    End Property

    Public Property SecondaryLMeasure() As eLongMeasure
        Get
            SecondaryLMeasure = m_SecondaryLMeasure
        End Get
        Set(ByVal Value As eLongMeasure)
            m_SecondaryLMeasure = Value
        End Set
    End Property

    Private _OptimizedForFax As Boolean = False
    Public Property OptimizedForFax As Boolean
        Get
            Return _OptimizedForFax
        End Get
        Set(value As Boolean)
            _OptimizedForFax = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the secondary unit as "mm", "cm" or "m". The getter returns an empty string
    ''' for e_Scale, and the setter ignores any other text after trimming.
    ''' </summary>
    Public Property SecondaryLMeasure_Str() As String
        Get
            Dim Ret As String

            Select Case m_SecondaryLMeasure
                Case eLongMeasure.e_MM : Ret = "mm"
                Case eLongMeasure.e_CM : Ret = "cm"
                Case eLongMeasure.e_M : Ret = "m"
                Case Else : Ret = String.Empty
            End Select

            SecondaryLMeasure_Str = Ret
        End Get
        Set(ByVal Value As String)
            Select Case Value.Trim
                Case "mm" : m_SecondaryLMeasure = eLongMeasure.e_MM
                Case "cm" : m_SecondaryLMeasure = eLongMeasure.e_CM
                Case "m" : SecondaryLMeasure = eLongMeasure.e_M
            End Select
        End Set
    End Property

    Public Property DXFLayer() As String
        Get
            DXFLayer = m_DXFLayer
        End Get
        Set(ByVal Value As String)
            m_DXFLayer = Value
        End Set
    End Property

    Public ReadOnly Property [Min]() As MyPointF
        Get
            Return m_Min
        End Get
    End Property

    Public ReadOnly Property [Max]() As MyPointF
        Get
            Return m_Max
        End Get
    End Property

    Public Property TextPortrayal() As eTextPortrayal
        Get
            TextPortrayal = m_TextPortrayal
        End Get
        Set(ByVal Value As eTextPortrayal)
            m_TextPortrayal = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts with a unit world square (0,0)-(1,1), a 10-pixel margin and zoom 1. ClearViews runs
    ''' last so that the first view is built from these values.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_Status = eStatus.Null
        m_Margin.X = 10!
        m_Margin.Y = 10!
        m_ZoomValue = 1.0
        m_Max.X = 1.0!
        m_Min.X = 0.0!
        m_Max.Y = 1.0!
        m_Min.Y = 0.0!
        m_TextPortrayal = eTextPortrayal.Number
        m_Change = True
        m_ZoomRectangle = False
        m_PrinterScale = 0.0
        ' Goes through the Font setter, so the current font size starts at 10 and FontChanged is
        ' raised.
        Me.Font = New System.Drawing.Font("Arial", 10)
        m_Empty = True
        m_DXFLayer = "Dalnono"
        m_IsSelect = False
        m_ColorBlackWhite = False
        m_Representation = eRepresentation.e_2D
        ClearViews()
    End Sub

#Region "Views"

#Region "default Format Functions"

    ''' <summary>
    ''' Delegates through which LConv, Format and the unit symbol can be replaced by the host; the
    ''' defaults are the private functions near the end of the class.
    ''' </summary>
    Public Delegate Function FormatConvertDelegate(ByVal value As Double) As String
    Public Delegate Function MeasurementConvertDelegate(ByVal value As Double) As Double
    Public Delegate Function UnitSymbolDelegate() As String

    Private _MeasurementConverter As New MeasurementConvertDelegate(AddressOf MeasurementConvertDefault)
    Private _FormatConverter As New FormatConvertDelegate(AddressOf FormatConvertDefault)
    Private _UnitSymbol As New UnitSymbolDelegate(AddressOf UnitSymbolDefault)

    Public Property MeasurementConverter() As MeasurementConvertDelegate
        Get
            Return _MeasurementConverter
        End Get
        Set(ByVal value As MeasurementConvertDelegate)
            _MeasurementConverter = value
        End Set
    End Property

    Public Property UnitSymbol() As UnitSymbolDelegate
        Get
            Return _UnitSymbol
        End Get
        Set(ByVal value As UnitSymbolDelegate)
            _UnitSymbol = value
        End Set
    End Property

    Public Property FormatConverter() As FormatConvertDelegate
        Get
            Return _FormatConverter
        End Get
        Set(ByVal value As FormatConvertDelegate)
            _FormatConverter = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Leaves exactly one view, built from the current m_Min, m_Max and m_Margin, and makes it
    ''' current. Callers must call SetScale for it to affect the mapping.
    ''' </summary>
    Public Sub ClearViews()

        _ViewList.Clear()
        AddView(m_Min, m_Max, m_Margin)
        _CurrentView = _ViewList(0)

    End Sub

    ''' <summary>
    ''' delete a View
    ''' </summary>
    ''' <param name="ViewNr">View-number</param>
    Public Sub DelView(ByVal ViewNr As Integer)
        ' Only the upper bound is checked, so a negative number reaches RemoveAt, which throws
        ' ArgumentOutOfRangeException. Removing the current view does not change _CurrentView.
        If (ViewNr <= _ViewList.Count - 1) Then
            _ViewList.RemoveAt(ViewNr)
        End If
    End Sub

    ''' <summary>
    ''' An index past the end is ignored and the current view stays. The new view takes effect at
    ''' the next SetScale.
    ''' </summary>
    Public Sub SetView(ByVal ViewNr As Integer)
        If (ViewNr <= _ViewList.Count - 1) Then
            _CurrentView = _ViewList(ViewNr)
        End If
    End Sub

    Private _CurrentView As View

    ''' <summary>
    ''' A view added without a margin gets a new MyPointF as its margin.
    ''' </summary>
    Public Sub AddView(ByVal Min As MyPointF, ByVal Max As MyPointF)
        _ViewList.Add(New View(Min, Max, New MyPointF))
    End Sub

    Public Sub AddView(ByVal Min As MyPointF, ByVal Max As MyPointF, ByVal Margin As MyPointF)
        _ViewList.Add(New View(Min, Max, Margin))
    End Sub

    Private _ViewList As New ViewCollection

#End Region

#Region "Save & Restore state"

    Dim _ViewPortState As ViewPortState = Nothing

    ''' <summary>
    ''' Keeps a single snapshot of base and zoom; a second call overwrites the first.
    ''' </summary>
    Public Sub SaveState()
        _ViewPortState = New ViewPortState(m_Base, m_ZoomValue)
    End Sub

    ''' <summary>
    ''' Restores and then discards the snapshot, so a second RestoreState without a new SaveState
    ''' does nothing.
    ''' </summary>
    Public Sub RestoreState()
        If _ViewPortState IsNot Nothing Then
            m_Base = _ViewPortState.BasePoint
            m_ZoomValue = _ViewPortState.ZoomValue
            SetScale()
            _ViewPortState = Nothing
        End If
    End Sub

    Public Sub DrawBounds(ByVal g As Graphics, ByVal viewObject As vp_ViewBase)

        DrawBounds(g, viewObject, Color.Red)

    End Sub

    ''' <summary>
    ''' Converts the object's world bounds to pixels and outlines them with a 2-pixel pen. Because y
    ''' is flipped, world Top maps to the lower screen edge, so the rectangle is drawn from
    ''' topleft.YDraw - h, which is the screen position of Top+Height.
    ''' </summary>
    Public Sub DrawBounds(ByVal g As Graphics, ByVal viewObject As vp_ViewBase, ByVal color As Color)

        Dim topleft As vp_Point = New vp_Point(viewObject.Bounds.Left, viewObject.Bounds.Top)
        Dim bottomright As vp_Point = New vp_Point(viewObject.Bounds.Left + viewObject.Bounds.Width, viewObject.Bounds.Top + viewObject.Bounds.Height)
        TransformPoint(topleft)
        TransformPoint(bottomright)

        Dim w As Single = bottomright.XDraw - topleft.XDraw
        ' topleft.YDraw minus bottomright.YDraw equals Height times the scale, which is positive
        ' whenever the bounds height and the scale are positive.
        Dim h As Single = topleft.YDraw - bottomright.YDraw

        Using p As New Pen(color, 2.0F)
            g.DrawRectangle(p, topleft.XDraw, topleft.YDraw - h, w, h)
        End Using

    End Sub


#End Region

#Region "Picturebox Preparations"

    ''' <summary>
    ''' Off-screen mode: drops the PictureBox, which unhooks its event handlers, and keeps only the
    ''' bitmap to draw into.
    ''' </summary>
    Public Sub SetPictureControls(ByVal VPUnderCover As Bitmap)
        m_Cover = Nothing
        m_UnderCover = VPUnderCover
        OnCoverChanged()
    End Sub

    Public Sub SetPictureControls(ByVal VPCover As PictureBox, Optional ByVal VPUnderCover As Bitmap = Nothing)
        m_Cover = VPCover
        If VPUnderCover IsNot Nothing Then
            m_UnderCover = VPUnderCover
        Else
            ' Without a supplied bitmap, one the size of a maximized window on the primary monitor
            ' is allocated, so the cover can grow that far before the paint handler runs out of
            ' image.
            m_UnderCover = New Bitmap(SystemInformation.PrimaryMonitorMaximizedWindowSize.Width, SystemInformation.PrimaryMonitorMaximizedWindowSize.Height)
        End If

        OnCoverChanged()
    End Sub

    ''' <summary>
    ''' Escape only cancels zoom-window mode; in any other state it does nothing.
    ''' </summary>
    Public Sub Escape()
        Select Case m_Status
            Case eStatus.ZoomWindow
                ZoomWindow = False
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Fits the current view into the pixel area minus its margins, using the smaller of the x and
    ''' y scales so that the whole view fits and its aspect ratio is kept. Example: width 420,
    ''' height 320, margin 10 and view (0,0)-(100,50) give x 400/100=4 and y 300/50=6, so the scale
    ''' is 4. The view centre (50,25) then lands on the screen centre (210,160), which gives the
    ''' origin (10,260).
    ''' </summary>
    Public Sub SetScale()
        Dim SY As Double

        m_GlobalScale = (m_Width - 2 * _CurrentView.Margin.X) / (_CurrentView.Max.X - _CurrentView.Min.X) * m_ZoomValue
        SY = (m_Height - 2 * _CurrentView.Margin.Y) / (_CurrentView.Max.Y - _CurrentView.Min.Y) * m_ZoomValue
        ' An x scale of zero falls back to the y scale, but a y scale of zero is never taken.
        If m_GlobalScale = 0 Or (m_GlobalScale > SY AndAlso SY <> 0) Then
            m_GlobalScale = SY
        End If

        mM0_graf.X = m_Base.X + m_Width / 2 * m_ZoomValue
        mM0_graf.Y = m_Base.Y + m_Height / 2 * m_ZoomValue
        mM0_phys.X = (_CurrentView.Max.X + _CurrentView.Min.X) / 2
        mM0_phys.Y = (_CurrentView.Max.Y + _CurrentView.Min.Y) / 2
        ' The y term is added because screen y runs downward; TransformPoint subtracts it again.
        m_P_help.X = mM0_graf.X - mM0_phys.X * m_GlobalScale
        m_P_help.Y = mM0_graf.Y + mM0_phys.Y * m_GlobalScale
    End Sub

    ''' <summary>
    ''' Fills XDraw and YDraw from the world X and Y using the origin and scale from SetScale. In
    ''' the SetScale example, world (100,50) becomes pixel (410,60).
    ''' </summary>
    Public Overridable Sub TransformPoint(ByVal TPoint As vp_Point)
        TPoint.XDraw = m_P_help.X + TPoint.X * m_GlobalScale
        TPoint.YDraw = m_P_help.Y - TPoint.Y * m_GlobalScale
    End Sub

    ''' <summary>
    ''' Grows the bounding box m_Min/m_Max around each point passed in; after Reset or Clear, the
    ''' first point replaces the box. While MinMaxXYLocked is set, points are ignored.
    ''' </summary>
    Public Overridable Sub MinMaxXY(ByVal TPoint As vp_Point)
        If Not _MinMaxXYLocked Then

            If m_Change Then
                m_Min.X = TPoint.X
                m_Max.X = TPoint.X
                m_Min.Y = TPoint.Y
                m_Max.Y = TPoint.Y
                m_Change = False
            Else
                If TPoint.X < m_Min.X Then m_Min.X = TPoint.X
                If TPoint.X > m_Max.X Then m_Max.X = TPoint.X
                If TPoint.Y < m_Min.Y Then m_Min.Y = TPoint.Y
                If TPoint.Y > m_Max.Y Then m_Max.Y = TPoint.Y
            End If
        End If
    End Sub

    Friend Property MinMaxXYLocked() As Boolean
        Get
            Return _MinMaxXYLocked
        End Get
        Set(ByVal value As Boolean)
            _MinMaxXYLocked = value
        End Set
    End Property
    Private _MinMaxXYLocked As Boolean = False

    ''' <summary>
    ''' Returns a whole-number ratio of world (in print units) to printable area, taken from the
    ''' larger axis and rounded up by Int+1, so an exact 2.0 also becomes 3. Example: a range of
    ''' 2000, factor 1 and a margin width of 800 minus 20 give 2.56, so the scale is 3. The result
    ''' is stored in PrintScale for StartDoc(Printer).
    ''' </summary>
    Public Function GetPrintScale_PageFrame(ByRef Printer As Print_PHYSICAL) As Single
        Dim SX As Single
        Dim SY As Single

        SX = (_CurrentView.Max.X - _CurrentView.Min.X) * m_PrintScaleFactor / (Printer.MarginBounds.Width - 2 * _CurrentView.Margin.X)
        SY = (_CurrentView.Max.Y - _CurrentView.Min.Y) * m_PrintScaleFactor / (Printer.MarginBounds.Height - 2 * _CurrentView.Margin.Y)

        If SX > SY Then m_PrintScale = Int(SX) + 1 Else m_PrintScale = Int(SY) + 1
        GetPrintScale_PageFrame = m_PrintScale
    End Function

    ''' <summary>
    ''' Sets the pixel area and makes BaseX/BaseY the home position that ZoomAll, Reset and Clear
    ''' return to. It also resets the zoom to 1 and raises Change only when Refresh is True.
    ''' </summary>
    Public Sub Size(ByVal BaseX As Single, ByVal BaseY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Refresh As Boolean)
        m_Base.X = BaseX
        m_Base.Y = BaseY
        m_FirstBase.X = BaseX
        m_FirstBase.Y = BaseY
        m_Width = Width
        m_Height = Height
        m_ZoomValue = 1.0
        SetScale()

        If Refresh Then OnChange()
    End Sub

    ''' <summary>
    ''' Pans by moving the base against the mouse delta: a drag from x 100 to 130 gives DeltaX -30,
    ''' so the base and the drawing shift 30 pixels right.
    ''' </summary>
    Private Sub Move(ByVal DeltaX As Single, ByVal DeltaY As Single)
        m_Base.X -= DeltaX
        m_Base.Y -= DeltaY

        SetScale()
        OnChange()
    End Sub

    ''' <summary>
    ''' Zooms so that the screen rectangle with left x1, bottom y1, right x2 and top y2 fills the
    ''' view. The smaller of the two ratios is used so the whole rectangle fits, and the combined
    ''' zoom is capped at MaxZoom. If x2 equals x1 and y1 equals y2, both ratios are infinite, so
    ''' the zoom becomes MaxZoom.
    ''' </summary>
    Public Sub ZoomFenster(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)

        Dim zX As Double
        Dim zY As Double

        zX = m_Width / (x2 - x1)
        zY = m_Height / (y1 - y2)

        If zY < zX Then zX = zY
        If m_ZoomValue * zX > MaxZoom Then zX = MaxZoom / m_ZoomValue

        m_ZoomValue *= zX
        ' After this base shift, an old screen point s moves to (s - x1)*zX in x and to (s -
        ' y1)*zX + height in y. So x1 lands on the left edge and y1 on the bottom edge.
        m_Base.X = (m_Base.X - x1) * zX
        m_Base.Y = (m_Base.Y - y1) * zX + m_Height
        SetScale()
        OnChange()

    End Sub

    ''' <summary>
    ''' Goes back to the home base and zoom 1. For a vp_Viewport3D, SetLimits is raised before
    ''' SetScale so that handlers can update the limits the new scale is based on.
    ''' </summary>
    Public Overridable Sub ZoomAll()
        m_Base.X = m_FirstBase.X
        m_Base.Y = m_FirstBase.Y
        m_ZoomValue = 1.0
        If TypeOf (Me) Is vp_Viewport3D Then _
            RaiseEvent SetLimits(Me, EventArgs.Empty)
        SetScale()
        OnChange()
    End Sub

    Public Sub ZoomPlus()
        ZoomCenter(0.25)
    End Sub

    Public Sub ZoomMinus()
        ZoomCenter(-0.25)
    End Sub

    ''' <summary>
    ''' Zooms around the cover centre with a rectangle inset by DeltaZoom/2 on each side. For an
    ''' 800x600 cover and 0.25, the rectangle is 100..700 by 75..525, giving a factor of 4/3. With
    ''' -0.25 the rectangle lies outside the cover and the factor is 0.8.
    ''' </summary>
    Public Sub ZoomCenter(ByVal DeltaZoom As Single)

        ZoomFenster(m_Cover.Width * DeltaZoom / 2, _
                    m_Cover.Height * (1.0! - DeltaZoom / 2), _
                    m_Cover.Width * (1.0! - DeltaZoom / 2), _
                    m_Cover.Height * DeltaZoom / 2)

    End Sub

    ''' <summary>
    ''' Shifts the centred rectangle by DeltaZoom times the cursor's offset from the centre, so the
    ''' point under the cursor stays in place. For an 800-wide cover, a cursor at x 600 and 0.25
    ''' give a shift of 50, a rectangle 150..750 and (600-150)*4/3 = 600.
    ''' </summary>
    Public Sub ZoomCenter(ByVal DeltaZoom As Single, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dxMouse As Single, ByVal dyMouse As Single)

        Dim deltaX As Single
        Dim deltaY As Single

        deltaX = (e.X - dxMouse - m_Cover.Width / 2) * DeltaZoom
        deltaY = (e.Y - dyMouse - m_Cover.Height / 2) * DeltaZoom

        ZoomFenster(m_Cover.Width * DeltaZoom / 2 + deltaX, _
                    m_Cover.Height * (1.0! - DeltaZoom / 2) + deltaY, _
                    m_Cover.Width * (1.0! - DeltaZoom / 2) + deltaX, _
                    m_Cover.Height * DeltaZoom / 2 + deltaY)

    End Sub

    ''' <summary>
    ''' Starts a new bounding-box accumulation and clears the selection flag. While IsFrozen is set,
    ''' the current pan and zoom are kept.
    ''' </summary>
    Public Sub Reset()
        If Not _IsFrozen Then
            m_Base.X = m_FirstBase.X
            m_Base.Y = m_FirstBase.Y
            m_ZoomValue = 1.0
        End If

        m_Change = True
        m_IsSelect = False
        m_Max.X = 0.0!
        m_Max.Y = 0.0!
        m_Min.X = 0.0!
        m_Min.Y = 0.0!
    End Sub

    ''' <summary>
    ''' Like Reset, but also empties the hover and click target lists and reduces the views to one.
    ''' </summary>
    Public Sub Clear()
        If Not _IsFrozen Then
            m_Base.X = m_FirstBase.X
            m_Base.Y = m_FirstBase.Y
            m_ZoomValue = 1.0
        End If

        m_Change = True
        m_IsSelect = False
        _MouseOverList.Clear()
        _MouseClickList.Clear()
        ClearViews()
        m_Max.X = 0.0!
        m_Max.Y = 0.0!
        m_Min.X = 0.0!
        m_Min.Y = 0.0!
    End Sub

    ''' <summary>
    ''' Changes the margin of the current view only; it is used at the next SetScale.
    ''' </summary>
    Public Sub SetMargin(ByVal RandX As Single, ByVal RandY As Single)
        _CurrentView.Margin.X = RandX
        _CurrentView.Margin.Y = RandY
    End Sub

    Public Property IsFrozen() As Boolean
        Get
            Return _IsFrozen
        End Get
        Set(ByVal value As Boolean)
            _IsFrozen = value
        End Set
    End Property

    Private _IsFrozen As Boolean = False

    Public Sub Refresh()
        OnChange()
    End Sub

    ''' <summary>
    ''' Exceptions thrown by Change handlers are caught and dropped here, so a failing redraw does
    ''' not stop the caller.
    ''' </summary>
    Protected Sub OnChange()
        Try
            RaiseEvent Change()
        Catch ex As Exception
        End Try
    End Sub

    'Rücksetzt die Picturebox m_Cover       
    Public Sub SetCoverFree()
        ' Unhooks the cover's event handlers by clearing the WithEvents field; the under-cover
        ' bitmap is kept.
        m_Cover = Nothing
    End Sub


#Region "Printing-Staff"

#Region "Start & EndDoc"
    Public Sub StartDoc()
        StartDoc(1.0)
    End Sub


    ''' <summary>
    ''' Saves the screen geometry for EndDoc and applies the given zoom over the unchanged size and
    ''' base. Calling StartDoc again before EndDoc overwrites the saved geometry.
    ''' </summary>
    Public Sub StartDoc(ByVal zoom As Double)

        m_OLD_ZoomValue = m_ZoomValue
        m_OLD_Base.X = m_Base.X
        m_OLD_Base.Y = m_Base.Y
        m_OLD_Width = m_Width
        m_OLD_Height = m_Height

        m_ZoomValue = zoom
        SetScale()
        m_IsPrinting = True

    End Sub

    ''' <summary>
    ''' Sizes the drawing area so that one world unit is m_PrintScaleFactor/PrintScale pixels wide,
    ''' then centres it in the printer's margin bounds. Example: range 2000, factor 1 and scale 3
    ''' give a width of about 666.7 plus two margins. PrintScale should be set first, for example by
    ''' GetPrintScale_PageFrame.
    ''' </summary>
    Public Sub StartDoc(ByRef Printer As Print_PHYSICAL)

        m_OLD_ZoomValue = m_ZoomValue
        m_OLD_Base.X = m_Base.X
        m_OLD_Base.Y = m_Base.Y
        m_OLD_Width = m_Width
        m_OLD_Height = m_Height

        m_Width = (_CurrentView.Max.X - _CurrentView.Min.X) * m_PrintScaleFactor / m_PrintScale + 2 * _CurrentView.Margin.X
        m_Height = (_CurrentView.Max.Y - _CurrentView.Min.Y) * m_PrintScaleFactor / m_PrintScale + 2 * _CurrentView.Margin.Y
        m_Base.X = Printer.MarginBounds.X + ((Printer.MarginBounds.Width - m_Width) / 2)
        m_Base.Y = Printer.MarginBounds.Y + ((Printer.MarginBounds.Height - m_Height) / 2)
        m_ZoomValue = 1.0
        SetScale()
        m_IsPrinting = True
    End Sub

    'ENDDOC für den Printer
    Public Sub EndDoc()
        m_IsPrinting = False
        m_ZoomValue = m_OLD_ZoomValue
        m_Base.X = m_OLD_Base.X
        m_Base.Y = m_OLD_Base.Y
        m_Width = m_OLD_Width
        m_Height = m_OLD_Height
        SetScale()
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Copies the under-cover bitmap, cropped to the cover's current size, to the clipboard. Only
    ''' when there is no under-cover bitmap is the cover's own Image copied. Nothing happens without
    ''' a cover.
    ''' </summary>
    Public Sub CopyToClipboard()
        If m_Cover IsNot Nothing Then
            Dim b As New Bitmap(m_Cover.Width, m_Cover.Height)
            If m_UnderCover IsNot Nothing Then
                Dim g As Graphics = Graphics.FromImage(b)
                g.DrawImage(m_UnderCover, 0, 0)
                Clipboard.SetDataObject(b, True)
                g.Dispose()
            Else
                If m_Cover.Image IsNot Nothing Then
                    Clipboard.SetDataObject(m_Cover.Image, True)
                End If
            End If
            b.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Writes the same cover-sized image as CopyToClipboard to a file. Without a cover nothing is
    ''' written.
    ''' </summary>
    Public Sub Save(ByVal FileName As String, ByVal ImageFormat As System.Drawing.Imaging.ImageFormat)
        If m_Cover IsNot Nothing Then
            Dim b As New Bitmap(m_Cover.Width, m_Cover.Height)
            If m_UnderCover IsNot Nothing Then
                Dim g As Graphics = Graphics.FromImage(b)
                g.DrawImage(m_UnderCover, 0, 0)
                b.Save(FileName, ImageFormat)
                g.Dispose()
            Else
                If m_Cover.Image IsNot Nothing Then
                    m_Cover.Image.Save(FileName, ImageFormat)
                End If
            End If
            b.Dispose()
        End If
    End Sub

    Private m_Representation As eRepresentation

    ''' <summary>
    ''' Converts a length through the replaceable measurement delegate, by default from the prime to
    ''' the secondary unit.
    ''' </summary>
    Public Function LConv(ByVal value As Double) As Double
        Return _MeasurementConverter.Invoke(value)
    End Function


    ''' <summary>
    ''' Converts the value first and then formats it, so custom format delegates receive numbers
    ''' that are already converted.
    ''' </summary>
    Public Function Format(ByVal value As Double) As String
        Return _FormatConverter.Invoke(LConv(value))
    End Function

    Private m_ColorBlackWhite As Boolean
    Public Property ColorBlackWhite() As Boolean
        Get
            Return m_ColorBlackWhite
        End Get
        Set(ByVal Value As Boolean)
            m_ColorBlackWhite = Value
        End Set
    End Property

    Private Function UnitSymbolDefault() As String
        Return SecondaryLMeasure_Str
    End Function

    Private Function MeasurementConvertDefault(ByVal value As Double) As Double
        Return MeasureConvert.Obj.ConvL(value, m_PrimeLMeasure, m_SecondaryLMeasure)
    End Function


    ''' <summary>
    ''' Uses more decimals for larger units: mm "0", cm "0.0", m "0.00". For example, 1234.567 in
    ''' metres gives 1234.57 with the current culture's decimal separator.
    ''' </summary>
    Private Function FormatConvertDefault(ByVal value As Double) As String
        Select Case SecondaryLMeasure
            Case eLongMeasure.e_MM : Return value.ToString("0")
            Case eLongMeasure.e_CM : Return value.ToString("0.0")
            Case eLongMeasure.e_M : Return value.ToString("0.00")
            Case Else : Return value.ToString
        End Select
    End Function

    ''' <summary>
    ''' A delta of almost zero resets to the base size of 10; any other delta is added and clamped
    ''' by CurrentFontSize, so 70 plus 5 gives 72. FontSize is raised with the requested delta, not
    ''' the applied one.
    ''' </summary>
    Public Sub SetFontSize(ByVal deltaSize As Single)

        If System.Math.Abs(deltaSize) < 0.001 Then
            Me.CurrentFontSize = m_BaseFontSize
        Else
            CurrentFontSize += deltaSize
        End If
        RaiseEvent FontSize(Me, deltaSize)

    End Sub

    ''' <summary>
    ''' In black-and-white mode, the colour becomes an opaque gray of the weighted channel sum. Pure
    ''' red (255,0,0) gives 76.5, which CInt rounds to 76.
    ''' </summary>
    Public Function ConvertColor(ByVal CurrentColor As Color) As Color

        Dim grayvalue As Integer
        If ColorBlackWhite Then
            grayvalue = CInt(CurrentColor.R * fColor(0) + CurrentColor.G * fColor(1) + CurrentColor.B * fColor(2))
            ConvertColor = Color.FromArgb(255, grayvalue, grayvalue, grayvalue)
        Else
            ConvertColor = CurrentColor
        End If
    End Function

    'Ereignismethoden
    Private Sub m_Cover_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseDown
        ' The press position is the start for the rubber band, middle-button panning and drag
        ' arguments. Select gives the cover the keyboard focus so that the KeyDown shortcuts reach
        ' it.
        m_MouseStart.X = e.X
        m_MouseStart.Y = e.Y
        m_Cover.Select()

        If m_Status = eStatus.ZoomWindow Then
            m_ZoomRectangle = True
            Exit Sub
        End If

        ' A draggable under the mouse takes precedence. Otherwise the first click target in
        ' insertion order that reports a hit becomes the highlighted hover object and gets the
        ' click, and later targets are not tried.
        If _Enabled Then
            If Not SelectDragable(e) Then

                For i As Integer = 0 To _MouseClickList.Count - 1

                    If _MouseClickList(i).MouseOver(e) Then
                        If _MouseClickList(i) IsNot _CurrentMouseOverObject Then

                            If _CurrentMouseOverObject IsNot Nothing AndAlso _CurrentMouseOverObject.allowHightlighting Then
                                Dim g As Graphics = m_Cover.CreateGraphics
                                _CurrentMouseOverObject.SetHightLighting(g, False)
                                g.Dispose()
                            End If
                            _CurrentMouseOverObject = _MouseClickList(i)
                            If _CurrentMouseOverObject IsNot Nothing AndAlso _CurrentMouseOverObject.allowHightlighting Then
                                Dim g As Graphics = m_Cover.CreateGraphics
                                _CurrentMouseOverObject.SetHightLighting(g, True)
                                g.Dispose()
                            End If
                            OnMouseOverChanged(_CurrentMouseOverObject)
                        End If
                        OnMouseClick(e, _MouseClickList(i))
                        Exit Sub
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Errors in any branch are swallowed by the Catch at the end, so a failing hover or drag
    ''' handler cannot break mouse handling.
    ''' </summary>
    Private Sub m_Cover_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseMove
        Try
            If m_ZoomRectangle Then

                Dim x, y As Integer
                Dim g As Graphics
                Dim rgn As Rectangle

                x = System.Math.Min(m_MouseStart.X, e.X)
                y = System.Math.Min(m_MouseStart.Y, e.Y)
                g = m_Cover.CreateGraphics
                rgn = New Rectangle(0, 0, m_Cover.Width, m_Cover.Height)
                ' Each move restores the clean image before drawing the new outline, so only one
                ' rubber band is ever visible.
                g.DrawImage(m_UnderCover, 0, 0, rgn, GraphicsUnit.Pixel)
                Dim p As New Pen(Color.Black)
                g.DrawRectangle(p, x, y, System.Math.Abs(e.X - m_MouseStart.X), System.Math.Abs(e.Y - m_MouseStart.Y))
                g.Dispose()
                p.Dispose()

            ElseIf _activeDragable IsNot Nothing AndAlso e.Button = MouseButtons.Left Then

                OnMouseDrag(e)

            Else
                ' Panning with the middle button resets the start point after each move, so each
                ' Move gets only the delta since the previous event.
                If e.Button = System.Windows.Forms.MouseButtons.Middle Then
                    Move(m_MouseStart.X - e.X, m_MouseStart.Y - e.Y)
                    m_MouseStart.X = e.X
                    m_MouseStart.Y = e.Y

                Else
                    If _Enabled And _MouseOverList.Count > 0 Then

                        Dim tmpSender As IMouseOver = Nothing
                        ' The current hover object is kept while it still reports a hit, which
                        ' spares a scan of the list and keeps its highlight steady.
                        If _CurrentMouseOverObject IsNot Nothing AndAlso _CurrentMouseOverObject.MouseOver(e) Then
                            'nothing to do: _CurrentMouseOverObject remains
                        Else
                            For i As Integer = 0 To _MouseOverList.Count - 1
                                If _MouseOverList(i).MouseOver(e) Then
                                    tmpSender = _MouseOverList(i)
                                    Exit For
                                End If
                            Next

                            If tmpSender IsNot _CurrentMouseOverObject Then
                                If _CurrentMouseOverObject IsNot Nothing AndAlso _CurrentMouseOverObject.allowHightlighting Then
                                    Dim g As Graphics = m_Cover.CreateGraphics
                                    _CurrentMouseOverObject.SetHightLighting(g, False)
                                    ' Refresh raises Change so the host can redraw the area the
                                    ' removed highlight covered.
                                    Refresh()
                                    g.Dispose()
                                End If
                                _CurrentMouseOverObject = tmpSender
                                If _CurrentMouseOverObject IsNot Nothing AndAlso _CurrentMouseOverObject.allowHightlighting Then
                                    Dim g As Graphics = m_Cover.CreateGraphics
                                    _CurrentMouseOverObject.SetHightLighting(g, True)
                                    g.Dispose()
                                End If
                                OnMouseOverChanged(_CurrentMouseOverObject)
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any active drag ends on button release, before the zoom-window check.
    ''' </summary>
    Private Sub m_Cover_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseUp


        DeselectDragable()

        If m_ZoomRectangle Then
            ZoomWindow = False
            ' Normalises the corners so that a rubber band dragged in any direction becomes
            ' left-bottom to right-top. A click without movement gives a zero-size rectangle and
            ' therefore the maximum zoom.
            ZoomFenster(System.Math.Min(m_MouseStart.X, e.X), System.Math.Max(m_MouseStart.Y, e.Y), System.Math.Max(m_MouseStart.X, e.X), System.Math.Min(m_MouseStart.Y, e.Y))
        End If

    End Sub

    Private Sub m_Cover_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles m_Cover.Paint
        Dim g As Graphics
        Dim rgn As Rectangle

        rgn = New Rectangle(0, 0, m_Cover.Width, m_Cover.Height)
        g = e.Graphics
        g.DrawImage(m_UnderCover, 0, 0, rgn, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' At zoom 1 the viewport is rebuilt to fit the new size. Otherwise the zoom is recomputed from
    ''' the accumulated bounds and m_Margin so the current pixel scale is kept, and the base is
    ''' moved so that mM0_graf stays where it was.
    ''' </summary>
    Private Sub m_Cover_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Cover.Resize

        If System.Math.Abs(m_ZoomValue - 1.0) < 0.0001 Then
            Size(0.0!, 0.0!, m_Cover.Width, m_Cover.Height, True)
        Else
            m_Width = m_Cover.Width
            m_Height = m_Cover.Height

            m_ZoomValue = System.Math.Max(m_GlobalScale * (m_Max.X - m_Min.X) / (m_Width - 2 * m_Margin.X), m_GlobalScale * (m_Max.Y - m_Min.Y) / (m_Height - 2 * m_Margin.Y))
            m_Base.X = mM0_graf.X - m_Width / 2 * m_ZoomValue
            m_Base.Y = mM0_graf.Y - m_Height / 2 * m_ZoomValue
        End If
    End Sub

    ''' <summary>
    ''' Wheel up or no movement zooms in by a quarter around the cursor; wheel down zooms out.
    ''' </summary>
    Private Sub m_Cover_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseWheel
        Select Case e.Delta
            Case Is >= 0
                ZoomCenter(0.25, e, 0, 0)
            Case Is < 0
                ZoomCenter(-0.25, e, 0, 0)
        End Select
    End Sub

    Private Sub m_Cover_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_Cover.KeyDown

        Select Case e.KeyData
            Case Keys.Escape : Escape()
            Case Keys.F2 : ZoomAll()
            Case Keys.Add : ZoomPlus()
            Case Keys.Subtract : ZoomMinus()
        End Select
    End Sub


#Region "IMouseOverHandler"

    ''' <summary>
    ''' Hover targets in insertion order; earlier entries win where targets overlap.
    ''' </summary>
    Private _MouseOverList As New System.Collections.Generic.List(Of IMouseOver)
    Private _CurrentMouseOverObject As IMouseOver = Nothing

    Public Sub Attach(ByVal observer As IMouseOverObserver) Implements IMouseOverHandler.Attach
        AddHandler MouseOverChanged, AddressOf observer.MouseOverChanged
    End Sub

    Public Sub Detach(ByVal observer As IMouseOverObserver) Implements IMouseOverHandler.Detach
        RemoveHandler MouseOverChanged, AddressOf observer.MouseOverChanged
    End Sub

    Public Event MouseOverChanged As IMouseOverHandler.MouseOverChangedEventHandler Implements IMouseOverHandler.MouseOverChanged

    ''' <summary>
    ''' Duplicates are ignored, so a target is tested only once per mouse move.
    ''' </summary>
    Public Sub Add(ByVal mouseOver As IMouseOver) Implements IMouseOverHandler.Add
        If Not _MouseOverList.Contains(mouseOver) Then
            _MouseOverList.Add(mouseOver)
        End If
    End Sub

    Public Sub Remove(ByVal mouseOver As IMouseOver) Implements IMouseOverHandler.Remove
        If _MouseOverList.Contains(mouseOver) Then
            _MouseOverList.Remove(mouseOver)
        End If
    End Sub

    Private Sub OnMouseOverChanged(ByVal mouseOver As IMouseOver)
        RaiseEvent MouseOverChanged(Me, New MouseOverEventArgs(mouseOver))
    End Sub
#End Region


    Protected Sub OnCoverChanged()
        RaiseEvent CoverChanged(Me, EventArgs.Empty)
    End Sub


#Region "IMouseClickObserver"

    Private _MouseClickList As New List(Of IMouseClick)

    Public Sub MouseClickAdd(ByVal mouseClick As IMouseClick)
        If Not _MouseClickList.Contains(mouseClick) Then
            _MouseClickList.Add(mouseClick)
        End If
    End Sub

    Private Sub IMouseClickHandler_Add(ByVal mouseClick As IMouseClick) Implements IMouseClickHandler.Add
        MouseClickAdd(mouseClick)
    End Sub

    Public Sub MouseClickAttach(ByVal observer As IMouseClickObserver)
        AddHandler MouseClick, AddressOf observer.MouseClick
    End Sub

    Private Sub IMouseClickHandler_Attach(ByVal observer As IMouseClickObserver) Implements IMouseClickHandler.Attach
        MouseClickAttach(observer)
    End Sub

    Public Sub MouseClickDetach(ByVal observer As IMouseClickObserver)
        RemoveHandler MouseClick, AddressOf observer.MouseClick
    End Sub

    Private Sub IMouseClickHandler_Detach(ByVal observer As IMouseClickObserver) Implements IMouseClickHandler.Detach
        MouseClickDetach(observer)
    End Sub

    Public Event MouseClick As IMouseClickHandler.MouseClickEventHandler Implements IMouseClickHandler.MouseClick
    Public Event DoEdit As IMouseClickHandler.DoEditEventHandler Implements IMouseClickHandler.DoEdit

    Public Sub MouseClickRemove(ByVal mouseClick As IMouseClick)
        If _MouseClickList.Contains(mouseClick) Then
            _MouseClickList.Remove(mouseClick)
        End If
    End Sub

    Private Sub IMouseClickHandler_Remove(ByVal mouseClick As IMouseClick) Implements IMouseClickHandler.Remove
        MouseClickRemove(mouseClick)
    End Sub

    ''' <summary>
    ''' An editable target that allows editing gets DoEdit instead of MouseClick; every other target
    ''' gets MouseClick. Exactly one of the two is raised per click.
    ''' </summary>
    Private Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal mouseClick As IMouseClick)
        If TypeOf mouseClick Is IEditable Then
            If DirectCast(mouseClick, IEditable).allowEdit Then
                RaiseEvent DoEdit(Me, New MouseClickEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, mouseClick))
            Else
                RaiseEvent MouseClick(Me, New MouseClickEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, mouseClick))
            End If
        Else
            RaiseEvent MouseClick(Me, New MouseClickEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, mouseClick))
        End If
    End Sub

#End Region

#Region "IDragObserver"

    ''' <summary>
    ''' Draggable candidates, tested in insertion order on a left-button press.
    ''' </summary>
    Private _MouseDragList As New List(Of IDragable)

    Public Sub MouseDragAdd(ByVal dragable As IDragable)
        If Not _MouseDragList.Contains(dragable) Then
            _MouseDragList.Add(dragable)
        End If
    End Sub

    Private Sub IDragHandler_Add(ByVal dragable As IDragable) Implements IDragHandler.Add
        MouseDragAdd(dragable)
    End Sub

    Public Sub MouseDragAttach(ByVal dragable As IDragable)
        ' Drag events reach only those draggables whose OnMouseMove is attached here;
        ' SelectDragable attaches the chosen one and DeselectDragable detaches it.
        AddHandler MouseDrag, AddressOf dragable.OnMouseMove
    End Sub

    Private Sub IDragHandler_Attach(ByVal dragable As IDragable) Implements IDragHandler.Attach
        MouseDragAttach(dragable)
    End Sub

    Public Sub MouseDragDetach(ByVal dragable As IDragable)
        RemoveHandler MouseDrag, AddressOf dragable.OnMouseMove
    End Sub

    Private Sub IDragHandler_Detach(ByVal dragable As IDragable) Implements IDragHandler.Detach
        MouseDragDetach(dragable)
    End Sub

    Public Event MouseDrag As IDragHandler.MouseDragEventHandler Implements IDragHandler.MouseDrag

    Public Sub MouseDragRemove(ByVal dragable As IDragable)
        If _MouseDragList.Contains(dragable) Then
            _MouseDragList.Remove(dragable)
        End If
    End Sub

    Private Sub IDragHandler_Remove(ByVal dragable As IDragable) Implements IDragHandler.Remove
        MouseDragRemove(dragable)
    End Sub

    Private Sub OnMouseDrag(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The arguments carry the press point, which stays the same for the whole drag, together
        ' with the current position, so handlers can compute the total offset.
        RaiseEvent MouseDrag(Me, New MouseDragArgs(m_MouseStart, e.Button, e.Clicks, e.X, e.Y, e.Delta, _activeDragable))
    End Sub

    Private _activeDragable As IDragable = Nothing
    ''' <summary>
    ''' Picks a draggable only on a left-button press when none is active; the first one hit is
    ''' attached and the press is consumed. Returns False so click handling can run instead.
    ''' </summary>
    Private Function SelectDragable(ByVal e As MouseEventArgs) As Boolean
        If _activeDragable Is Nothing And e.Button = MouseButtons.Left Then
            For i As Integer = 0 To _MouseDragList.Count - 1
                If _MouseDragList(i).IsMouseOver(e) Then
                    _activeDragable = _MouseDragList(i)
                    MouseDragAttach(_activeDragable)
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Lets the active draggable finish through release before its handler is detached and the slot
    ''' is cleared; returns whether a drag was active.
    ''' </summary>
    Private Function DeselectDragable() As Boolean
        If _activeDragable IsNot Nothing Then
            _activeDragable.release()
            MouseDragDetach(_activeDragable)
            _activeDragable = Nothing

            Return True
        End If

        Return False
    End Function

#End Region

End Class
