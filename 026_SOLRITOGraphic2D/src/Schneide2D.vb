' Builds a group of dimension lines from a list of DimensionLinePart values, each becoming one
' horizontal or vertical vp_Dimensional_Line with its text. setValues clears the group and
' rebuilds it in one of two ways: parts placed at absolute positions along the stored fixed
' coordinate, or parts offset from a given origin. Both ways end by colouring every dimension line
' from the optional ColorProxyController and binding it one-way to that controller's colour. Only
' parts with a non-empty ID can become hoverable or editable.
Imports ASFrame.Extensions

Public Class DimensionLines
    Inherits SellaVia.ViewGraphic.vp_PartPicture

#Region "Fields"
    Private _px As Double
    Private _py As Double
    ''' <summary>
    ''' These apply only to lines whose part has a non-empty ID. Only the first setValues overload
    ''' changes them, so other paths keep the earlier values, which are False on a new instance.
    ''' </summary>
    Private _allowMouseOver As Boolean = False
    Private _allowEdit As Boolean = False
#End Region

#Region "Infrastructure"
    Protected ReadOnly m_serviceProvider As IServiceProvider = Nothing
    ''' <summary>
    ''' Holds the colour bindings of the current lines; it is emptied on every rebuild before new
    ''' ones are added.
    ''' </summary>
    Protected ReadOnly m_bindings As New ASFrame.Bindings.Storage.BindingCollection
#End Region

#Region "Constructor"
    <Obsolete("Nur bis zur Umstellung von IApplicationService zu IServiceProvider")>
    Public Sub New(ByVal viewport As SellaVia.ViewGraphic.vp_Viewport, ByVal serviceProvider As SOLRITO.Contracts.IApplicationService)
        ' Wraps the old service in a provider through GraphicProviderFactory. After the chained
        ' constructor finishes, it hands the viewport to the ColorProxyController if one is
        ' available.
        Me.New(viewport, (New GraphicProviderFactory).GetGraphicProvider(serviceProvider))
        Dim service = m_serviceProvider.GetService(Of ColorProxyController)
        If Not Object.ReferenceEquals(service, Nothing) Then
            service.Viewport = viewport
        End If
    End Sub

    <Obsolete("Nur bis zur Umstellung von IApplicationService zu IServiceProvider")>
    Public Sub New(ByVal viewport As SellaVia.ViewGraphic.vp_Viewport, ByVal serviceProvider As SOLRITO.Contracts.IApplicationService, ByRef pX As Double, ByRef pY As Double, ByRef Parts As System.Collections.Generic.List(Of DimensionLinePart))
        Me.New(viewport, (New GraphicProviderFactory).GetGraphicProvider(serviceProvider), pX, pY, Parts)
        Dim service = m_serviceProvider.GetService(Of ColorProxyController)
        If Not Object.ReferenceEquals(service, Nothing) Then
            service.Viewport = viewport
        End If
    End Sub

    Public Sub New(ByVal _Viewport As SellaVia.ViewGraphic.vp_Viewport, ByVal serviceProvider As IServiceProvider)
        MyBase.New(_Viewport)
        ' Every other constructor chains to this one, which is the constructor that assigns the
        ' ReadOnly m_serviceProvider.
        m_serviceProvider = GuardExtensions.ThrowIfNull(serviceProvider, "serviceProvider")
        ' hier wird beim Erzeugen keine Initialisierung vorgenommen
    End Sub

    Public Sub New(ByVal _Viewport As SellaVia.ViewGraphic.vp_Viewport, ByVal serviceProvider As IServiceProvider, ByRef pX As Double, ByRef pY As Double, ByRef Parts As System.Collections.Generic.List(Of DimensionLinePart))
        Me.New(_Viewport, serviceProvider)
        _px = pX
        _py = pY
        ' Uses the origin-relative layout; the absolute layout is reached only through setValues
        ' with ignorePoints True or through the first setValues overload.
        init(pX, pY, Parts)
    End Sub
#End Region

#Region "Properties "
    ''' <summary>
    ''' Height of the first child, which must be a vp_Dimensional_Line; with no children, a
    ''' throwaway line is created only to read its default height.
    ''' </summary>
    Public ReadOnly Property ElementHeigth As Single
        Get
            If Me.Collection.Count > 0 Then
                Return DirectCast(Me.Collection(0), SellaVia.ViewGraphic.vp_Dimensional_Line).Height
            Else
                Return New SellaVia.ViewGraphic.vp_Dimensional_Line(Me.Viewport).Height
            End If
        End Get
    End Property
#End Region

#Region "Functions"

    ''' <summary>
    ''' Absolute layout: the part's Margin is itself a coordinate, and only the fixed axis comes
    ''' from _px/_py. With _px=10, _py=20, Margin 5 and Length 30, an X part spans (5,20)-(35,20)
    ''' and a Y part spans (10,-25)-(10,5).
    ''' </summary>
    Private Overloads Sub init(ByRef Parts As System.Collections.Generic.List(Of DimensionLinePart))
        Dim View = Me.Viewport
        '
        ' Linien der Abstandsketten zuweisen
        '
        For Each part In Parts
            If part.XDirection Then
                Dim line As New SellaVia.ViewGraphic.vp_Dimensional_Line(View)
                ' IIf returns Object, which is converted back to Boolean here; a part with an
                ' empty ID is never made hoverable or editable.
                line.allowMouseOver = IIf(part.ID <> String.Empty, _allowMouseOver, False)
                line.allowEdit = IIf(part.ID <> String.Empty, _allowEdit, False)
                line.ID = part.ID
                Me.Add(line)
                line.SetValue(part.Margin, _py, part.Margin + part.Length, _py, part.Text)
            Else
                Dim line As New SellaVia.ViewGraphic.vp_Dimensional_Line(View)
                line.allowMouseOver = IIf(part.ID <> String.Empty, _allowMouseOver, False)
                line.allowEdit = IIf(part.ID <> String.Empty, _allowEdit, False)
                line.ID = part.ID
                Me.Add(line)
                line.SetValue(_px, part.Margin - part.Length, _px, part.Margin, part.Text)
            End If
        Next
        Me.setColorsAndBindings()
    End Sub

    ''' <summary>
    ''' Origin-relative layout: X parts run right from px+Margin, and Y parts lie below py-Margin.
    ''' With px=10, py=20, Margin 5 and Length 30, an X part spans (15,20)-(45,20) and a Y part
    ''' spans (10,-15)-(10,15).
    ''' </summary>
    Private Overloads Sub init(ByRef px As Double, ByRef py As Double, ByRef Parts As System.Collections.Generic.List(Of DimensionLinePart))
        '
        ' Linien der Abstandsketten zuweisen
        '
        For Each part In Parts
            Dim line As New SellaVia.ViewGraphic.vp_Dimensional_Line(Me.Viewport)
            line.allowMouseOver = IIf(part.ID <> String.Empty, _allowMouseOver, False)
            line.allowEdit = IIf(part.ID <> String.Empty, _allowEdit, False)
            line.ID = part.ID
            Me.Add(line)
            If part.XDirection Then
                line.SetValue(px + part.Margin, py, px + part.Margin + part.Length, py, part.Text)
            Else
                line.SetValue(px, py - part.Margin - part.Length, px, py - part.Margin, part.Text)
            End If
        Next
        Me.setColorsAndBindings()
    End Sub

    ''' <summary>
    ''' Setzt die Werte neu.
    ''' </summary>
    ''' <param name="pX">X-Koordinate</param>
    ''' <param name="pY">Y-Koordinate</param>
    ''' <param name="Parts">Liste der Teile</param>
    Public Sub setValues(ByRef pX As Double, ByRef pY As Double, ByRef Parts As System.Collections.Generic.List(Of DimensionLinePart), Optional ByVal allowMouseOver As Boolean = False, Optional ByVal allowEdit As Boolean = False)
        ' Clearing first makes repeated calls replace the lines instead of adding to them.
        Me.Clear()
        _px = pX
        _py = pY
        _allowMouseOver = allowMouseOver
        _allowEdit = allowEdit
        init(Parts)
    End Sub


    ''' <summary>
    ''' Setzt die Werte neu.
    ''' </summary>
    ''' <param name="pX">Übergebene X-Koordinate</param>
    ''' <param name="pY">Übergebene Y-Koordinate</param>
    ''' <param name="Parts">Liste der Teile</param>
    Public Sub setValues(ByRef pX As Double, ByRef pY As Double, ByRef Parts As System.Collections.Generic.List(Of DimensionLinePart), ByRef ignorePoints As Boolean)
        Me.Clear()
        _px = pX
        _py = pY
        ' ignorePoints picks the absolute layout; either way _px/_py are stored first, which the
        ' absolute layout reads. The hover and edit flags keep their previous values.
        If ignorePoints = True Then
            init(Parts)
        Else
            init(pX, pY, Parts)
        End If
    End Sub

    ''' <summary>
    ''' Setzt die Farben und Verknüpfung fest.
    ''' </summary>
    Protected Overloads Sub setColorsAndBindings()
        ' Bindings are dropped even when no controller is found, so lines from an earlier build
        ' stop following the controller.
        Me.m_bindings.Clear()
        Dim colorController = m_serviceProvider.GetService(Of ColorProxyController)
        If Not Object.ReferenceEquals(colorController, Nothing) Then
            setColorsAndBindings(colorController)
        End If
    End Sub

    Protected Overridable Overloads Sub setColorsAndBindings(ByVal colorController As ColorProxyController)
        GuardExtensions.ThrowIfNull(colorController, "colorController")

        For Each item In MyBase.Collection
            ' IsAssignableFrom also accepts subclasses of vp_Dimensional_Line. Other children are
            ' left untouched here, and an overriding class can colour them.
            If GetType(SellaVia.ViewGraphic.vp_Dimensional_Line).IsAssignableFrom(item.GetType) Then
                Dim dimension = DirectCast(item, SellaVia.ViewGraphic.vp_Dimensional_Line)
                dimension.LineColor = colorController.DimensionLineColor
                Me.m_bindings.AddOneWay(Function() colorController.DimensionLineColor, Function() dimension.LineColor, Nothing)
            End If
        Next

    End Sub

#End Region

End Class



''' <summary>
''' Complex Value to insert into one DimensionLine instance.
''' </summary>
Public Class DimensionLinePart
    ''' <summary>
    ''' Immutable description of one dimension: Margin and Length place the line along its axis in
    ''' either DimensionLines layout, and Text is its label. The default empty ID keeps the line
    ''' from being hoverable or editable.
    ''' </summary>
    Public Sub New(ByVal margin As Double, ByVal length As Double, ByVal text As String, ByVal xDirection As Boolean, Optional ByVal id As String = "")
        Me._margin = margin
        Me._length = length
        Me._text = text
        Me._xDirection = xDirection
        Me._id = id
    End Sub
    Private _margin As Double
    Public ReadOnly Property Margin As Double
        Get
            Return _margin
        End Get
    End Property
    Private _length As Double
    Public ReadOnly Property Length As Double
        Get
            Return _length
        End Get
    End Property
    Private _text As String
    Public ReadOnly Property Text As String
        Get
            Return _text
        End Get
    End Property
    Private _xDirection As Boolean
    ''' <summary>
    ''' If True, Dimension alongside X, else alongside Y coord.
    ''' </summary>
    Public ReadOnly Property XDirection As Boolean
        Get
            Return _xDirection
        End Get
    End Property

    Private _id As String
    Public ReadOnly Property ID As String
        Get
            Return _id
        End Get
    End Property
End Class
