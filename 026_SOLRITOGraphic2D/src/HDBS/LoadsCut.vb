' Draws the design loads and the shear-force paths on a cross-section cut. Nothing is drawn unless
' the shear reinforcement input type is InputVd. LoadsCut rebuilds its load views from the
' IPositionHDBS given to Init whenever Init, Modify or InitPrinting runs, using the same InitLoads
' path each time. Area loads are placed before line and point loads, because those arrows start
' from the top of the area-load block on the same side. ShearForceDistributionCut owns four
' shear-force path children, forwards Init and Modify to them, and shifts the two created with
' True down by a multiple of one path's maxHeight.
Imports System.Drawing
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

Namespace HDBS
Public Class LoadsCut
    Inherits AGraphicItemHDBS

    ''' <summary>
    ''' Set only by Init. InitLoads and ShearForceDistributionCut.Modify read it directly, so Init
    ''' must run before Modify or InitPrinting.
    ''' </summary>
    Dim _pos As IPositionHDBS = Nothing

#Region "PartViews"

    ''' <summary>
    ''' Area loads use vp_LineLoad views, while line and point loads use vp_PointLoad views. A field
    ''' stays Nothing while its load is not drawn.
    ''' </summary>
    Dim _areaLoadRight As vp_LineLoad
    Dim _areaLoadLeft As vp_LineLoad

    Dim _lineLoadRight As vp_PointLoad
    Dim _lineLoadLeft As vp_PointLoad

    Dim _pointLoadRight As vp_PointLoad
    Dim _pointLoadLeft As vp_PointLoad

    ''' <summary>
    ''' Shared scale written by SetHeightFactor at the start of each load group and read by
    ''' getHeight, so each load kind is scaled on its own.
    ''' </summary>
    Dim _heightFactor As Double = 1.0

#End Region

    ''' <summary>
    ''' Load values are read in these units, and the same numbers appear in the labels. Positions
    ''' and lengths are read in centimetres.
    ''' </summary>
    Protected ReadOnly _distributedLoadUnit As MeasurementUnit(Of SellaVia.Measurement.Distributedload) = SellaVia.Measurement.Distributedload.kN_m2
    Protected ReadOnly _lineLoadUnit As MeasurementUnit(Of SellaVia.Measurement.Lineload) = SellaVia.Measurement.Lineload.kN_m
    Protected ReadOnly _pointLoadUnit As MeasurementUnit(Of Pointload) = Pointload.kN
    Protected ReadOnly _linearUnit As MeasurementUnit(Of Linear) = Linear.cm

    ''' <summary>
    ''' Supplies the Name and Index pairs that build each label's variable names.
    ''' </summary>
    Dim _varNameService As IVarNameService = Nothing

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)
        MyBase.New(_Viewport, serviceContainer)

        _varNameService = serviceContainer.GetService(Of IVarNameService)()
    End Sub

    Public Overrides Sub InitPrinting(specification As String)
        InitLoads()
    End Sub

    Public Overrides Sub Modify(changedProperty As String)
        InitLoads()
    End Sub

    Public Overrides Sub Init(ByRef position As IPositionHDBS)
        _pos = position
        InitLoads()
    End Sub

    ''' <summary>
    ''' Clear sets all six view fields to Nothing first, so the reuse branches in ResetAreaLoad
    ''' always find Nothing and create new views.
    ''' </summary>
    Private Sub InitLoads()
        Clear()

        ' The order is required because ResetLineLoad and ResetPointLoad read _areaLoadRight and
        ' _areaLoadLeft.Bounds.Height as the base height for their arrows.
        If _pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd Then
            ResetAreaLoad()
            ResetLineLoad()
            ResetPointLoad()
        End If
    End Sub

    Public Overrides Sub Clear()
        MyBase.Clear()

        _areaLoadRight = Nothing
        _pointLoadRight = Nothing
        _lineLoadRight = Nothing

        _areaLoadLeft = Nothing
        _pointLoadLeft = Nothing
        _lineLoadLeft = Nothing
    End Sub

    ''' <summary>
    ''' Scales the load and clamps its magnitude to the range 1 to 15. With factor 1, a load of 0.4
    ''' gives 1 and 8 gives 8. With factor 0.5, a load of -40 gives 20, which is clipped to 15.
    ''' </summary>
    Private Function getHeight(wQ As Double) As Double
        Dim h As Double = Math.Abs(_heightFactor * wQ)
        If (h < 1) Then h = 1
        If (h > 15) Then h = 15
        Return h
    End Function

    ''' <summary>
    ''' Maps the larger of the two loads to height 15 whenever it exceeds 15. For left 10 and right
    ''' 30 the factor is 0.5, giving heights 5 and 15. The maximum is taken on signed values, so
    ''' large negative loads keep factor 1 and rely on getHeight's clamp.
    ''' </summary>
    Private Sub SetHeightFactor(loadLeft As Double, loadRight As Double)
        _heightFactor = 1
        If (Math.Max(loadLeft, loadRight) > 15) Then _heightFactor = 15 / Math.Max(loadLeft, loadRight)
    End Sub

    Private Sub ResetAreaLoad()
        Dim wQr As Double = _pos.Loads.Right.DistributedGdQd.Value(_distributedLoadUnit)
        Dim wQl As Double = _pos.Loads.Left.DistributedGdQd.Value(_distributedLoadUnit)
        SetHeightFactor(wQl, wQr)

        ' The left area load is drawn only for this support type. The type also changes where the
        ' right load starts.
        Dim continuousbeam As Boolean = _pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports)

        ' Right
        Dim textRight As String
        ' A zero load removes any existing view instead of drawing a zero-height block.
        If (wQr <> 0) Then
            textRight = $"{_varNameService.Items("HDBS.Loads.DistributedGd").Name}{_varNameService.Items("HDBS.Loads.DistributedGd").Index} + {_varNameService.Items("HDBS.Loads.DistributedQd").Name}{_varNameService.Items("HDBS.Loads.DistributedQd").Index} = {wQr} {_distributedLoadUnit.Symbol}"

            If (_areaLoadRight Is Nothing) Then
                _areaLoadRight = New vp_LineLoad(Me.Viewport)
                Me.Add(_areaLoadRight)
            End If
            Dim slabsLenLeft As Double
            Dim slabsCenterLen As Double
            Dim midSupportL As Double
            SlabHelper.GetSlabPartsLength(ServiceContainer, _pos, slabsLenLeft, slabsCenterLen, midSupportL)
            ' The start is 0 for a continuous beam and -midSupportL/2 otherwise. The third
            ' argument is slabsCenterLen+midSupportL/2 or slabsCenterLen+midSupportL, so start
            ' plus that value equals slabsCenterLen+midSupportL/2 in both cases. For midSupportL
            ' 20 and slabsCenterLen 300, this gives 0 with 310, or -10 with 320.
            _areaLoadRight.SetValue(IIf(continuousbeam, 0, -midSupportL / 2), 0, IIf(continuousbeam, slabsCenterLen + midSupportL / 2, slabsCenterLen + midSupportL), getHeight(wQr), 0.0, textRight, wQr, wQr)

            _areaLoadRight.Reset()
        Else
            If (Not _areaLoadRight Is Nothing) Then
                Me.Remove(_areaLoadRight)
                _areaLoadRight.Clear()
                _areaLoadRight = Nothing
            End If
        End If

        ' Left
        Dim textLeft As String
        ' Start plus third argument is 0 here. For slabsLenLeft 250 and midSupportL 20, the values
        ' are -260 and 260.
        If (wQl <> 0 And _pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports)) Then
            textLeft = $"{_varNameService.Items("HDBS.Loads.DistributedGd").Name}{_varNameService.Items("HDBS.Loads.DistributedGd").Index} + {_varNameService.Items("HDBS.Loads.DistributedQd").Name}{_varNameService.Items("HDBS.Loads.DistributedQd").Index} = {wQl} {_distributedLoadUnit.Symbol}"

            If (_areaLoadLeft Is Nothing) Then
                _areaLoadLeft = New vp_LineLoad(Me.Viewport)
                Me.Add(_areaLoadLeft)
            End If
            Dim slabsLenLeft As Double
            Dim slabsCenterLen As Double
            Dim midSupportL As Double
            SlabHelper.GetSlabPartsLength(ServiceContainer, _pos, slabsLenLeft, slabsCenterLen, midSupportL)
            _areaLoadLeft.SetValue(-slabsLenLeft - midSupportL / 2, 0, slabsLenLeft + midSupportL / 2, getHeight(wQl), 0.0, textLeft, wQl, wQl)

            _areaLoadLeft.Reset()
        Else
            If (Not _areaLoadLeft Is Nothing) Then
                Me.Remove(_areaLoadLeft)
                _areaLoadLeft.Clear()
                _areaLoadLeft = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike ResetAreaLoad, both old line-load views are always removed and only the applicable
    ''' ones are created again.
    ''' </summary>
    Private Sub ResetLineLoad()
        Dim qdr As Double = _pos.Loads.Right.LineGdQd.Value(_lineLoadUnit)
        Dim qdl As Double = _pos.Loads.Left.LineGdQd.Value(_lineLoadUnit)
        SetHeightFactor(qdl, qdr)


        ' Right
        If (Not _lineLoadRight Is Nothing) Then
            Me.Remove(_lineLoadRight)
            _lineLoadRight.Clear()
            _lineLoadRight = Nothing
        End If

        If (Not _lineLoadLeft Is Nothing) Then
            Me.Remove(_lineLoadLeft)
            _lineLoadLeft.Clear()
            _lineLoadLeft = Nothing
        End If

        Dim textRight As String
        ' The right side needs a non-zero load and LoadOption LineLoad. The left side also
        ' requires intermediate supports.
        If (qdr <> 0 And _pos.Loads.Right.LoadOption.Equals(ELoadOption.LineLoad)) Then

            textRight = $"{_varNameService.Items("HDBS.Loads.LineQd").Name}{_varNameService.Items("HDBS.Loads.LineQd").Index};{_varNameService.Items("HDBS.Loads.LineGd").Name}{_varNameService.Items("HDBS.Loads.LineGd").Index} = {qdr} {_lineLoadUnit.Symbol}"

            _lineLoadRight = New vp_PointLoad(Me.Viewport)
            Me.Add(_lineLoadRight)

            ' Places the arrow on top of the area-load drawing on the same side, or at 0 when no
            ' area load is shown.
            Dim heightCenter As Single = 0.0
            If (Not _areaLoadRight Is Nothing) Then
                heightCenter = _areaLoadRight.Bounds.Height
            End If

            ' The x position is half the support thickness T plus the distance LineA, measured
            ' from the support axis in cm. For T 30 and LineA 50 this is 65. The left side mirrors
            ' it to -65.
            _lineLoadRight.SetValue(_pos.Geometry.Support.T.Value(_linearUnit) / 2 + _pos.Loads.Right.LineA.Value(_linearUnit), heightCenter, getHeight(qdr), 90, textRight, qdr, qdr)

            ' Overrides the label orientation after SetValue and before Reset, so the text stays
            ' horizontal beside the 90-degree arrow.
            _lineLoadRight.Text.Angle = 0
            _lineLoadRight.Text.VerticalAlignment = StringAlignment.Near

            _lineLoadRight.Reset()
        End If

        ' Left
        Dim textLeft As String
        If (qdl <> 0 And _pos.Loads.Left.LoadOption.Equals(ELoadOption.LineLoad) And _pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports)) Then
            textLeft = $"{_varNameService.Items("HDBS.Loads.LineQd").Name}{_varNameService.Items("HDBS.Loads.LineQd").Index};{_varNameService.Items("HDBS.Loads.LineGd").Name}{_varNameService.Items("HDBS.Loads.LineGd").Index} = {qdl} {_lineLoadUnit.Symbol}"

            _lineLoadLeft = New vp_PointLoad(Me.Viewport)
            Me.Add(_lineLoadLeft)

            Dim heightCenter As Single = 0.0
            If (Not _areaLoadLeft Is Nothing) Then
                heightCenter = _areaLoadLeft.Bounds.Height
            End If

            ' Same offset as the right side but negative, which places the load left of the
            ' support axis.
            _lineLoadLeft.SetValue(-_pos.Geometry.Support.T.Value(_linearUnit) / 2 - _pos.Loads.Left.LineA.Value(_linearUnit), heightCenter, getHeight(qdl), 90, textLeft, qdl, qdl)

            _lineLoadLeft.Text.Angle = 0
            _lineLoadLeft.Text.VerticalAlignment = StringAlignment.Near

            _lineLoadLeft.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same remove-then-recreate pattern as ResetLineLoad, using point loads in kN and
    ''' the PointA distance. A side's LoadOption can equal only one of LineLoad or PointLoad, so
    ''' each side draws at most one of the two.
    ''' </summary>
    Private Sub ResetPointLoad()
        Dim qdr As Double = _pos.Loads.Right.PointGdQd.Value(_pointLoadUnit)
        Dim qdl As Double = _pos.Loads.Left.PointGdQd.Value(_pointLoadUnit)
        SetHeightFactor(qdl, qdr)

        ' Right
        If (Not _pointLoadRight Is Nothing) Then
            Me.Remove(_pointLoadRight)
            _pointLoadRight.Clear()
            _pointLoadRight = Nothing
        End If

        If (Not _pointLoadLeft Is Nothing) Then
            Me.Remove(_pointLoadLeft)
            _pointLoadLeft.Clear()
            _pointLoadLeft = Nothing
        End If

        Dim textRight As String
        ' The label is wrapped in parentheses, which differs from the line-load label format.
        If (qdr <> 0 And _pos.Loads.Right.LoadOption.Equals(ELoadOption.PointLoad)) Then
            textRight = $"({_varNameService.Items("HDBS.Loads.PointQd").Name}{_varNameService.Items("HDBS.Loads.PointQd").Index};{_varNameService.Items("HDBS.Loads.PointGd").Name}{_varNameService.Items("HDBS.Loads.PointGd").Index}) = {qdr} {_pointLoadUnit.Symbol}"

            _pointLoadRight = New vp_PointLoad(Me.Viewport)
            Me.Add(_pointLoadRight)

            Dim heightCenter As Single = 0.0
            If (Not _areaLoadRight Is Nothing) Then
                heightCenter = _areaLoadRight.Bounds.Height
            End If

            _pointLoadRight.SetValue(_pos.Geometry.Support.T.Value(_linearUnit) / 2 + _pos.Loads.Right.PointA.Value(_linearUnit), heightCenter, getHeight(qdr), 90, textRight, qdr, qdr)

            _pointLoadRight.Text.Angle = 0
            _pointLoadRight.Text.VerticalAlignment = StringAlignment.Near

            _pointLoadRight.Reset()
        End If

        ' Left
        Dim textLeft As String
        If (qdl <> 0 And _pos.Loads.Left.LoadOption.Equals(ELoadOption.PointLoad) And _pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports)) Then
            textLeft = $"({_varNameService.Items("HDBS.Loads.PointQd").Name}{_varNameService.Items("HDBS.Loads.PointQd").Index};{_varNameService.Items("HDBS.Loads.PointGd").Name}{_varNameService.Items("HDBS.Loads.PointGd").Index}) = {qdl} {_pointLoadUnit.Symbol}"

            _pointLoadLeft = New vp_PointLoad(Me.Viewport)
            Me.Add(_pointLoadLeft)

            Dim heightCenter As Single = 0.0
            If (Not _areaLoadLeft Is Nothing) Then
                heightCenter = _areaLoadLeft.Bounds.Height
            End If

            ' Uses the same negative mirroring as the left line load, with PointA in place of
            ' LineA.
            _pointLoadLeft.SetValue(-_pos.Geometry.Support.T.Value(_linearUnit) / 2 - _pos.Loads.Left.PointA.Value(_linearUnit), heightCenter, getHeight(qdl), 90, textLeft, qdl, qdl)

            _pointLoadLeft.Text.Angle = 0
            _pointLoadLeft.Text.VerticalAlignment = StringAlignment.Near

            _pointLoadLeft.Reset()
        End If
    End Sub
End Class

''' <summary>
''' Groups four shear-force path drawings and shows them only for the InputVd input type.
''' </summary>
Public Class ShearForceDistributionCut
    Inherits AGraphicItemHDBS

    Dim _pos As IPositionHDBS = Nothing

    Dim leftPath As ShearForcePathCut = Nothing
    Dim rightPath As ShearForcePathCut = Nothing
    Dim leftPath_m As ShearForcePathCut = Nothing
    Dim rightPath_m As ShearForcePathCut = Nothing

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)
        MyBase.New(_Viewport, serviceContainer)

        ' The paths are created once here and kept for the object's lifetime. The False or True
        ' argument separates the plain pair from the _m pair.
        leftPath = New ShearForcePathCutLeft(_Viewport, serviceContainer, False)
        rightPath = New ShearForcePathCutRight(_Viewport, serviceContainer, False)

        leftPath_m = New ShearForcePathCutLeft(_Viewport, serviceContainer, True)
        rightPath_m = New ShearForcePathCutRight(_Viewport, serviceContainer, True)
    End Sub

    Public Overrides Sub Init(ByRef position As IPositionHDBS)
        _pos = position
        Clear()

        ' Uses the same visibility condition as LoadsCut.InitLoads.
        Me.Visible = _pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd

        Me.Add(leftPath)
        ' Each path is added before it receives the position through Init.
        leftPath.Init(position)

        Me.Add(rightPath)
        rightPath.Init(position)

        Me.Add(leftPath_m)
        leftPath_m.Init(position)

        Me.Add(rightPath_m)
        rightPath_m.Init(position)

        ' Both _m paths are offset by leftPath_m.maxHeight, so they move by the same amount. A
        ' maxHeight of 10 moves each by -30 in y. This must follow Init so that maxHeight reflects
        ' the current position.
        leftPath_m.Move(0, -3 * leftPath_m.maxHeight)
        rightPath_m.Move(0, -3 * leftPath_m.maxHeight)
    End Sub

    ''' <summary>
    ''' Printing needs no preparation here, unlike LoadsCut, which rebuilds its loads.
    ''' </summary>
    Public Overrides Sub InitPrinting(specification As String)

    End Sub

    ''' <summary>
    ''' Only the input-type property changes visibility here. Every property name is still forwarded
    ''' to all four paths.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        Select Case changedProperty
            Case "Common.ShearReinforcementInputType"
                Me.Visible = _pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd
        End Select

        leftPath.Modify(changedProperty)
        rightPath.Modify(changedProperty)

        leftPath_m.Modify(changedProperty)
        rightPath_m.Modify(changedProperty)

        ' The offset is applied again after the paths update, using the maxHeight value as it
        ' stands after Modify.
        leftPath_m.Move(0, -3 * leftPath_m.maxHeight)
        rightPath_m.Move(0, -3 * leftPath_m.maxHeight)
    End Sub
End Class
End Namespace
