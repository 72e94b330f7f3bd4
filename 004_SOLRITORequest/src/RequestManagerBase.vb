' Applies the user's answer to a question raised during a calculation back onto an HDBPosition.
' RequestHandling picks a handler by the request's ID and casts the request either to a yes/no
' parameter request or to an options request. The handler then changes the slab reinforcement, the
' arrangement type, the loads, a slab dimension or the design code. Yes/no handlers change
' something only when the answer is Yes, and options handlers branch on the chosen option's ID and
' ignore any ID they do not list. Message-only IDs leave the position as it is, and any ID not
' listed throws.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SellaVia.Measurement

Public Class RequestManagerBase
    ''' <summary>
    ''' Every handler writes into this object, so it must be set before RequestHandling is called.
    ''' </summary>
    Protected Position As HDBPosition
    Protected ApplicationService As IApplicationService

    Public Sub New(ByVal pos As HDBPosition, ByVal applicationService As IApplicationService)
        Me.Position = pos
        Me.ApplicationService = applicationService
    End Sub

    ''' <summary>
    ''' Each ID selects one handler, and the request is cast to the interface that handler reads.
    ''' TryCast yields Nothing when the request does not implement it, and that Nothing is what the
    ''' handler receives.
    ''' </summary>
    Public Overridable Sub RequestHandling(ByVal request As IRequest)
        Select Case request.ID
            Case "DmCorrespondingDiameter"
                DmCorrespondingDiameter(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "RohGreaterEqualMinRoh"
                RohGreaterEqualMinRoh(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "VEdGreaterVRdmaxIncreaseRoh"
                VEdGreaterVRdmaxIncreaseRoh(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "LengthHDB2er3erGreaterN_x_dm"
                LengthHDB2er3erGreaterN_x_dm(TryCast(request, IParameterRequest(Of YesNoRequest)))
            ' Both ContinuousPerimeter IDs share one handler, so a Yes to either question makes
            ' the same change.
            Case "ContinuousPerimeterIsNotPossible"
                ContinuousPerimeterIsNotPossible_AND_Possible(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "ContinuousPerimeterIsPossible"
                ContinuousPerimeterIsNotPossible_AND_Possible(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "PointLoadSlabWidthNotEqualBPlusDm"
                PointLoadSlabWidthNotEqualBPlusDm(TryCast(request, IParameterRequest(Of YesNoRequest)))
            ' Each group of three IDs, differing only in the MinRoh, VEdGreaterVRdmax or
            ' MinRoh_NA9_3_1_1 suffix, goes to one handler. The handler looks only at the chosen
            ' option, so the question that raised it does not change the effect.
            Case "RhoXYOptionsRequestMinRoh", "RhoXYOptionsRequestVEdGreaterVRdmax", "RhoXYOptionsRequestMinRoh_NA9_3_1_1"
                RhoXYOptionsRequest(TryCast(request, IOptionsRequest))
            Case "RhoAsxAsyOptionsRequestMinRoh", "RhoAsxAsyOptionsRequestVEdGreaterVRdmax", "RhoAsxAsyOptionsRequestMinRoh_NA9_3_1_1"
                RhoAsxAsyOptionsRequest(TryCast(request, IOptionsRequest))
            Case "RhoNxNyOptionsRequestMinRoh", "RhoNxNyOptionsRequestVEdGreaterVRdmax", "RhoNxNyOptionsRequestMinRoh_NA9_3_1_1"
                RhoNxNyOptionsRequest(TryCast(request, IOptionsRequest))
            Case "RhoDxDyOptionsRequestMinRoh", "RhoDxDyOptionsRequestVEdGreaterVRdmax", "RhoDxDyOptionsRequestMinRoh_NA9_3_1_1"
                RhoDxDyOptionsRequest(TryCast(request, IOptionsRequest))
            Case "SwitchHDBZToHDB"
                SwitchHDBZToHDB(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "VEdGreaterVRdmaxSwitchToSteelShearHead"
                SwitchHDBToSteelShearHead(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "VEdGreaterVRdmaxSwitchToHDBZ"
                SwitchHDBToHDBZ(TryCast(request, IParameterRequest(Of YesNoRequest)))
            Case "CalculationOptionsDIN1045_1"
                CalculationOptionsDIN1045_1(TryCast(request, IOptionsRequest))
            ' These IDs have an empty Case body: they are accepted without touching the position
            ' and so do not reach Case Else. A new ID must be added here or to a handler case, or
            ' it will throw.
            Case "VEdGreaterVRdmaxError", "MoreCombinations", "AnchorHeightsCouldNotBeFabricated", "AnchorHeightTooSmallSpecialConstruction",
                 "AnchorDistanceInnerPerimeterTooLarge", "AnchorDistanceOuterPerimeterTooLarge", "lsGreaterMaxls", "RohGreaterMaxRoh",
                 "MaximumAllowableLocalConcretePressure", "OpeningAndSigma0", "BondProofLatticeGriderDistanceToSmall",
                 "BondProofLatticeGriderVEdGreaterVRdmax", "BondProofFailed", "LsAcritGreaterASingleFoundation",
                 "Sigma0LessThenVEd_Div_AFund", "Sigma0MoreThenVEd_Div_AFund140", "NotIsVEd_AA_OK", "DynamicStructuralReinforcement",
                 "maxSlabHeightisExceeded", "CurrentPerimeterShapeDoesNotMatchCurrentGeocase", "HDBZUaHasCollisions", "HDBZDistanceTooLarge",
                 "MinimumThicknessDIN1045_1", "HeightOfCompressionArea", "RissShearRail", "SelectionOfAnEuropilzIsNotPossible",
                 "VEdGreaterVRdmaxUseHDBShearrail", "SecuringAgainstTotalCollapse_VdresGreaterMaxVRdres", "SecuringAgainstTotalCollapse_kbetaIsNull"
            Case Else
                Throw New NotImplementedException(String.Format("{0} is not implemented!", request.ID))
        End Select
    End Sub

#Region "Yes No Requests"

    ''' <summary>
    ''' On Yes, switches reinforcement input to Ratio and writes min_roh_M into both directions. The
    ''' input option is set before RhoProvider is read, because the handler then casts the provider
    ''' to rhoSimple.
    ''' </summary>
    Private Sub RohGreaterEqualMinRoh(ByVal request As IParameterRequest(Of YesNoRequest))
        ' The parameter is read before the answer is checked, so the "min_roh_M" key is looked up
        ' even when the answer is No.
        Dim min_roh_M = request.Params("min_roh_M")
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
                Dim rhoXY As rhoSimple = TryCast(Position.Geometry.Slab.RhoProvider, rhoSimple)
                rhoXY.Rho = min_roh_M
                rhoXY.RhoY = min_roh_M
        End Select
    End Sub

    ''' <summary>
    ''' Same pattern as RohGreaterEqualMinRoh, but uses the "erf_roh" parameter, which is also
    ''' looked up before the answer is checked.
    ''' </summary>
    Private Sub VEdGreaterVRdmaxIncreaseRoh(ByVal request As IParameterRequest(Of YesNoRequest))
        Dim erfRoh = request.Params("erf_roh")
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
                Dim rhoXY As rhoSimple = TryCast(Position.Geometry.Slab.RhoProvider, rhoSimple)
                rhoXY.Rho = erfRoh
                rhoXY.RhoY = erfRoh
        End Select
    End Sub

    ''' <summary>
    ''' On Yes, sets the arrangement to HDBcomplete, the same change that SwitchHDBZToHDB makes.
    ''' </summary>
    Private Sub LengthHDB2er3erGreaterN_x_dm(ByVal request As IParameterRequest(Of YesNoRequest))
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Arrangement.Art = HDBArt.HDBcomplete
        End Select
    End Sub

    Private Sub ContinuousPerimeterIsNotPossible_AND_Possible(ByVal request As IParameterRequest(Of YesNoRequest))
        ' The factor is applied as a percent to both the static and the dynamic load, so a value
        ' of 10 sets both LoadIncreasePercent and dynLoadIncreasePercent to 10.
        Dim newLoad As Double = request.Params("LoadIncreaseFactor")
        Select Case request.Answer
            Case YesNoRequest.Yes
                ' The perimeter option is taken from the static load's calculation options, and
                ' its inner soil bearing is set to Auto.
                Position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption).InnerOptions = EInnerSoilBearing.Auto
                Position.Loads.StaticLoad.LoadIncreasePercent = newLoad
                Position.Loads.DynamicLoad.dynLoadIncreasePercent = newLoad
        End Select
    End Sub

    Private Sub PointLoadSlabWidthNotEqualBPlusDm(ByVal request As IParameterRequest(Of YesNoRequest))
        Select Case request.Answer
            Case YesNoRequest.Yes
                ' The "beff+dm" value is taken as millimetres and written to Beff on
                ' GeometryS.Slab.
                Position.GeometryS.Slab.Beff.Value(Linear.mm) = request.Params.Item("beff+dm")
        End Select
    End Sub

    ''' <summary>
    ''' Overridable so that derived managers can change how the suggested dm is applied; the base
    ''' version writes "approximate" as millimetres on Yes.
    ''' </summary>
    Protected Overridable Sub DmCorrespondingDiameter(ByVal request As IParameterRequest(Of YesNoRequest))
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Geometry.Slab.dm.Value(Linear.mm) = request.Params("approximate")
        End Select
    End Sub

#End Region

#Region "Options Requests"

    ''' <summary>
    ''' Shared by all four rho options handlers for the RhoXYOption answer. It reads "min_rho_M"
    ''' from the chosen option, not from the request, then sets the Ratio input and the same value
    ''' in both directions.
    ''' </summary>
    Protected Overridable Sub SetRhoXY(ByVal requestOption As IRequestOption)
        Dim min_rho_M = requestOption.Params("min_rho_M")
        Position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
        Dim rhoXY As rhoSimple = TryCast(Position.Geometry.Slab.RhoProvider, rhoSimple)
        rhoXY.Rho = min_rho_M
        rhoXY.RhoY = min_rho_M
    End Sub

    ''' <summary>
    ''' Only RhoXYOption and SwitchToHDBZ change the position; any other option ID leaves it as it
    ''' is.
    ''' </summary>
    Private Sub RhoXYOptionsRequest(ByVal request As IOptionsRequest)
        Select Case request.Answer.ID
            Case "RhoXYOption"
                SetRhoXY(request.Answer)
            Case "SwitchToHDBZ"
                Position.Arrangement.Art = HDBArt.HDBZ
        End Select
    End Sub

    Private Sub RhoAsxAsyOptionsRequest(ByVal request As IOptionsRequest)
        Select Case request.Answer.ID
            Case "RhoXYOption"
                SetRhoXY(request.Answer)
            ' Unlike SetRhoXY, this branch does not change the input option index, so RhoProvider
            ' must already be a reinfArea. Otherwise TryCast yields Nothing. The values are taken
            ' as square millimetres.
            Case "RhoAsxAsyOption"
                Dim asx = request.Answer.Params("asx")
                Dim asy = request.Answer.Params("asy")
                Dim asxasy As reinfArea = TryCast(Position.Geometry.Slab.RhoProvider, reinfArea)
                asxasy.asX(Surface.mm2) = asx
                asxasy.asY(Surface.mm2) = asy
            Case "SwitchToHDBZ"
                Position.Arrangement.Art = HDBArt.HDBZ
        End Select
    End Sub

    Private Sub RhoNxNyOptionsRequest(ByVal request As IOptionsRequest)
        Select Case request.Answer.ID
            Case "RhoXYOption"
                SetRhoXY(request.Answer)
            Case "RhoNxNyOption"
                Dim nx = request.Answer.Params("nx")
                Dim ny = request.Answer.Params("ny")
                Dim NxNy As BarCountAndDiameter = TryCast(Position.Geometry.Slab.RhoProvider, BarCountAndDiameter)
                ' CInt rounds to the nearest integer and sends halves to the even number, so 4.5
                ' becomes 4 and 5.5 becomes 6.
                NxNy.BarCountX = CInt(nx)
                NxNy.BarcountY = CInt(ny)
            ' The diameters go to the same BarCountAndDiameter provider as the bar counts, in
            ' millimetres, and the input option index is left unchanged.
            Case "RhoDsxDsyOption"
                Dim dsx = request.Answer.Params("dsx")
                Dim dsy = request.Answer.Params("dsy")
                Dim dsxdsy As BarCountAndDiameter = TryCast(Position.Geometry.Slab.RhoProvider, BarCountAndDiameter)
                dsxdsy.DiameterX(Linear.mm) = dsx
                dsxdsy.DiameterY(Linear.mm) = dsy
            Case "SwitchToHDBZ"
                Position.Arrangement.Art = HDBArt.HDBZ
        End Select
    End Sub

    Private Sub RhoDxDyOptionsRequest(ByVal request As IOptionsRequest)
        Select Case request.Answer.ID
            Case "RhoXYOption"
                SetRhoXY(request.Answer)
            Case "RhoDxDyOption"
                Dim sx = request.Answer.Params("sx")
                Dim sy = request.Answer.Params("sy")
                Dim sxsy As BarDistanceAndDiameter = TryCast(Position.Geometry.Slab.RhoProvider, BarDistanceAndDiameter)
                sxsy.BarDistanceX(Linear.mm) = sy
                sxsy.BarDistanceY(Linear.mm) = sx
            Case "RhoDsxDsyOption"
                Dim dsx = request.Answer.Params("dsx")
                Dim dsy = request.Answer.Params("dsy")
                ' Writes dsx and dsy as millimetre diameters on the BarDistanceAndDiameter
                ' provider, which must already be the active RhoProvider.
                Dim dxdy As BarDistanceAndDiameter = TryCast(Position.Geometry.Slab.RhoProvider, BarDistanceAndDiameter)
                dxdy.DiameterX(Linear.mm) = dsx
                dxdy.DiameterY(Linear.mm) = dsy
            Case "SwitchToHDBZ"
                Position.Arrangement.Art = HDBArt.HDBZ
        End Select
    End Sub

    ''' <summary>
    ''' The DIN 1045-1 options: the ratio options raise rho to the required ratio, the stud rail
    ''' option takes the position to HDB + DIN 1045-1. The kernel repeats the run after either.
    ''' </summary>
    Private Sub CalculationOptionsDIN1045_1(ByVal request As IOptionsRequest)
        Select Case request.Answer.ID
            ' Both ratio options read the same "erf_roh" value from the chosen option and write it
            ' into both directions after switching the input to Ratio.
            Case "max_rohDIN", "max_rohH525"
                Position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
                Dim rhoXY As rhoSimple = TryCast(Position.Geometry.Slab.RhoProvider, rhoSimple)
                rhoXY.Rho = request.Answer.Params("erf_roh")
                rhoXY.RhoY = request.Answer.Params("erf_roh")
            Case "HDBShearrail"
                ' The design code is stored as this literal string.
                Position.Common.DesignCode = "HDB + DIN 1045-1"
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Each of these three switches replaces only the arrangement type on Yes; a No answer leaves
    ''' the position unchanged.
    ''' </summary>
    Private Sub SwitchHDBZToHDB(ByVal request As IParameterRequest(Of YesNoRequest))
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Arrangement.Art = HDBArt.HDBcomplete
        End Select
    End Sub

    ''' <summary>
    ''' On Yes, moves the position from the stud rail arrangement to the DURA steel shear head type.
    ''' </summary>
    Private Sub SwitchHDBToSteelShearHead(ByVal request As IParameterRequest(Of YesNoRequest))
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Arrangement.Art = HDBArt.DURASteelShearHead
        End Select
    End Sub

    ''' <summary>
    ''' Does the same as the SwitchToHDBZ option in the rho options handlers, but as a yes/no
    ''' question.
    ''' </summary>
    Private Sub SwitchHDBToHDBZ(ByVal request As IParameterRequest(Of YesNoRequest))
        Select Case request.Answer
            Case YesNoRequest.Yes
                Position.Arrangement.Art = HDBArt.HDBZ
        End Select
    End Sub

End Class
