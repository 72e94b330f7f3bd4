' Transfers a position's input model (geometry, loads, arrangement, design code) into the
' calculation kernel. It writes first into the shared kernel parameter objects (SlabParameters,
' ColumnParameters, SupportVariant and others), then into the design code calculation held by the
' DesignCodeCalculation property. Assignment is the main path: SetPosition, the common base
' assignment through SetValues, one code-specific routine chosen by the calculation's runtime
' type, and finally the anchor diameter selection. The code-specific routines read kernel
' parameters that SetValues filled, and several overwrite what the base assignment wrote, so this
' order must be kept. ModelPropertyChanged answers model change notifications either with a full
' assignment or with a single-value patch through SetValue, and then refreshes the calculation.
Option Strict On

Imports SOLRITO.Project
Imports SOLRITO.Calculation.Kernel
Imports System.Text.RegularExpressions
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.Log
Imports ASFrame.Extensions


Partial Public Class InputAssignment
    Inherits InputAssignmentBase
    Implements IInputAssignment


    ''' <summary>
    ''' The calculation set through the property. It may be a method base itself, a variants wrapper
    ''' with a SelectedVariant, or a multiple-calculation wrapper with a BaseCalculation.
    ''' </summary>
    Private _DesignCodeCalculation As IDesignCodeCalculation
    ''' <summary>
    ''' Value view derived in the DesignCodeCalculation setter. It stays Nothing when the
    ''' calculation fits none of the three shapes, and SetValue then does nothing.
    ''' </summary>
    Private _DesignCodeValues As IDesignCodeValues
    Private m_designcodeservice As Contracts.IDesignCodeService

    ''' <summary>
    ''' Looked up on first access and cached. If the lookup returns Nothing, the field stays Nothing
    ''' and the lookup is repeated on the next access.
    ''' </summary>
    Private ReadOnly Property DesignCodeService() As Contracts.IDesignCodeService
        Get
            If m_designcodeservice Is Nothing Then m_designcodeservice = ApplicationServices.GetInstance().GetService(Of Contracts.IDesignCodeService)()
            Return m_designcodeservice
        End Get
    End Property

    Private ReadOnly Property DesignCode() As DesignCode
        Get
            ' Nothing when no design code service is available. ETAD_Assignment treats that case
            ' as "no switch to a steel shear head or HDBZ possible".
            If DesignCodeService Is Nothing Then Return Nothing Else Return DirectCast(DesignCodeService.Code, DesignCode)
        End Get
    End Property

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)

    End Sub

    ''' <summary>
    ''' Setting a calculation also resolves the value view that SetValue and ModelPropertyChanged
    ''' use.
    ''' </summary>
    Public Property DesignCodeCalculation As IDesignCodeCalculation Implements IInputAssignment.DesignCodeCalculation
        Get
            Return _DesignCodeCalculation
        End Get
        Set(value As IDesignCodeCalculation)
            _DesignCodeCalculation = value
            ' Reset first so that a calculation of none of the three shapes leaves no value view
            ' from the previous calculation behind.
            _DesignCodeValues = Nothing
            If TypeOf value Is IDesignCodeValues Then
                _DesignCodeValues = DirectCast(value, IDesignCodeValues)
            ElseIf TypeOf value Is IDesignCodeVariantsCalculation Then
                ' The selected variant is captured at set time. If the wrapper selects another
                ' variant later, the view keeps pointing at the old one until the property is set
                ' again.
                _DesignCodeValues = DirectCast(DirectCast(value, IDesignCodeVariantsCalculation).SelectedVariant, IDesignCodeValues)
            ElseIf TypeOf value Is IDesignCodeMultipleCalculation Then
                _DesignCodeValues = DirectCast(DirectCast(_DesignCodeCalculation, IDesignCodeMultipleCalculation).BaseCalculation, IDesignCodeValues)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Methode zur Durchführung der Datenzuweisung
    ''' </summary>
    Public Sub Assignment() Implements IInputAssignment.Assignment
        ' Nothing is assigned unless both a calculation and a position exist once SetPosition has
        ' run.
        SetPosition()
        If _DesignCodeCalculation Is Nothing Or m_Position Is Nothing Then Exit Sub

        ' The common base assignment must run before the code-specific routines. It fills the
        ' kernel parameter objects they read (norm, Qdyn, hm, mue) and the shared method-base
        ' values that some of them overwrite.
        DesignCodeCalculationBaseAssignment()

        ' The first matching branch wins. DIN1045_1 and SWE match by TypeOf, which includes
        ' derived types. The EC2 and ETA branches compare exact types, so a class derived from one
        ' of them falls through to the variants checks below.
        If TypeOf _DesignCodeCalculation Is DIN1045_1Calculation Then
            DIN1045_1Assignment()
        ElseIf _DesignCodeCalculation.GetType Is GetType(Ec2FraCalculation) Then
            EC2FRA_Assignment()
        ElseIf _DesignCodeCalculation.GetType Is GetType(Ec2SweCalculation) Then
            EC2SWE_Assignment()
        ElseIf _DesignCodeCalculation.GetType Is GetType(ETACalculation) OrElse
           _DesignCodeCalculation.GetType Is GetType(ETA.ETADCalculation) OrElse
           _DesignCodeCalculation.GetType Is GetType(ETAACalculation) Then
            ' Plain, German and Austrian ETA calculations share the ETA routine.
            ETAD_Assignment()
        ElseIf _DesignCodeCalculation.GetType Is GetType(ETANORCalculation) Then
            ' The Norwegian ETA routine runs the full ETA routine first and then adds its
            ' aggregate options.
            ETANOR_Assignment()
        ElseIf _DesignCodeCalculation.GetType Is GetType(ETASWECalculation) _
            OrElse _DesignCodeCalculation.GetType Is GetType(ETAFRCalculation) _
            OrElse _DesignCodeCalculation.GetType Is GetType(ETAITCalculation) _
            OrElse _DesignCodeCalculation.GetType Is GetType(ETANLCalculation) _
            OrElse _DesignCodeCalculation.GetType Is GetType(ETAPLCalculation) _
            OrElse _DesignCodeCalculation.GetType Is GetType(ETAESCalculation) Then

            ' National ETA variants also share the ETA routine. Inside it only the design code
            ' string "ETAD" changes the penetration depth and DIN4149 handling.
            ETAD_Assignment()
        ElseIf TypeOf _DesignCodeCalculation Is SWECalculation Then
            SWE_Assignment()
        ElseIf TypeOf _DesignCodeCalculation Is IDesignCodeVariantsCalculation _
            AndAlso TypeOf (DirectCast(_DesignCodeCalculation, IDesignCodeVariantsCalculation).SelectedVariant) Is SIA2622013Calculation Then

            ' Variants wrappers are dispatched by the type of their currently selected variant.
            ' These checks come after all direct types.
            SIA2622013_Assignment()
        ElseIf TypeOf _DesignCodeCalculation Is IDesignCodeVariantsCalculation _
          AndAlso TypeOf (DirectCast(_DesignCodeCalculation, IDesignCodeVariantsCalculation).SelectedVariant) Is ETANORCalculation Then

            ETANOR_Assignment()
        ElseIf TypeOf _DesignCodeCalculation Is IDesignCodeVariantsCalculation _
        AndAlso TypeOf (DirectCast(_DesignCodeCalculation, IDesignCodeVariantsCalculation).SelectedVariant) Is ETACalculation Then

            ' A variants wrapper whose selected variant is an ETACalculation gets the same ETA
            ' routine as the direct ETA types.
            ETAD_Assignment()
        ElseIf TypeOf _DesignCodeCalculation Is IDesignCodeVariantsCalculation Then
            ' A variants wrapper whose selected variant is an SIA 262 calculation gets
            ' SIA262_Assignment. A wrapper with any other selected variant gets no code-specific
            ' assignment.
            If TypeOf (DirectCast(_DesignCodeCalculation, IDesignCodeVariantsCalculation).SelectedVariant) Is HDB974.SIA262Calculation Then
                SIA262_Assignment()
            ElseIf TypeOf (DirectCast(_DesignCodeCalculation, IDesignCodeVariantsCalculation).SelectedVariant) Is HDB974.SIA262Calculation Then
                SIA262_HDB974_Assignment()
            End If
        End If


        ' Runs on every path, after the code-specific routine, because it reads WithHDB and HDBArt
        ' as those routines left them.
        Set_select_ds_Assignment()
    End Sub

    ''' <summary>
    ''' A refresh repeats the complete assignment rather than patching single values.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        Me.Assignment()
    End Sub

    ''' <summary>
    ''' Setzt den Norm Typ
    ''' </summary>
    Private Sub SetDesignCode()
        ' The text must match the design code string exactly. An unknown code leaves norm at its
        ' previous value. All ETA national variants share eNorm.ETA, and ETAD_Assignment tells
        ' them apart by the DesignCode string.
        Select Case m_Position.Common.DesignCode
            Case "PL" : SlabParameters.norm = eNorm.PL_2005
            Case "HDB + DIN 1045-1" : SlabParameters.norm = eNorm.ZUL_DIN1045_1
            Case "DIN 1045-1" : SlabParameters.norm = eNorm.DIN_1045_1
            Case "EC2FRA" : SlabParameters.norm = eNorm.EC2_FRA
            Case "EC2D" : SlabParameters.norm = eNorm.EC2_GER
            Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES" : SlabParameters.norm = eNorm.ETA
            Case "EC2ITA" : SlabParameters.norm = eNorm.EC2_ITA
            Case "EC2A" : SlabParameters.norm = eNorm.EC2_A
            Case "EC2SWE" : SlabParameters.norm = eNorm.EC2_SWE
            Case "HUN" : SlabParameters.norm = eNorm.ZUL_HUNG2006
            Case "CZ" : SlabParameters.norm = eNorm.CZ_ZUL
            Case "ESP" : SlabParameters.norm = eNorm.DAU_ZUL
            Case "BS" : SlabParameters.norm = eNorm.BS_ZUL
            Case "ÖNorm97" : SlabParameters.norm = eNorm.ÖNORM_ZUL
            Case "SIA 262 03" : SlabParameters.norm = eNorm.SIA_262_ZUL
            Case "SIA 262" : SlabParameters.norm = eNorm.SIA_262
            Case "SWE" : SlabParameters.norm = eNorm.SWE_ZUL
            Case "SIA 262:2013 03" : SlabParameters.norm = eNorm.SIA_262_2013_03
            Case "SIA 262:2013" : SlabParameters.norm = eNorm.SIA_262_2013
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the kernel opening collection from the model. Clearing it first means openings
    ''' removed from the model do not persist. Entries are keyed by their zero-based index as text
    ''' ("0", "1", ...), sizes are converted to cm, and the model centre xs/ys become xM/yM.
    ''' </summary>
    Private Sub SetOpenings()
        Öffnungen.Clear()
        For i As Integer = 0 To m_Position.Geometry.OpeningsList.Count - 1
            Dim m_Öffnung As Opening = m_Position.Geometry.OpeningsList(i)
            Dim als_Öffnung As clsSOLRITO_Öffnung = Öffnungen.add(i.ToString)
            als_Öffnung.dx = m_Öffnung.dx(Linear.cm)
            als_Öffnung.dy = m_Öffnung.dy(Linear.cm)
            als_Öffnung.xM = m_Öffnung.xs(Linear.cm)
            als_Öffnung.yM = m_Öffnung.ys(Linear.cm)
        Next


    End Sub
    ''' <summary>
    ''' Fills the kernel parameter objects in cm, kN and N/mm² from the position. The norm and
    ''' openings are set first. ColumnParameters gets its unit-case overrides before SupportVariant
    ''' copies from it, so the copy must stay below those overrides.
    ''' </summary>
    Private Sub SetValues()

        SetDesignCode()

        SetOpenings()

        ' Encodes the unit case as text, e.g. UnitCase 9 gives "fall9".
        ' DesignCodeCalculationBaseAssignment later parses the number back out of this string.
        ColumnParameters.Fall = String.Format("fall{0}", m_Position.Common.UnitCase)
        SlabParameters.d0 = m_Position.Geometry.Slab.h.Value(Linear.cm)
        SlabParameters.hm = m_Position.Geometry.Slab.dm.Value(Linear.cm)
        ColumnParameters.d = m_Position.Geometry.Column.a(Linear.cm)
        ' Unit cases 5, 6 and 7 force the column dimension b to 0, whatever the model holds.
        Select Case m_Position.Common.UnitCase
            Case 5, 6, 7
                ColumnParameters.b = 0
            Case Else
                ColumnParameters.b = m_Position.Geometry.Column.b(Linear.cm)
        End Select
        ColumnParameters.rx = m_Position.Geometry.Column.c(Linear.cm)
        ColumnParameters.ry = m_Position.Geometry.Column.e(Linear.cm)
        ' Unit cases 8 and 9 force both offsets rx and ry to 0.
        Select Case m_Position.Common.UnitCase
            Case 8, 9
                ColumnParameters.rx = 0.0#
                ColumnParameters.ry = 0.0#
        End Select
        ColumnParameters.Q = m_Position.Loads.StaticLoad.VEd(Pointload.kN)
        ColumnParameters.Qdyn = m_Position.Loads.DynamicLoad.VEdMax(Pointload.kN)
        ColumnParameters.QdynMin = m_Position.Loads.DynamicLoad.VEdMin(Pointload.kN)
        ColumnParameters.BetaDyn = m_Position.Loads.DynamicLoad.dynLoadIncreasePercent
        ' The dynamic-load basis is always ZUL here. DIN, ETA and SIA 2013 pass it on as BasisDyn.
        QdynData.basis = Contracts.EnumDictionary.QdynBasis.ZUL 'Basis
        ColumnParameters.LEF = m_Position.Loads.StaticLoad.LoadIncreasePercent

        With SupportVariant
            .Fall = ColumnParameters.Fall
            ' Quadrant is not assigned in this routine. SupportVariant receives whatever
            ' ColumnParameters already holds.
            .Quadrant = ColumnParameters.Quadrant
            .b = ColumnParameters.b
            .d = ColumnParameters.d
            .rx = ColumnParameters.rx
            .ry = ColumnParameters.ry
        End With

        SetPerimeterOptions()

        ' mue comes from GetRoh and mue_y from GetRohY. The SIA routines later overwrite mue with
        ' GetRohX for their own roh_x.
        SlabParameters.mue = m_Position.Geometry.Slab.RhoProvider.GetRoh()
        SlabParameters.mue_y = m_Position.Geometry.Slab.RhoProvider.GetRohY()
        SlabParameters.co = m_Position.Geometry.Slab.Co.Value(Linear.cm)
        SlabParameters.cu = m_Position.Geometry.Slab.Cu.Value(Linear.cm)
        SlabParameters.beton = m_Position.Geometry.Slab.Concrete

        ' Sigma0 goes to exactly one target. For a bottom plate or single foundation it becomes
        ' soil pressure and LiveLoad is 0. For any other slab type it becomes LiveLoad and soil
        ' pressure is 0. E.g. a cast-in-situ slab with Sigma0 = 5 N/mm² gives bodenpressung 0 and
        ' LiveLoad 5.
        Select Case m_Position.Geometry.Slab.SlabType
            Case SlabTyp.BottomPlate, SlabTyp.SingleFoundation
                SlabParameters.bodenpressung = m_Position.Loads.StaticLoad.Sigma0(Distributedload.N_mm2)
                SlabParameters.LiveLoad = 0
            Case Else
                SlabParameters.bodenpressung = 0
                SlabParameters.LiveLoad = m_Position.Loads.StaticLoad.Sigma0(Distributedload.N_mm2)
        End Select

        ' Builds a four-character edge code in the order left, right, up, down, with "X" for an
        ' edge and "-" for none. A column on the left and bottom edges gives "X--X".
        SlabParameters.Rand = IIf(m_Position.Geometry.Column.IsEdgeLeft, "X", "-").ToString
        SlabParameters.Rand &= IIf(m_Position.Geometry.Column.IsEdgeRight, "X", "-").ToString
        SlabParameters.Rand &= IIf(m_Position.Geometry.Column.IsEdgeUp, "X", "-").ToString
        SlabParameters.Rand &= IIf(m_Position.Geometry.Column.IsEdgeDown, "X", "-").ToString

        ' Maps the unit case to an arrangement group letter. Cases 2, 3 and 9 share "D", and cases
        ' 4 and 8 share "F". Case 11 throws, which aborts the whole Assignment. Unit cases outside
        ' 1 to 11 leave the previous letter in place.
        Select Case m_Position.Common.UnitCase
            Case 1
                Bemess.Anordnungsgruppe = "A"
            Case 2
                Bemess.Anordnungsgruppe = "D"
            Case 3
                Bemess.Anordnungsgruppe = "D"
            Case 4
                Bemess.Anordnungsgruppe = "F"
            Case 5
                Bemess.Anordnungsgruppe = "C"
            Case 6
                Bemess.Anordnungsgruppe = "E"
            Case 7
                Bemess.Anordnungsgruppe = "G"
            Case 8
                Bemess.Anordnungsgruppe = "F"
            Case 9
                Bemess.Anordnungsgruppe = "D"
            Case 10
                Bemess.Anordnungsgruppe = "O"
            Case 11
                Throw New NotImplementedException("Fall 11")
        End Select

        ' The UIMock from the kernel service carries the arrangement for the element count
        ' calculation.
        Dim _UIMock As UIMock = CalculationKernelService.GetService(Of UIMock)(GetType(UIMock))
        ' A special arrangement overrides the group letter with "Sonder" and passes the manual
        ' element count.
        If m_Position.Arrangement.Combinations.IsSpecialArrangement Then
            Bemess.Anordnungsgruppe = "Sonder"
            _UIMock.ManualElenemtCount = m_Position.Arrangement.Combinations.ElementCount
            _UIMock.Combination = "Sonder"
        Else
            _UIMock.Combination = m_Position.Arrangement.Combinations.ElementsArrangement
            ' Outside a special arrangement, the manual element count is 0 and the combination
            ' text on UIMock ends up empty.
            _UIMock.ManualElenemtCount = 0
            _UIMock.Combination = ""
        End If

    End Sub

    ''' <summary>
    ''' Patches a single changed model property without a full assignment. Each case writes the
    ''' kernel parameter in cm or kN and the calculation's value view in mm or N, e.g. Slab.h = 25
    ''' cm gives d0 = 25 and h = 250. Property names without a case here, such as Slab.DmY or
    ''' Column.PenetrationDepth, change nothing.
    ''' </summary>
    Private Sub SetValue(propertyName As String)
        If _DesignCodeValues Is Nothing = False Then
            Select Case propertyName
                Case "Common.UnitCase"
                    ColumnParameters.Fall = String.Format("fall{0}", m_Position.Common.UnitCase)
                    _DesignCodeValues.UnitCase = m_Position.Common.UnitCase
                Case "Slab.h"
                    SlabParameters.d0 = m_Position.Geometry.Slab.h.Value(Linear.cm)
                    _DesignCodeValues.h = m_Position.Geometry.Slab.h.Value(Linear.mm)
                Case "Slab.dm"
                    SlabParameters.hm = m_Position.Geometry.Slab.dm.Value(Linear.cm)
                    _DesignCodeValues.dm = m_Position.Geometry.Slab.dm.Value(Linear.mm)
                Case "Column.a"
                    ColumnParameters.d = m_Position.Geometry.Column.a(Linear.cm)
                    _DesignCodeValues.a = m_Position.Geometry.Column.a(Linear.mm)
                Case "Column.b"
                    ColumnParameters.b = m_Position.Geometry.Column.b(Linear.cm)
                    _DesignCodeValues.b = m_Position.Geometry.Column.b(Linear.mm)
                Case "Column.c"
                    ColumnParameters.rx = m_Position.Geometry.Column.c(Linear.cm)
                    _DesignCodeValues.c = m_Position.Geometry.Column.c(Linear.mm)
                Case "Column.c_Angle"
                    ' The angles have no kernel parameter field and go only to the calculation.
                    _DesignCodeValues.c_Angle = m_Position.Geometry.Column.c_Angle(Degree.DEG)
                Case "Column.e"
                    ColumnParameters.ry = m_Position.Geometry.Column.e(Linear.cm)
                    _DesignCodeValues.e = m_Position.Geometry.Column.e(Linear.mm)
                Case "Column.e_Angle"
                    _DesignCodeValues.e_Angle = m_Position.Geometry.Column.e_Angle(Degree.DEG)
                Case "StaticLoad.VEd"
                    ColumnParameters.Q = m_Position.Loads.StaticLoad.VEd(Pointload.kN)
                    ' The same load goes to the kernel in kN and to the calculation in N, e.g. 350
                    ' kN becomes 350000 N.
                    _DesignCodeValues.VEd = m_Position.Loads.StaticLoad.VEd(Pointload.N)
                ' Any single edge flag rebuilds all four characters of the edge code. The
                ' calculation's value view is not touched for edges.
                Case "Column.IsEdgeLeft", "Column.IsEdgeRight", "Column.IsEdgeUp", "Column.IsEdgeDown"
                    SlabParameters.Rand = IIf(m_Position.Geometry.Column.IsEdgeLeft, "X", "-").ToString
                    SlabParameters.Rand &= IIf(m_Position.Geometry.Column.IsEdgeRight, "X", "-").ToString
                    SlabParameters.Rand &= IIf(m_Position.Geometry.Column.IsEdgeUp, "X", "-").ToString
                    SlabParameters.Rand &= IIf(m_Position.Geometry.Column.IsEdgeDown, "X", "-").ToString
                Case "Slab.SlabType"
                    ' The slab type is written to the method base only. The split of Sigma0 into
                    ' soil pressure and live load made in SetValues is not redone here.
                    Dim dCmeth As DesignCodeMethodBase = GetDesignCodeMethodBase()
                    Select Case (m_Position.Geometry.Slab.SlabType)
                        Case Contracts.EnumDictionary.SlabTyp.CastInSituSlab
                            dCmeth.SlabTyp = eSlabTyp.CastInSituSlab
                        Case Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab
                            dCmeth.SlabTyp = eSlabTyp.PrefabricatedSlab
                        Case Contracts.EnumDictionary.SlabTyp.BottomPlate
                            dCmeth.SlabTyp = eSlabTyp.BottomPlate
                        Case Contracts.EnumDictionary.SlabTyp.SingleFoundation
                            dCmeth.SlabTyp = eSlabTyp.SingleFoundation
                    End Select
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Unwraps the calculation in the same order as the DesignCodeCalculation setter and returns
    ''' Nothing for any other shape. DirectCast throws InvalidCastException if the unwrapped
    ''' calculation is not a DesignCodeMethodBase.
    ''' </summary>
    Private Function GetDesignCodeMethodBase() As DesignCodeMethodBase
        If TypeOf Me._DesignCodeCalculation Is DesignCodeMethodBase Then
            Return DirectCast(Me._DesignCodeCalculation, DesignCodeMethodBase)
        ElseIf TypeOf Me._DesignCodeCalculation Is IDesignCodeVariantsCalculation Then
            Return DirectCast(DirectCast(Me._DesignCodeCalculation, IDesignCodeVariantsCalculation).SelectedVariant, DesignCodeMethodBase)
        ElseIf TypeOf Me._DesignCodeCalculation Is IDesignCodeMultipleCalculation Then
            Return DirectCast(DirectCast(Me._DesignCodeCalculation, IDesignCodeMultipleCalculation).BaseCalculation, DesignCodeMethodBase)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes the values common to all design codes into the method base. It first refills the
    ''' kernel parameters through SetValues, then converts cm to mm (times 10) and scales loads by
    ''' 1000. E.g. a slab of 24 cm becomes h = 240.
    ''' </summary>
    Private Sub DesignCodeCalculationBaseAssignment()

        Dim _DCB As DesignCodeMethodBase = GetDesignCodeMethodBase()

        Öffnungen.Clear()

        SetValues()

        With _DCB
            ' Clear runs before any value is written, so nothing written below is undone by it.
            .Clear()

            ' Takes the text from the fifth character of the Fall string: "fall10" gives "10",
            ' then 10. CByte throws on text that is not a number from 0 to 255.
            .UnitCase = CInt(CByte(Mid(ColumnParameters.Fall, 5)))
            .h = SlabParameters.d0 * 10
            .dm = SlabParameters.hm * 10
            .a = ColumnParameters.d * 10
            .b = ColumnParameters.b * 10
            .c = ColumnParameters.rx * 10
            .e = ColumnParameters.ry * 10
            ' The load comes from ColumnParameters.Vt, not from the Q that SetValues wrote, and is
            ' scaled by 1000.
            .VEd = ColumnParameters.Vt * 1000
            .beta = ColumnParameters.LEF
            ' LoadIncreaseFactors.InputCalculation is read here, but the SIA assignments write it
            ' afterwards. On SIA paths beta_From holds the value SetPerimeterOptions set, while
            ' ke_From gets the SIA one.
            .beta_From = LoadIncreaseFactors.InputCalculation
            .Abmin_ua = LoadIncreaseFactors.Abmin_ua
            ' roh_crit always takes mue. roh takes mue_y only when WithImputRoh_a is set, and that
            ' flag is read from the calculation, not assigned in this routine.
            .roh_crit = SlabParameters.mue
            If .WithImputRoh_a Then
                .roh = SlabParameters.mue_y
            Else
                .roh = SlabParameters.mue
            End If
            .RhoProvider = m_Position.Geometry.Slab.RhoProvider

            .co = SlabParameters.co * 10
            .cu = SlabParameters.cu * 10
            .Beton = SlabParameters.beton
            .SIGMA_0 = SlabParameters.bodenpressung
            ' The kernel knows the element kinds under the same names; a kind it does not know
            ' leaves its value as it is.
            Dim art As eHDBArt
            If [Enum].TryParse(m_Position.Arrangement.Art.ToString(), art) Then .HDBArt = art
            .Combination = m_Position.Arrangement.Combinations.ElementsArrangement
            .IsSpecialArrangement = m_Position.Arrangement.Combinations.IsSpecialArrangement
            .IsSafeArrangement = m_Position.Arrangement.IsSafeArrangement
            ' True when the combination text contains a word character, optional spaces and then
            ' digits. "A 12" and "B3" match, and so does "12", because \w also matches a digit. A
            ' text without digits does not match.
            .IsSpecificationOfArrangement = Regex.IsMatch(.Combination, "\w *\d+")


            Select Case m_Position.Geometry.Slab.SlabType
                Case Contracts.EnumDictionary.SlabTyp.CastInSituSlab
                    .SlabTyp = eSlabTyp.CastInSituSlab
                Case Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab
                    .SlabTyp = eSlabTyp.PrefabricatedSlab
                Case Contracts.EnumDictionary.SlabTyp.BottomPlate
                    .SlabTyp = eSlabTyp.BottomPlate
                Case Contracts.EnumDictionary.SlabTyp.SingleFoundation
                    .SlabTyp = eSlabTyp.SingleFoundation
            End Select

            ' Bar diameters are known only for the two bar-based reinforcement providers and are
            ' passed in mm. Any other provider gets -1 in both directions.
            If TypeOf (m_Position.Geometry.Slab.RhoProvider) Is BarCountAndDiameter Then
                Dim bd As BarCountAndDiameter = CType(m_Position.Geometry.Slab.RhoProvider, BarCountAndDiameter)
                .DiameterX = bd.DiameterX(Linear.mm)
                .DiameterY = bd.DiameterY(Linear.mm)
            ElseIf TypeOf (m_Position.Geometry.Slab.RhoProvider) Is BarDistanceAndDiameter Then
                Dim bd As BarDistanceAndDiameter = CType(m_Position.Geometry.Slab.RhoProvider, BarDistanceAndDiameter)
                .DiameterX = bd.DiameterX(Linear.mm)
                .DiameterY = bd.DiameterY(Linear.mm)
            Else
                .DiameterX = -1
                .DiameterY = -1
            End If

            ' Unit case 9 counts as twisted when the kernel reports a left or right edge through
            ' Rand_Links or Rand_Rechts. The up and down edges do not count.
            If (.UnitCase = 9 And (SlabParameters.Rand_Links Or SlabParameters.Rand_Rechts)) Then
                .Fall9Twisted = True
            Else
                .Fall9Twisted = False
            End If

            ' Takes the letter SetValues chose, including "Sonder" for special arrangements.
            .Anordnungsgruppe = Bemess.Anordnungsgruppe
        End With
    End Sub

    ''' <summary>
    ''' Chooses the admissible anchor diameters and then has the kernel compute the element count.
    ''' Only calculations with WithHDB set, or any of the SIA calculation types, take this path. The
    ''' eight flags of Set_select_ds stand, in order, for the choices "10", "12", "14", "16", "18",
    ''' "20", "24" and "25".
    ''' </summary>
    Private Sub Set_select_ds_Assignment()
        Dim _DCB As DesignCodeMethodBase = GetDesignCodeMethodBase()
        ' The SIA calculation types are included whatever their WithHDB value is.
        Dim HDBandETA As Boolean = _DCB.WithHDB Or TypeOf _DCB Is HDB974.SIA262Calculation Or TypeOf _DCB Is HDB974.SIA262Calculation Or TypeOf _DCB Is SIA2622013Calculation

        With _DCB

            If HDBandETA Then
                ' A numeric anchor choice such as "16" is passed as 16. Any non-numeric choice is
                ' passed as 0.
                If IsNumeric(m_Position.Arrangement.AnchorChoice) Then
                    AnchorSettings.AnchorSpecification(CInt(m_Position.Arrangement.AnchorChoice))
                Else
                    AnchorSettings.AnchorSpecification(0)
                End If

                ' A listed diameter selects exactly its own flag and marks the diameter as
                ' user-specified.
                Select Case m_Position.Arrangement.AnchorChoice
                    Case "10"
                        .Set_select_ds(True, False, False, False, False, False, False, False)
                        .IsSpecificationOfDiameter = True
                    Case "12"
                        .Set_select_ds(False, True, False, False, False, False, False, False)
                        .IsSpecificationOfDiameter = True
                    Case "14"
                        .Set_select_ds(False, False, True, False, False, False, False, False)
                        .IsSpecificationOfDiameter = True
                    Case "16"
                        .Set_select_ds(False, False, False, True, False, False, False, False)
                        .IsSpecificationOfDiameter = True
                    Case "18"
                        .Set_select_ds(False, False, False, False, True, False, False, False)
                        .IsSpecificationOfDiameter = True
                    Case "20"
                        .Set_select_ds(False, False, False, False, False, True, False, False)
                        .IsSpecificationOfDiameter = True
                    Case "24"
                        .Set_select_ds(False, False, False, False, False, False, True, False)
                        .IsSpecificationOfDiameter = True
                    Case "25"
                        .Set_select_ds(False, False, False, False, False, False, False, True)
                        .IsSpecificationOfDiameter = True
                    ' With no fixed diameter, the set depends on the element type. Art03_Big
                    ' allows 14, 18, 20 and 24. Every other type allows 10 to 20, plus 25 unless
                    ' it is Art03_Little.
                    Case Else
                        If .HDBArt = eHDBArt.Art03_Big Then
                            .Set_select_ds(False, False, True, False, True, True, True, False)
                        Else
                            .Set_select_ds(True, True, True, True, True, True, False, Not (.HDBArt = eHDBArt.Art03_Little))
                        End If

                        .IsSpecificationOfDiameter = False
                End Select
                ' Runs only after the diameter flags are set, because they belong to the selection
                ' it works with.
                Bemess.Bem_Anzahl_Elemente()
            End If
        End With
    End Sub

    ''' <summary>
    ''' DIN 1045-1 settings. HDB mode and the DIN4149 load flag apply only when the norm came from
    ''' the design code string "HDB + DIN 1045-1".
    ''' </summary>
    Private Sub DIN1045_1Assignment()

        With DirectCast(_DesignCodeCalculation, DIN1045_1Calculation)
            If SlabParameters.norm = eNorm.ZUL_DIN1045_1 Then
                .WithHDB = True
            Else
                .WithHDB = False
            End If

            ' Dynamic loads only apply to slabs other than prefabricated slabs. They are converted
            ' from kN to N.
            If m_Position.Geometry.Slab.SlabType <> Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab Then
                .VEddynMax = ColumnParameters.Qdyn * 1000
                .VEddynMin = ColumnParameters.QdynMin * 1000
            Else
                .VEddynMax = 0
                .VEddynMin = 0
            End If

            .BetaDyn = ColumnParameters.BetaDyn
            .BasisDyn = QdynData.basis

            .LiveLoad = SlabParameters.LiveLoad

            If SlabParameters.norm = eNorm.ZUL_DIN1045_1 Then
                .DIN4149 = m_Position.Loads.StaticLoad.IsLoadDin4149
            Else
                .DIN4149 = False
            End If

            ' The bond proof follows the lattice beam setting of the position.
            .BondProof = m_Position.LatticeBeam

        End With

    End Sub


    ''' <summary>
    ''' Shared by EC2 France, EC2 Sweden and every ETA routine, so any change here reaches all of
    ''' them. HDB mode is always on. Slab spans are passed in mm.
    ''' </summary>
    Private Sub EC2FRA_Assignment()
        Dim EC2FRABase As Ec2FraCalculation = DirectCast(GetDesignCodeMethodBase(), Ec2FraCalculation)

        With EC2FRABase
            .WithHDB = True
            .BondProof = m_Position.LatticeBeam
            .SurfaceRoughness = m_Position.Pririra.SurfaceRoughness
            .lx = m_Position.Geometry.Slab.LX(Linear.mm)
            .ly = m_Position.Geometry.Slab.LY(Linear.mm)
            ' Only the design code string "EC2SWE" passes a penetration depth. ETAD_Assignment
            ' overwrites this value after calling this routine.
            If m_Position.Common.DesignCode = "EC2SWE" Then
                .hA_PenetrationDepth = m_Position.Geometry.Column.PenetrationDepth(Linear.mm)
            Else
                .hA_PenetrationDepth = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs the EC2 France assignment first and then sets the Swedish safety class.
    ''' </summary>
    Private Sub EC2SWE_Assignment()
        EC2FRA_Assignment()

        Dim _calc As Ec2SweCalculation = CType(_DesignCodeCalculation, Ec2SweCalculation)
        Dim _option As EC2SWECalcOption = m_Position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of EC2SWECalcOption)()
        ' Without an EC2SWE calculation option the safety class defaults to 3.
        If Not _option Is Nothing Then
            _calc.SafetyClass = _option.SafetyClass
        Else
            _calc.SafetyClass = 3
        End If

    End Sub

    ''' <summary>
    ''' Swedish settings. Moments go in Nmm, and Sigma0 is set even for slab types where the base
    ''' assignment wrote 0 soil pressure.
    ''' </summary>
    Private Sub SWE_Assignment()
        With DirectCast(_DesignCodeCalculation, SWECalculation)
            .WithHDB = True
            .Mx = m_Position.Loads.StaticLoad.Mx(PointMoment.Nmm)
            .My = m_Position.Loads.StaticLoad.M_Y(PointMoment.Nmm)
            .SIGMA_0 = m_Position.Loads.StaticLoad.Sigma0(Distributedload.N_mm2)
            Dim _matOptions As SWEMaterialOptions = m_Position.Geometry.Slab.MaterialOptions.GetMaterialOption(Of SWEMaterialOptions)()
            ' Without SWE material options the safety class defaults to 3.
            If Not _matOptions Is Nothing Then
                .SafetyClass = _matOptions.SafetyClass
            Else
                .SafetyClass = 3
            End If
        End With


    End Sub

    ''' <summary>
    ''' SIA 262 settings. HDB mode only for the design code "SIA 262 03". Effective depths come in
    ''' cm and are passed in mm, e.g. dm_y = 21 cm gives 210.
    ''' </summary>
    Private Sub SIA262_Assignment()

        Dim SIA262Base As HDB974.SIA262Calculation = DirectCast(GetDesignCodeMethodBase(), HDB974.SIA262Calculation)

        With SIA262Base

            If SlabParameters.norm = eNorm.SIA_262_ZUL Then
                .WithHDB = True
            Else
                .WithHDB = False
            End If

            .hA_PenetrationDepth = m_Position.Geometry.Column.PenetrationDepth(Linear.mm)

            SlabParameters.dm_y = m_Position.Geometry.Slab.DmY.Value(Linear.cm)

            .dm_x = SlabParameters.hm * 10
            .dm_y = SlabParameters.dm_y * 10

            ' Overwrites mue with the x ratio. The base assignment already wrote roh and roh_crit
            ' from GetRoh, and these keep that value. Only roh_x and roh_y take the new ones.
            SlabParameters.mue = m_Position.Geometry.Slab.RhoProvider.GetRohX()
            SlabParameters.mue_y = m_Position.Geometry.Slab.RhoProvider.GetRohY()

            .lx = m_Position.Geometry.Slab.LX(Linear.mm)
            .ly = m_Position.Geometry.Slab.LY(Linear.mm)

            ' Unit cases 1, 5 and 10 mark the load increase as GI, all others as Undefined. The
            ' value stays in the shared LoadIncreaseFactors after this routine.
            .ke = m_Position.Loads.StaticLoad.LoadIncreasePercent
            Select Case .UnitCase
                Case 1, 5, 10
                    LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.GI
                Case Else
                    LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.Undefined
            End Select
            .ke_From = LoadIncreaseFactors.InputCalculation
            .roh_x = SlabParameters.mue
            .roh_y = SlabParameters.mue_y
            ' Writes the base-class SIGMA_0 member with Sigma0 for every slab type, replacing the
            ' 0 the base assignment set for non-foundation slabs.
            DirectCast(SIA262Base, DesignCodeMethodBase).SIGMA_0 = m_Position.Loads.StaticLoad.Sigma0(Distributedload.N_mm2)

            ' Without a safe arrangement, the steel shear head is switched off and removed.
            If Not m_Position.Arrangement.IsSafeArrangement Then
                .WithSteelShearHead = False
                .SteelShearHead = Nothing
            End If

            ' CInt rounds the grain size in mm to the nearest integer, with halves going to the
            ' even value, so 16.5 gives 16.
            .MostGrainSize = CInt(m_Position.Geometry.Slab.GrainSize(Linear.mm))

            ' A manual scale factor applies only with an enabled plus version and the slab flag
            ' set. Otherwise the factor is 1.
            If Not m_PlusVersion Is Nothing AndAlso m_PlusVersion.Enabled AndAlso m_Position.Geometry.Slab.IsScaleFactorManually Then
                .IsScaleFactorManually = True
                .ScaleFactorManually = m_Position.Geometry.Slab.ScaleFactorManually
            Else
                .IsScaleFactorManually = False
                .ScaleFactorManually = 1.0#
            End If

        End With
    End Sub

    ''' <summary>
    ''' Same steps as SIA262_Assignment, except that it sets no manual scale factor.
    ''' </summary>
    Private Sub SIA262_HDB974_Assignment()

        Dim SIA262Base As HDB974.SIA262Calculation = DirectCast(GetDesignCodeMethodBase(), HDB974.SIA262Calculation)

        With SIA262Base

            If SlabParameters.norm = eNorm.SIA_262_ZUL Then
                .WithHDB = True
            Else
                .WithHDB = False
            End If

            .hA_PenetrationDepth = m_Position.Geometry.Column.PenetrationDepth(Linear.mm)

            SlabParameters.dm_y = m_Position.Geometry.Slab.DmY.Value(Linear.cm)

            .dm_x = SlabParameters.hm * 10
            .dm_y = SlabParameters.dm_y * 10

            SlabParameters.mue = m_Position.Geometry.Slab.RhoProvider.GetRohX()
            SlabParameters.mue_y = m_Position.Geometry.Slab.RhoProvider.GetRohY()

            .lx = m_Position.Geometry.Slab.LX(Linear.mm)
            .ly = m_Position.Geometry.Slab.LY(Linear.mm)

            .ke = m_Position.Loads.StaticLoad.LoadIncreasePercent
            Select Case .UnitCase
                Case 1, 5, 10
                    LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.GI
                Case Else
                    LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.Undefined
            End Select
            .ke_From = LoadIncreaseFactors.InputCalculation
            .roh_x = SlabParameters.mue
            .roh_y = SlabParameters.mue_y
            DirectCast(SIA262Base, DesignCodeMethodBase).SIGMA_0 = m_Position.Loads.StaticLoad.Sigma0(Distributedload.N_mm2)

            If Not m_Position.Arrangement.IsSafeArrangement Then
                .WithSteelShearHead = False
                .SteelShearHead = Nothing
            End If

            .MostGrainSize = CInt(m_Position.Geometry.Slab.GrainSize(Linear.mm))

        End With
    End Sub

    ''' <summary>
    ''' SIA 262:2013 settings. The Art03 variant is chosen only by the exact design code string "SIA
    ''' 262:2013 03".
    ''' </summary>
    Private Sub SIA2622013_Assignment()
        Dim _DCM As SIA2622013Calculation = DirectCast(GetDesignCodeMethodBase(), SIA2622013Calculation)
        With _DCM
            .IsArt03 = m_Position.Common.DesignCode = "SIA 262:2013 03"
            .hA_PenetrationDepth = m_Position.Geometry.Column.PenetrationDepth(Linear.mm)

            SlabParameters.dm_y = m_Position.Geometry.Slab.DmY.Value(Linear.cm)

            .dm_x = SlabParameters.hm * 10
            .dm_y = SlabParameters.dm_y * 10

            SlabParameters.mue = m_Position.Geometry.Slab.RhoProvider.GetRohX()
            SlabParameters.mue_y = m_Position.Geometry.Slab.RhoProvider.GetRohY()
            ' Single foundations take their spans from the foundation dimensions instead of the
            ' slab spans.
            If m_Position.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation Then
                .lx = m_Position.Geometry.Slab.SingleFoundationLX(Linear.mm)
                .ly = m_Position.Geometry.Slab.SingleFoundationLY(Linear.mm)

            Else
                .lx = m_Position.Geometry.Slab.LX(Linear.mm)
                .ly = m_Position.Geometry.Slab.LY(Linear.mm)
            End If

            .ke = m_Position.Loads.StaticLoad.LoadIncreasePercent
            Select Case .UnitCase
                Case 1, 5, 10
                    LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.GI
                Case Else
                    LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.Undefined
            End Select
            .ke_From = LoadIncreaseFactors.InputCalculation

            .roh_x = SlabParameters.mue
            .roh_y = SlabParameters.mue_y

            ' The design steel stress has one fixed value for grade B700 and another for every
            ' other grade.
            If m_Position.Geometry.Slab.Steel.Equals(ESteelGrad.B700) Then
                .fsd = 608.6956521739131
            Else
                .fsd = 434.7826086956522
            End If

            .SIGMA_0 = m_Position.Loads.StaticLoad.Sigma0(Distributedload.N_mm2)

            If Not m_Position.Arrangement.IsSafeArrangement Then
                .WithSteelShearHead = False
                .SteelShearHead = Nothing
            End If

            .MostGrainSize = CInt(m_Position.Geometry.Slab.GrainSize(Linear.mm))

            If TypeOf m_Position.Options.Current Is SIA262_2013Option Then
                Dim optionCalculation As SIA262_2013Option = DirectCast(m_Position.Options.Current, SIA262_2013Option)
                If optionCalculation IsNot Nothing Then
                    .ApproximationLevel = optionCalculation.ApproximationLevel
                    .IsReinforcementToEnsureTheDeformationCapacity = optionCalculation.IsReinforcementToEnsureTheDeformationCapacity

                    ' Only approximation level 3 passes the user's rs and msd inputs. Every other
                    ' level passes -1 in all four.
                    If optionCalculation.ApproximationLevel = 3 Then
                        .rsx_Input = optionCalculation.RsX.Value(Linear.mm)
                        .rsy_Input = optionCalculation.RsY.Value(Linear.mm)
                        .msdx_Input = optionCalculation.MsdX.Value(LineMoment.Nmm_mm)
                        .msdy_Input = optionCalculation.MsdY.Value(LineMoment.Nmm_mm)
                    Else
                        .rsx_Input = -1
                        .rsy_Input = -1
                        .msdx_Input = -1
                        .msdy_Input = -1
                    End If
                End If
            End If



            ' The eccentricities are reset before the optional values below, so only the
            ' achsoffernerControl option, with a matching load increase provider, leaves non-zero
            ' values.
            .e_ux = 0
            .e_uy = 0
            .e_u = 0

            Dim _staticloadOption As SIA2622013CalcOption = m_Position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA2622013CalcOption)()
            If Not _staticloadOption Is Nothing Then
                .InnerPerimeterOptions = _staticloadOption.InnerOptions

                .InnerPerimeterOption_IsMoment = m_Position.Loads.StaticLoad.IsMoment
                .InnerPerimeterOption_eOutOfCenterX = m_Position.Loads.StaticLoad.eOutOfCenter(Linear.mm)
                .InnerPerimeterOption_eOutOfCenterY = m_Position.Loads.StaticLoad.eOutOfCenterY(Linear.mm)
                .InnerPerimeterOption_MEdx = m_Position.Loads.StaticLoad.Mx(PointMoment.kNm)
                .InnerPerimeterOption_MEdy = m_Position.Loads.StaticLoad.M_Y(PointMoment.kNm)

                ' The graphically and numerically options take no eccentricities from the provider
                ' and keep the zeros.
                Select Case _staticloadOption.InnerOptions
                    Case SIA2622013CalcOption.InnerPerimeterOptions.achsoffernerControl
                        Dim loadincreaserviceSIA As ILoadIncreaseService = ServiceContainer.GetService(Of ILoadIncreaseService)()
                        If Not loadincreaserviceSIA Is Nothing AndAlso TypeOf loadincreaserviceSIA.LoadIncreaseProvider Is ILoadIncreaseSIA2622013 Then
                            Dim liProvider As ILoadIncreaseSIA2622013 = DirectCast(loadincreaserviceSIA.LoadIncreaseProvider, ILoadIncreaseSIA2622013)
                            .e_ux = liProvider.e_ux(Linear.mm)
                            .e_uy = liProvider.e_uy(Linear.mm)
                            .e_u = liProvider.e_u(Linear.mm)
                        End If

                    Case SIA2622013CalcOption.InnerPerimeterOptions.graphically
                    Case SIA2622013CalcOption.InnerPerimeterOptions.numerically
                End Select

                ' Manual comparison moments need a plus version, enabled, and an active option.
                ' Otherwise fixed defaults of 8 and 2 are used.
                .IsCompareMoments_Manual = Not m_PlusVersion Is Nothing AndAlso m_PlusVersion.Enabled AndAlso _staticloadOption.CompareMoments.IsActive
                If .IsCompareMoments_Manual Then
                    .a0dx_Manual = _staticloadOption.CompareMoments.a0dx
                    .a0dy_Manual = _staticloadOption.CompareMoments.a0dy
                    .a0dx_Min_Manual = _staticloadOption.CompareMoments.a0dx_min
                    .a0dy_Min_Manual = _staticloadOption.CompareMoments.a0dy_min
                Else
                    .a0dx_Manual = 8
                    .a0dy_Manual = 8
                    .a0dx_Min_Manual = 2
                    .a0dy_Min_Manual = 2
                End If
            End If

            Dim _matOption As SIA2622013MaterialOption = m_Position.Geometry.Slab.MaterialOptions.GetMaterialOption(Of SIA2622013MaterialOption)()
            ' The total-collapse settings are set only when the slab has SIA 2013 material
            ' options. Without them the calculation keeps its current values.
            If Not _matOption Is Nothing Then
                .IsAsres_necessary = _matOption.TotalCollapseOption.IsAsres_necessary
                .Sintx = _matOption.TotalCollapseOption.SintX.Value(Linear.mm)
                .Sinty = _matOption.TotalCollapseOption.SintY.Value(Linear.mm)
                .Dintx = _matOption.TotalCollapseOption.DintX.Value(Linear.mm)
                .Dinty = _matOption.TotalCollapseOption.DintY.Value(Linear.mm)
                .DuctilityClass = _matOption.TotalCollapseOption.DuctilityClass
                .ReinforcementInclination = _matOption.TotalCollapseOption.ReinforcementInclination
                .IsReinforcementInsteadSecuring = _matOption.TotalCollapseOption.IsReinforcementInsteadSecuring
            End If

            If m_Position.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation Then
                .lx_SingleFundation = m_Position.Geometry.Slab.SingleFoundationLX(Linear.mm)
                .ly_SingleFundation = m_Position.Geometry.Slab.SingleFoundationLY(Linear.mm)
            End If

            .IsSigma0Auto = m_Position.Loads.StaticLoad.IsSigma0Auto

            ' Dynamic loads count only for the Art03 variant and for elements other than ArtL_off
            ' and Art7_off. Otherwise both loads are 0. Loads are scaled by 1000.
            If .IsArt03 AndAlso (Not m_Position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.ArtL_off And Not m_Position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.Art7_off) Then
                .VEddynMax = ColumnParameters.Qdyn * 1000
                .VEddynMin = ColumnParameters.QdynMin * 1000
            Else
                .VEddynMax = 0
                .VEddynMin = 0
            End If
            .keDyn = ColumnParameters.BetaDyn
            .BasisDyn = QdynData.basis
            If Not m_PlusVersion Is Nothing AndAlso m_PlusVersion.Enabled AndAlso m_Position.Geometry.Slab.IsScaleFactorManually Then
                .IsScaleFactorManually = True
                .ScaleFactorManually = m_Position.Geometry.Slab.ScaleFactorManually
            Else
                .IsScaleFactorManually = False
                .ScaleFactorManually = 1.0#
            End If
            ' The C1.0d limit zone comes from the calculation options service.
            .LimitZoneC1_0d = m_OptionsService.OptionsCalculation.LimitZoneC1_0d.Value
        End With
    End Sub

    ''' <summary>
    ''' ETA settings for every ETA variant. It runs the EC2 France assignment first and then
    ''' overrides parts of it, including the penetration depth and, for single foundations, the
    ''' spans.
    ''' </summary>
    Private Sub ETAD_Assignment()
        EC2FRA_Assignment()

        Dim _calc As ETACalculation = DirectCast(GetDesignCodeMethodBase(), ETACalculation)
        _calc.DesignCode = m_Position.Common.DesignCode
        If m_Position.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
            _calc.lx = m_Position.Geometry.Slab.SingleFoundationLX(Linear.mm)
            _calc.ly = m_Position.Geometry.Slab.SingleFoundationLY(Linear.mm)
        End If

        _calc.IsSigma0Auto = m_Position.Loads.StaticLoad.IsSigma0Auto

        ' Only "ETAD" ignores the penetration depth. All other ETA strings pass it in mm.
        If m_Position.Common.DesignCode = "ETAD" Then
            _calc.hA_PenetrationDepth = 0
        Else
            _calc.hA_PenetrationDepth = m_Position.Geometry.Column.PenetrationDepth(Linear.mm)
        End If

        ' Dynamic loads apply to every slab type except prefabricated slabs. They are scaled by
        ' 1000.
        If m_Position.Geometry.Slab.SlabType <> Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab Then
            _calc.VEddynMax = ColumnParameters.Qdyn * 1000
            _calc.VEddynMin = ColumnParameters.QdynMin * 1000
        Else
            _calc.VEddynMax = 0
            _calc.VEddynMin = 0
        End If
        _calc.BetaDyn = ColumnParameters.BetaDyn
        _calc.BasisDyn = QdynData.basis

        If Not m_Position.Arrangement.IsSafeArrangement Then
            _calc.WithSteelShearHead = False
            _calc.SteelShearHead = Nothing
        End If

        ' The iterative soil-pressure flag is set only when the current option set is an
        ' ETAOption. Otherwise the calculation keeps its value.
        If TypeOf m_Position.Options.Current Is ETAOption Then
            Dim _options As ETAOption = DirectCast(m_Position.Options.Current, ETAOption)
            If _options IsNot Nothing Then
                _calc.IsSoilPressureIterative = _options.IsSoilPressureIterative
            End If
        End If

        ' The DIN4149 load flag is taken only for "ETAD" and is false for every other ETA string.
        If m_Position.Common.DesignCode = "ETAD" Then
            _calc.DIN4149 = m_Position.Loads.StaticLoad.IsLoadDin4149
        Else
            _calc.DIN4149 = False
        End If

        _calc.LimitZoneC1_0d = m_OptionsService.OptionsCalculation.LimitZoneC1_0d.Value
        _calc.CalculationMinimumBarlengthsAccordingBooklet600 = m_OptionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value
        _calc.c_Angle = m_Position.Geometry.Column.c_Angle(Degree.DEG)
        _calc.e_Angle = m_Position.Geometry.Column.e_Angle(Degree.DEG)
        ' The BETA_red bottom-plate setting needs an enabled plus version. Otherwise it is false.
        If m_PlusVersion IsNot Nothing AndAlso m_PlusVersion.Enabled Then
            _calc.UseBottomPlateWithBETA_red = m_PlusVersion.UseBottomPlateWithBETA_red
        Else
            _calc.UseBottomPlateWithBETA_red = False
        End If

        ' A switch to a steel shear head is only offered when the element is not already a DURASteelShearHead,
        ' the unit case is 1, 5 or 10, and the design code lists DURASteelShearHead.
        If Not m_Position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.DURASteelShearHead And (m_Position.Common.UnitCase = 1 Or m_Position.Common.UnitCase = 5 Or m_Position.Common.UnitCase = 10) Then

            If Not DesignCode Is Nothing AndAlso DesignCode.ElementTypes.Contains(Contracts.EnumDictionary.HDBArt.DURASteelShearHead) Then
                _calc.IsItPossibleToSwitchToSteelShearHead = True
            Else
                _calc.IsItPossibleToSwitchToSteelShearHead = False
            End If
        Else
            _calc.IsItPossibleToSwitchToSteelShearHead = False
        End If

        ' A switch to HDBZ needs HDBZ in the design code, an element other than DURASteelShearHead and a
        ' foundation slab type. If no design code is available, both switches are false.
        If Not DesignCode Is Nothing AndAlso (DesignCode.ElementTypes.Contains(Contracts.EnumDictionary.HDBArt.HDBZ) _
            And Not m_Position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.DURASteelShearHead _
            And (m_Position.Geometry.Slab.SlabType = SlabTyp.BottomPlate _
                     Or m_Position.Geometry.Slab.SlabType = SlabTyp.SingleFoundation)) Then

            _calc.IsItPossibleToSwitchToHDBZ = True
        Else
            _calc.IsItPossibleToSwitchToHDBZ = False
        End If

    End Sub

    ''' <summary>
    ''' Norwegian ETA settings on top of the full ETA assignment. Without NOR material options the
    ''' three aggregate flags keep their current values.
    ''' </summary>
    Private Sub ETANOR_Assignment()
        ETAD_Assignment()
        Dim _eta As ETANORCalculation = DirectCast(GetDesignCodeMethodBase(), ETANORCalculation)
        Dim _NORMaterialOptions As NORMaterialOptions = m_Position.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)()
        If Not _NORMaterialOptions Is Nothing Then
            _eta.IsMaximumAggregateSizeD_maxLittle16mm = _NORMaterialOptions.IsMaximumAggregateSizeD_maxLittle16mm
            _eta.IsCourseAggregateAmountLittle50Procent = _NORMaterialOptions.IsCourseAggregateAmountLittle50Procent
            _eta.IsSoftRockAsCoarseAggregate = _NORMaterialOptions.IsSoftRockAsCoarseAggregate
        End If
    End Sub

    ''' <summary>
    ''' Routes model change notifications. Model and design code changes get a full assignment. A
    ''' unit case change gets a full assignment plus a refresh. The listed geometry and load names
    ''' get a full assignment for the SIA calculations, whose routines read more fields than
    ''' SetValue patches, and a SetValue patch for all others. The calculation must implement
    ''' IRefresh, or the DirectCast throws.
    ''' </summary>
    Public Sub ModelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements IInputAssignment.ModelPropertyChanged

        ' Nothing happens without a position or when the unit case is above 100.
        If m_Position Is Nothing OrElse m_Position.Common.UnitCase > 100 Then Exit Sub
        Select Case e.PropertyName
            Case "IModel"
                Me.Assignment()
            Case "Common.DesignCode"
                Me.Assignment()
            Case "Common.UnitCase"
                Me.Assignment()
                If _DesignCodeCalculation IsNot Nothing Then
                    DirectCast(_DesignCodeCalculation, IRefresh).Refresh()
                End If
            Case "Slab.h", "Slab.dm", "Slab.DmY", "Column.a", "Column.b", "Column.c", "Column.e", "Column.c_Angle", "Column.e_Angle",
                 "StaticLoad.VEd", "Column.IsEdgeLeft", "Column.IsEdgeRight", "Column.IsEdgeUp", "Column.IsEdgeDown", "Slab.SlabType",
                 "Column.PenetrationDepth", "Options.Current.ApproximationLevel", "Common.Product"
                ' For a variants wrapper this tests the variant captured when
                ' DesignCodeCalculation was last set. Names without a SetValue case, such as
                ' Slab.DmY or Common.Product, only trigger the refresh on the other codes.
                If TypeOf _DesignCodeValues Is SIA2622013Calculation OrElse TypeOf _DesignCodeValues Is HDB974.SIA262Calculation Then
                    Me.Assignment()
                Else
                    Me.SetValue(e.PropertyName)
                End If
                If _DesignCodeCalculation IsNot Nothing Then DirectCast(_DesignCodeCalculation, IRefresh).Refresh()
        End Select

    End Sub

End Class
