' Coordinates calculation for the HDBPosition model held by the view controller. It keeps three
' main calculation strategy providers (HDB, HDB-S and HDB-Z) and an optional Pririra provider, and
' switches the active one when the model's unit case or arrangement changes. Model changes arrive
' through ModelPropertyChanged, which first clears results and then, for CRF3 and CRF4 with
' automatic influence, derives column dimension a or b from the slab depth and design code. Start
' validates, may ask for confirmation through Requesting, runs the providers and builds the
' results in OnCalculated, while Clear and OnCleared drop them. OnApplicationServiceLoadFinished
' must run first: it creates the providers, sets the service container (which attaches this view
' to the view controller) and sets up the Pririra provider.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Text.RegularExpressions

Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.ISOCodes
Imports SOLRITO.Contracts.Quantities

Imports ASFrame.Extensions

Imports SOLRITO.Project
Imports SOLRITO.Project.ExtensionMethods

Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Calculation.Kernel.ExtensionMethods
Imports SOLRITO.Calculation.Kernel.Factories

Imports SOLRITO.Calculation.Kernel.SOLMENIA
Imports SOLRITO.Calculation.Kernel.SOLMENIA.ExtensionMethods

Imports HdbZ.Contracts.ExtensionMethods.Common
Imports HdbZ.Calculation

Imports Pririra.Contracts
Imports Pririra.Contracts.ExtensionMethods
Imports Pririra.Calculation.Factories

Imports SellaVia.Common
Imports SellaVia.Data
Imports SellaVia.Log
Imports SellaVia.Services
Imports SellaVia.Measurement

''' <summary>
''' Acts both as a view of the model through IView and as a calculation service for two service
''' contracts, so the same Cleared, Started and Clear members serve both. The SellaVia Calculated
''' event is kept separate because it carries CalculationEventArgs.
''' </summary>
Public Class Calculation

    Implements SOLRITO.Contracts.ICalculationService, SellaVia.Common.IView, SellaVia.Services.ICalculationService, INotifyPropertyChanged, ICalculationServiceExtension

#Region "IView implementation"

    ''' <summary>
    ''' Runs on every model property change. The event is forwarded first, then existing results are
    ''' cleared, because any change can make them stale; Clear returns at once when nothing was
    ''' calculated since the last clear. Only after that are the active provider and the derived
    ''' column dimensions updated.
    ''' </summary>
    Public Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements SellaVia.Common.IView.ModelPropertyChanged
        Me.OnPropertyChanged(sender, e)

        If Not Me.IsCleared Then
            Me.Clear()
        End If

        ' Chooses the active provider: VectorBased takes HDB-S, otherwise an HDB-Z arrangement
        ' takes HDB-Z, and everything else takes HDB. A switch happens only when the chosen
        ' provider differs from the current one: the old one is cleared and detached, the property
        ' setter moves the event handlers, and the new one is attached.
        Select Case e.PropertyName
            Case "IModel", "Common.DesignCode", "Common.UnitCase", "Arrangement.Art"

                ' The model is cast to HDBPosition here and throughout the class; a model of
                ' another type throws InvalidCastException.
                Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

                Select Case hDBPosition.Common.UnitCase
                    Case EUnitCase.VectorBased
                        'detach HDB and attach hdbs
                        If Me.m_calculationStrategyProvider IsNot Me.m_calculationStrategyProviderHDBS Then

                            Me.CalculationStrategyProvider.Clear()
                            Me.CalculationStrategyProvider.Detach()
                            Me.CalculationStrategyProvider = Me.m_calculationStrategyProviderHDBS
                            Me.CalculationStrategyProvider.Attach()

                            ' The Pririra provider is cleared and detached when HDB-S or HDB-Z
                            ' takes over, and attached again when HDB does.
                            If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                                Me.PririraCalculationStrategyProvider.Clear()
                                Me.PririraCalculationStrategyProvider.Detach()
                            End If

                        End If
                    Case Else
                        If hDBPosition.Arrangement.Art = Contracts.EnumDictionary.HDBArt.HDBZ Then
                            'detach HDB and attach HDBZ
                            If Me.m_calculationStrategyProvider IsNot Me.m_calculationStrategyProviderHDBZ Then

                                Me.CalculationStrategyProvider.Clear()
                                Me.CalculationStrategyProvider.Detach()
                                Me.CalculationStrategyProvider = Me.m_calculationStrategyProviderHDBZ
                                Me.CalculationStrategyProvider.Attach()

                                If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                                    Me.PririraCalculationStrategyProvider.Clear()
                                    Me.PririraCalculationStrategyProvider.Detach()
                                End If

                            End If
                        Else
                            If Me.m_calculationStrategyProvider IsNot Me.m_calculationStrategyProviderHDB Then

                                Me.CalculationStrategyProvider.Clear()
                                Me.CalculationStrategyProvider.Detach()
                                Me.CalculationStrategyProvider = Me.m_calculationStrategyProviderHDB
                                Me.CalculationStrategyProvider.Attach()

                                ' Back from HDB-S or HDB-Z, where it was detached, the Pririra
                                ' provider follows the model again, as SetPririraCalculationStrategyProvider
                                ' attaches it outside VectorBased.
                                If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                                    Me.PririraCalculationStrategyProvider.Clear()
                                    Me.PririraCalculationStrategyProvider.Attach()
                                End If
                            End If
                        End If
                End Select

        End Select

        ' A second, independent switch on the property name. These are the inputs of the automatic
        ' column dimension, so changing any of them recomputes b for CRF4 or a for CRF3 when
        ' IsAutoInfluence is set.
        Select Case e.PropertyName
            Case "IModel", "Common.DesignCode", "Common.UnitCase", "Column.IsAutoInfluence", "Column.a", "Column.b", "Slab.dm", "Slab.DmY", "Column.PenetrationDepth"

                'b varable is adapted automatically based on penetration depht and a (only for UnitCase = 9...CRF4)
                Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

                ' CRF4 derives b from a and the effective depth. All values are in millimetres,
                ' and each result is truncated to whole millimetres.
                If hDBPosition.Common.UnitCase = EUnitCase.CRF4 AndAlso hDBPosition.Geometry.Column.IsAutoInfluence = True Then

                    ' As Double.MaxValue, this bound never takes effect in the Min calls below.
                    Dim maxb As Double = Double.MaxValue

                    Select Case hDBPosition.Common.DesignCode
                        Case "SIA 262 03", "SIA 262"
                            ' The penetration depth is taken off both effective depths. Example:
                            ' dm 250, DmY 230 and penetration 20 give 230 and 210; with a = 300
                            ' the result is Min(1.5 × 230, 3 × 300) = 345, so b = 345.
                            Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                            Dim dmY As Double = hDBPosition.Geometry.Slab.DmY.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                            hDBPosition.Geometry.Column.b(Linear.mm) = Math.Truncate(Math.Min(Math.Min(1.5 * Math.Max(dm, dmY), 3 * hDBPosition.Geometry.Column.a(Linear.mm)), maxb))
                        Case "SIA 262:2013 03", "SIA 262:2013"
                            ' When a strategy exists, Dv is read from its selected variant, which
                            ' must be the SIA variant class named in the cast, or the cast throws.
                            ' Without a strategy, the dm/DmY rule of the first SIA case is used.
                            If Me.CalculationStrategyProvider.CalculationStrategy Is Nothing = False Then
                                Dim hdbCalculation = CType(CType(Me.CalculationStrategyProvider.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, SIA2622013Calculation)
                                hDBPosition.Geometry.Column.b(Linear.mm) = Math.Truncate(Math.Min(Math.Min(1.5 * hdbCalculation.Dv, 3 * hDBPosition.Geometry.Column.a(Linear.mm)), maxb))
                            Else
                                Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                Dim dmY As Double = hDBPosition.Geometry.Slab.DmY.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                hDBPosition.Geometry.Column.b(Linear.mm) = Math.Truncate(Math.Min(Math.Min(1.5 * Math.Max(dm, dmY), 3 * hDBPosition.Geometry.Column.a(Linear.mm)), maxb))
                            End If
                        Case Else
                            Select Case hDBPosition.Common.DesignCode
                                Case "ETA", "ETAD", "ETANOR", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                                    Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                    Dim a As Double = hDBPosition.Geometry.Column.a(Linear.mm)
                                    ' For the ETA family, b = Min(a, (6·dm − Min(a, 3·dm)) / 2).
                                    ' Example with dm 200: a = 400 gives Min(400, (1200 − 400) /
                                    ' 2) = 400, while a = 700 gives (1200 − 600) / 2 = 300, so b =
                                    ' 300.
                                    Dim b As Double = Math.Truncate(Math.Min(Math.Min(a, (6 * dm - Math.Min(a, 3 * dm)) / 2), maxb))
                                    hDBPosition.Geometry.Column.b(Linear.mm) = b
                                Case "ETAA"
                                    Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                    Dim a As Double = hDBPosition.Geometry.Column.a(Linear.mm)
                                    ' Same shape with factors 5.6 and 2.8. Rounding to 8 decimals
                                    ' lets a value such as 279.9999999999 become 280 before
                                    ' truncation instead of 279. Example with dm 200 and a = 700:
                                    ' Min(700, 560) = 560, (1120 − 560) / 2 = 280, so b = 280.
                                    Dim b As Double = Math.Truncate(Math.Min(Math.Round(Math.Min(a, (5.6 * dm - Math.Min(a, 2.8 * dm)) / 2), 8), maxb))
                                    hDBPosition.Geometry.Column.b(Linear.mm) = b
                                Case Else
                                    ' Other codes apply the 5.6/2.8 rule to dm without subtracting
                                    ' the penetration depth and without the rounding step.
                                    Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm)
                                    Dim a As Double = hDBPosition.Geometry.Column.a(Linear.mm)
                                    Dim b As Double = Math.Truncate(Math.Min(Math.Min(a, (5.6 * dm - Math.Min(a, 2.8 * dm)) / 2), maxb))
                                    hDBPosition.Geometry.Column.b(Linear.mm) = b
                            End Select
                    End Select
                End If

                'a varable is adapted automatically based on penetration depht and b (only for UnitCase = 8...CRF3)
                If hDBPosition.Common.UnitCase = EUnitCase.CRF3 AndAlso hDBPosition.Geometry.Column.IsAutoInfluence = True Then

                    ' CRF3 reverses the roles: a is derived from the effective depth, and in the
                    ' ETA cases b is then corrected against the new a.
                    Dim maxa As Double = Double.MaxValue

                    Select Case hDBPosition.Common.DesignCode
                        Case "SIA 262 03", "SIA 262"
                            Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                            Dim dmY As Double = hDBPosition.Geometry.Slab.DmY.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                            ' First SIA case: a = 1.5 × the larger effective depth, with no limit
                            ' from b. Effective depths of 230 and 210 give a = 345.
                            hDBPosition.Geometry.Column.a(Linear.mm) = Math.Truncate(Math.Min(1.5 * Math.Max(dm, dmY), maxa))
                        Case "SIA 262:2013 03", "SIA 262:2013"

                            If Me.CalculationStrategyProvider.CalculationStrategy Is Nothing = False Then
                                Dim hdbCalculation = CType(CType(Me.CalculationStrategyProvider.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, SIA2622013Calculation)
                                ' Second SIA case with a strategy: a = Min(1.5 · Dv, 3 · b), the
                                ' mirror of the CRF4 rule.
                                hDBPosition.Geometry.Column.a(Linear.mm) = Math.Truncate(Math.Min(Math.Min(1.5 * hdbCalculation.Dv, 3 * hDBPosition.Geometry.Column.b(Linear.mm)), maxa))
                            Else
                                Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                Dim dmY As Double = hDBPosition.Geometry.Slab.DmY.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                hDBPosition.Geometry.Column.a(Linear.mm) = Math.Truncate(Math.Min(1.5 * Math.Max(dm, dmY), maxa))
                            End If
                        Case Else
                            Select Case hDBPosition.Common.DesignCode
                                Case "ETA", "ETAD", "ETANOR", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                                    Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                    ' (6·dm − 3·dm) / 2 reduces to 1.5·dm, so dm 200 after
                                    ' penetration gives a = 300.
                                    Dim a As Double = Math.Truncate(Math.Min((6 * dm - 3 * dm) / 2, maxa))
                                    hDBPosition.Geometry.Column.a(Linear.mm) = a
                                    ' b is reset to a when it is practically zero (below 0.001 mm)
                                    ' or wider than a. Example: with a = 300, b = 450 becomes 300,
                                    ' and b = 120 is kept.
                                    If (Math.Abs(hDBPosition.Geometry.Column.b(Linear.mm)) < 0.001 Or hDBPosition.Geometry.Column.b(Linear.mm) > a) Then
                                        hDBPosition.Geometry.Column.b(Linear.mm) = a
                                    End If
                                Case "ETAA"
                                    Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm) - hDBPosition.Geometry.Column.PenetrationDepth(Linear.mm)
                                    ' Reduces to 1.4·dm, rounded to 8 decimals before truncation;
                                    ' dm 200 gives a = 280.
                                    Dim a As Double = Math.Truncate(Math.Round(Math.Min((5.6 * dm - 2.8 * dm) / 2, maxa), 8))
                                    hDBPosition.Geometry.Column.a(Linear.mm) = a
                                    If (Math.Abs(hDBPosition.Geometry.Column.b(Linear.mm)) < 0.001 Or hDBPosition.Geometry.Column.b(Linear.mm) > a) Then
                                        hDBPosition.Geometry.Column.b(Linear.mm) = a
                                    End If
                                Case Else
                                    Dim dm As Double = hDBPosition.Geometry.Slab.dm.Value(Linear.mm)
                                    ' Also 1.4·dm, but on dm without subtracting the penetration
                                    ' depth; dm 200 gives a = 280.
                                    Dim a As Double = Math.Truncate(Math.Min((5.6 * dm - 2.8 * dm) / 2, maxa))
                                    hDBPosition.Geometry.Column.a(Linear.mm) = a
                                    If (Math.Abs(hDBPosition.Geometry.Column.b(Linear.mm)) < 0.001 Or hDBPosition.Geometry.Column.b(Linear.mm) > a) Then
                                        hDBPosition.Geometry.Column.b(Linear.mm) = a
                                    End If
                            End Select
                    End Select
                End If
        End Select

    End Sub

#End Region 'IView implementation

#Region "IService implementation"

    ''' <summary>
    ''' ServiceContainer must be set before SetPririraCalculationStrategyProvider, because the
    ''' setter resolves ViewController and the Pririra factory uses m_serviceContainer and the
    ''' model.
    ''' </summary>
    Private Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements SOLRITO.Contracts.IService.OnApplicationServiceLoadFinished

        ' The three main providers are created once here. The HDB and HDB-Z factories also receive
        ' this instance, the HDB-S factory only the service container.
        Me.m_calculationStrategyProviderHDB = CalculationStrategyProviderFactory.GetCalculationStrategyProvider(sender, Me)
        Me.m_calculationStrategyProviderHDBS = SOLRITO.Calculation.Kernel.SOLMENIA.Factories.CalculationStrategyProviderFactory.GetCalculationStrategyProvider(sender)
        Me.m_calculationStrategyProviderHDBZ = HdbZ.Calculation.Factories.CalculationStrategyProviderFactory.GetCalculationStrategyProvider(sender, Me)
        ' Setting the container also resolves the view controller and attaches this instance to it
        ' as a view.
        Me.ServiceContainer = sender
        Me.SetPririraCalculationStrategyProvider()
        ' HDB is the starting provider. Assigning it through the property hooks its Requesting and
        ' PropertyChanged events.
        Me.CalculationStrategyProvider = Me.m_calculationStrategyProviderHDB

    End Sub

#End Region 'IService implementation

#Region "ICalculationService implementation"

    ''' <summary>
    ''' Cleared and Started each serve both service contracts with a single event.
    ''' </summary>
    Public Event Cleared As EventHandler Implements SOLRITO.Contracts.ICalculationService.Cleared, SellaVia.Services.ICalculationService.Cleared
    Public Event Calculated As SOLRITO.Contracts.ICalculationService.CalculatedEventHandler Implements SOLRITO.Contracts.ICalculationService.Calculated
    ''' <summary>
    ''' Private event that fulfils the SellaVia Calculated contract. It is raised only from
    ''' OnCalculated, right after the SOLRITO Calculated event.
    ''' </summary>
    Private Event Calculated1 As EventHandler(Of CalculationEventArgs) Implements SellaVia.Services.ICalculationService.Calculated
    Public Event Started As EventHandler Implements SOLRITO.Contracts.ICalculationService.Started, SellaVia.Services.ICalculationService.Started
    Public Event Requesting As IRequesting.RequestingEventHandler Implements IRequesting.Requesting

    ''' <summary>
    ''' Set to True by OnCleared and to False by OnCalculated. Because it starts False, the first
    ''' model change goes through Clear.
    ''' </summary>
    Private IsCleared As Boolean = False

    Public Sub Clear() Implements SOLRITO.Contracts.ICalculationService.Clear, ICalculationServiceExtension.Clear, SellaVia.Services.ICalculationService.Clear
        ' Returns at once when already cleared, so repeated model changes between runs clear only
        ' once. It also returns when no view controller is set, as before
        ' OnApplicationServiceLoadFinished.
        If Me.IsCleared = True OrElse Me.ViewController Is Nothing Then Exit Sub

        Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

        ' remove existing calculation data, if not safe
        If hDBPosition.Arrangement.IsSafeArrangement = False Then

            ' The rail and HDB-Z position lists are emptied in place only for unsafe arrangements;
            ' for safe ones they survive the clear.
            If hDBPosition?.RailList IsNot Nothing Then
                hDBPosition.RailList.Clear()
            End If

            If hDBPosition?.CAD.HdbZPositions IsNot Nothing Then
                hDBPosition.CAD.HdbZPositions.Clear()
            End If

        End If

        ' The active provider, and the Pririra provider when present, are cleared before OnCleared
        ' drops the results and raises Cleared.
        Me.CalculationStrategyProvider.Clear()

        If Me.PririraCalculationStrategyProvider IsNot Nothing Then
            Me.PririraCalculationStrategyProvider.Clear()
        End If

        Me.OnCleared()

    End Sub

    ''' <summary>
    ''' Rebuilds the results when the active provider reports a variant change. The regex removes
    ''' every "word." prefix, so "Strategy.SelectedVariant" and "SelectedVariant" both match. Only
    ''' the SOLRITO Calculated event is raised here; IsBusy, IsCleared and the SellaVia event are
    ''' left as they are.
    ''' </summary>
    Public Sub CalculationStrategyProvider_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        Select Case (Regex.Replace(e.PropertyName, "\w*\.", ""))
            Case "SelectedVariant"
                Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

                hDBPosition.Results = Me._CalculationResultFactory.CreateResult(Me.ServiceContainer, hDBPosition.Common.DesignCode, Me.CalculationStrategyProvider.CalculationStrategy, Me.PririraCalculationStrategy)

                RaiseEvent Calculated(Me, System.EventArgs.Empty)
        End Select

    End Sub
    ''' <summary>
    ''' Builds the results object from the design code and both strategies; OnCalculated and the
    ''' variant-change handler both use it.
    ''' </summary>
    Private _CalculationResultFactory As New CalculationResultFactory
    ''' <summary>
    ''' Set by OnStarted and reset only by OnCalculated.
    ''' </summary>
    Private _IsBusy As Boolean = False

    ''' <summary>
    ''' Runs one calculation in this order: validation, optional confirmation, Started, providers,
    ''' reset of the writing-back flags, then OnCalculated. An exception is logged with the model's
    ''' data XML and skips OnCalculated, so no Calculated event follows and IsBusy keeps the value
    ''' OnStarted gave it.
    ''' </summary>
    Public Sub Start() Implements SOLRITO.Contracts.ICalculationService.Start, ICalculationServiceExtension.Start, SellaVia.Services.ICalculationService.Start
        Try

            Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

            ' The validation service is looked up on first use and cached.
            If Me.validationService Is Nothing Then
                Me.validationService = Me.ServiceContainer.GetService(Of IValidationService)()
            End If

            ' When validation is enabled and has failed, the results and the CAD lattice girder
            ' and HDB-Z lists are dropped. The run then ends before Started, so listeners see
            ' neither Started nor Calculated.
            If Me.validationService.Enabled = True And Me.validationService.IsSuccess = False Then
                hDBPosition.Results = Nothing
                hDBPosition.CAD.LatticeGirderList = Nothing
                hDBPosition.CAD.HdbZPositions = Nothing
                Exit Sub
            End If

            ' Confirmation is asked only for ground slabs and single foundations with openings, not
            ' for HDBS and not while data is being written back. Any answer other than Ok stops the run
            ' before Started.
            If (hDBPosition IsNot Nothing And Not Me.ViewController.IsDataWritingBack) AndAlso Not hDBPosition.IsHDBS AndAlso
               ((hDBPosition.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.BottomPlate Or hDBPosition.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation) And
               hDBPosition.Geometry.OpeningsList.Count > 0) Then

                ' The request starts with Ok as its answer; a listener of Requesting can change
                ' Answer before it is read below.
                Dim okCancelParameterRequest As ParameterRequest(Of OkCancelRequest) = New ParameterRequest(Of OkCancelRequest)("OpeningAndSigma0", OkCancelRequest.Ok)

                Me.OnRequesting(okCancelParameterRequest)

                If okCancelParameterRequest.Answer <> OkCancelRequest.Ok Then
                    Exit Sub
                End If
            End If

            Me.OnStarted()

            'startcalculation, in case plus lösung is deactivated or no lizenz is instered
            If hDBPosition.Common.Product = EProduct.HDB Or Me.PririraCalculationStrategyProvider Is Nothing Then

                ' While StartCalculation replaces the provider, the run is repeated on the new one so
                ' that the results come from the current provider.
                Dim propProv As ICalculationStrategyProvider = Me.CalculationStrategyProvider

                Me.CalculationStrategyProvider.StartCalculation()

                ' Example: if running HDB leads to a model change that switches to HDB-Z, the loop
                ' sees the new provider and runs it. It ends once a run leaves the provider
                ' unchanged.
                Do While Me.CalculationStrategyProvider IsNot propProv
                    propProv = Me.CalculationStrategyProvider
                    Me.CalculationStrategyProvider.StartCalculation()
                Loop

            End If

            'StartCalculation for Pririra always
            If hDBPosition.Common.Product = EProduct.Pririra And Me.PririraCalculationStrategyProvider IsNot Nothing Then
                Me.PririraCalculationStrategyProvider.StartCalculation()
            End If

            ' Writing-back mode ends with every run that reaches this point, on both providers.
            Me.CalculationStrategyProvider.IsDataWritingBack = False
            If Me.PririraCalculationStrategyProvider IsNot Nothing Then Me.PririraCalculationStrategyProvider.IsDataWritingBack = False


            Me.OnCalculated()

        Catch e As Exception
            ' The data element service is resolved inside the handler, and the model is serialised
            ' into the log entry.
            LogWriter.Write(ELogType.Error, e, Me.ServiceContainer.GetService(Of SOLRITO.Contracts.IDataElementService)().Root.GetDataXML(CType(Me.ViewController.Model, HDBPosition)))
        End Try
    End Sub

    ''' <summary>
    ''' Marks the state as cleared so that later Clear calls return early, and drops the model
    ''' results before listeners hear Cleared.
    ''' </summary>
    Protected Sub OnCleared()
        Me.IsCleared = True
        CType(Me.ViewController.Model, HDBPosition).Results = Nothing
        RaiseEvent Cleared(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Completes a run. Busy ends, timing stops, and IsCleared is reset so the next model change
    ''' clears again. The view controller, which must implement IWorkPlace, is switched to the
    ''' "Calculated" workplace, and the results are rebuilt before both Calculated events are
    ''' raised.
    ''' </summary>
    Protected Sub OnCalculated()
        Me._IsBusy = False

        Me.m_StopWatch.Stop()

        Me.IsCleared = False

        CType(Me.ViewController, IWorkPlace).WorkPlace = "Calculated"

        Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

        hDBPosition.Results = Me._CalculationResultFactory.CreateResult(Me.ServiceContainer, hDBPosition.Common.DesignCode, Me.CalculationStrategyProvider.CalculationStrategy, Me.PririraCalculationStrategy)

        RaiseEvent Calculated(Me, System.EventArgs.Empty)

        ' Status follows the Pririra provider when the product is Pririra and that provider
        ' exists.
        RaiseEvent Calculated1(Me, New CalculationEventArgs With {
                   .IsSuccessful = Me.Status.OK
                   })

    End Sub

    ''' <summary>
    ''' Marks the service busy and restarts the stopwatch before listeners hear Started.
    ''' </summary>
    Protected Sub OnStarted()

        Me._IsBusy = True
        Me.m_StopWatch.Restart()
        RaiseEvent Started(Me, System.EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Always the active provider's strategy, so it changes with the provider switch in
    ''' ModelPropertyChanged.
    ''' </summary>
    Public ReadOnly Property CalculationStrategy As ICalculationStrategy _
        Implements SOLRITO.Contracts.ICalculationService.CalculationStrategy
        Get
            Return Me.CalculationStrategyProvider.CalculationStrategy
        End Get
    End Property

    ''' <summary>
    ''' Nothing whenever SetPririraCalculationStrategyProvider has removed the provider, that is,
    ''' when the plus service is missing, not enabled or does not allow the option.
    ''' </summary>
    Public ReadOnly Property PririraCalculationStrategy As ICalculationStrategy _
        Implements SOLRITO.Contracts.ICalculationService.PririraCalculationStrategy
        Get
            If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                Return Me.PririraCalculationStrategyProvider.CalculationStrategy
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' determines the status of the calculationstrategy
    Public ReadOnly Property Status As SOLRITO.Contracts.IStatus Implements SOLRITO.Contracts.ICalculationService.Status
        Get
            ' Same selection rule as Start: the Pririra status only when the product is Pririra
            ' and that provider exists, otherwise the active main provider's status.
            Dim hDBPosition As HDBPosition = CType(Me.ViewController.Model, HDBPosition)

            If hDBPosition.Common.Product = EProduct.Pririra And Me.PririraCalculationStrategyProvider IsNot Nothing Then
                Return Me.PririraCalculationStrategyProvider.Status
            Else
                Return Me.CalculationStrategyProvider.Status
            End If
        End Get
    End Property

#End Region 'ICalculationService implementation

#Region "IServiceProvider Members"
    Public Function GetService(serviceType As System.Type) As Object Implements IServiceProvider.GetService

        ' Only the main strategy is asked, never the Pririra one. The result is Nothing when no
        ' strategy exists.
        If Me.CalculationStrategyProvider IsNot Nothing AndAlso
                Me.CalculationStrategyProvider.CalculationStrategy IsNot Nothing Then
            Return Me.CalculationStrategyProvider.CalculationStrategy.GetService(serviceType)
        End If

        Return Nothing
    End Function
#End Region

#Region "IRequesting implementation relays"
    ''' <summary>
    ''' The request goes to the listeners first (the dialog sets its answer), then the answer is
    ''' applied to the position.
    ''' </summary>
    Private Sub CalculationStrategyProvider_Requesting(sender As Object, e As RequestEventArgs)
        Me.OnRequesting(sender, e)
        ' A new RequestManagerBase is built for each request from the current model and service
        ' container.
        Call New SOLRITO.Request.RequestManagerBase(CType(Me.ViewController.Model, HDBPosition), Me.ServiceContainer).RequestHandling(e.Request)
    End Sub

    ''' <summary>
    ''' Raised when CalculationStrategy request a service instance property.
    ''' </summary>
    Protected Overloads Sub OnRequesting(sender As Object, e As RequestEventArgs)
        RaiseEvent Requesting(sender, e)
    End Sub

    ''' <summary>
    ''' Wraps a bare request in RequestEventArgs with this instance as sender; Start uses it for the
    ''' confirmation.
    ''' </summary>
    Protected Overloads Sub OnRequesting(request As IRequest)
        RaiseEvent Requesting(Me, New RequestEventArgs(request))
    End Sub

#End Region 'IRequesting implementation relays

#Region "INotifyPropertyChanged implementation"

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region 'INotifyPropertyChanged implementation

#Region "PropertyChange observers"

    ''' <summary>
    ''' Re-raises with the sender passed in, so forwarded model changes keep their original sender.
    ''' </summary>
    Protected Overloads Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        RaiseEvent PropertyChanged(sender, e)

    End Sub

    ''' <summary>
    ''' Plus service changes rebuild or remove the Pririra provider.
    ''' </summary>
    Private Sub PlusServicePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            ' A change to either the allowance flag or the activation rebuilds or drops the
            ' Pririra provider; the setup itself reads Enabled and Allow_FDBII.
            Case NameOf(IPlusService.Allow_FDBII), NameOf(IPlusService.IsActive)
                Me.SetPririraCalculationStrategyProvider()
        End Select
    End Sub

    Private Sub SetPririraCalculationStrategyProvider()

        ' The plus service is fetched from the global application services. Its change handler is
        ' added only on the first successful lookup, after which the cached instance is reused, so
        ' it is subscribed once.
        If Me.m_PlusService Is Nothing Then
            Me.m_PlusService = ASFrame.Extensions.ServiceContainerExtensions.GetService(Of SOLRITO.Contracts.IPlusService)(SOLRITO.Project.ApplicationServices.GetInstance)
            If Me.m_PlusService IsNot Nothing Then
                AddHandler CType(Me.m_PlusService, INotifyPropertyChanged).PropertyChanged, AddressOf PlusServicePropertyChanged
            End If
        End If

        If Me.m_PlusService IsNot Nothing AndAlso Me.m_PlusService.Enabled AndAlso Me.m_PlusService.Allow_FDBII Then

            ' A new Pririra provider is created on every call while the option is allowed.
            Me.PririraCalculationStrategyProvider = Pririra.Calculation.Factories.CalculationStrategyProviderFactory.GetCalculationStrategyProvider(Me.m_serviceContainer, Me)

            ' The fresh provider is cleared, then attached or detached to match the unit case.
            ' This reads the model, so the view controller must already be set.
            Me.PririraCalculationStrategyProvider.Clear()

            ' VectorBased keeps the Pririra provider detached, matching the switch in
            ' ModelPropertyChanged.
            If CType(Me.ViewController.Model, HDBPosition).Common.UnitCase = EUnitCase.VectorBased Then

                Me.PririraCalculationStrategyProvider.Detach()

            Else

                Me.PririraCalculationStrategyProvider.Attach()

            End If

        Else

            ' Without permission, any existing provider is cleared and detached, and setting
            ' Nothing unhooks its Requesting handler.
            If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                Me.PririraCalculationStrategyProvider.Clear()
                Me.PririraCalculationStrategyProvider.Detach()
            End If
            Me.PririraCalculationStrategyProvider = Nothing

        End If

    End Sub

#End Region 'PropertyChange observers

#Region "IService implementation"

    ''' <summary>
    ''' Uses the runtime type name, so a derived class reports its own name.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    ' determines if the service is soon done
    Public ReadOnly Property IsBusy As Boolean Implements SOLRITO.Contracts.ICalculationService.IsBusy, SellaVia.Services.ICalculationService.IsBusy
        Get
            Return Me._IsBusy
        End Get
    End Property

#End Region 'IService implementation

#Region "Encapsulated properties"

    Private m_viewController As IViewController

    Private validationService As IValidationService

    Private m_serviceContainer As IApplicationService

    ''' <summary>
    ''' Setting a non-null container resolves the view controller from it, which attaches this view.
    ''' Setting Nothing leaves the view controller as it is.
    ''' </summary>
    Private Property ServiceContainer As IApplicationService

        <DebuggerStepThrough()> Get
            Return Me.m_serviceContainer
        End Get

        Set(ByVal value As IApplicationService)

            Me.m_serviceContainer = value

            If Me.ServiceContainer IsNot Nothing Then

                Me.ViewController = Me.ServiceContainer.GetService(Of IViewController)()

            End If

        End Set

    End Property

    ''' <summary>
    ''' Detaches this instance from the previous controller and attaches it to the new one, so model
    ''' changes arrive only from the current controller.
    ''' </summary>
    Private Property ViewController As IViewController

        <DebuggerStepThrough()> Get
            Return Me.m_viewController
        End Get

        Set(ByVal value As IViewController)

            If Me.ViewController IsNot Nothing Then

                Me.ViewController.Detach(Me)

            End If

            Me.m_viewController = value

            If Me.ViewController IsNot Nothing Then

                Me.ViewController.Attach(Me)

            End If

        End Set

    End Property

    ''' <summary>
    ''' The active main provider. After loading it is always one of the three fields below; it is
    ''' Nothing before loading and after disposal.
    ''' </summary>
    Private m_calculationStrategyProvider As ICalculationStrategyProvider = Nothing
    Private m_PririraCalculationStrategyProvider As ICalculationStrategyProvider = Nothing

    ''' <summary>
    ''' Created once in OnApplicationServiceLoadFinished and reused whenever ModelPropertyChanged
    ''' switches between them.
    ''' </summary>
    Private m_calculationStrategyProviderHDB As ICalculationStrategyProvider = Nothing
    Private m_calculationStrategyProviderHDBS As ICalculationStrategyProvider = Nothing
    Private m_calculationStrategyProviderHDBZ As ICalculationStrategyProvider = Nothing

    ''' <summary>
    ''' The setter moves the Requesting and PropertyChanged handlers from the old provider to the
    ''' new one, so only the active provider can raise requests or trigger result rebuilds. Attach
    ''' and Detach are left to the callers.
    ''' </summary>
    Private Property CalculationStrategyProvider As ICalculationStrategyProvider

        Get
            Return Me.m_calculationStrategyProvider
        End Get

        Set(ByVal value As ICalculationStrategyProvider)

            If Me.CalculationStrategyProvider IsNot Nothing Then
                RemoveHandler Me.CalculationStrategyProvider.Requesting, AddressOf Me.CalculationStrategyProvider_Requesting
                RemoveHandler CType(Me.CalculationStrategyProvider, INotifyPropertyChanged).PropertyChanged, AddressOf Me.CalculationStrategyProvider_PropertyChanged
            End If

            Me.m_calculationStrategyProvider = value

            If Me.CalculationStrategyProvider IsNot Nothing Then
                AddHandler Me.CalculationStrategyProvider.Requesting, AddressOf Me.CalculationStrategyProvider_Requesting
                AddHandler CType(Me.CalculationStrategyProvider, INotifyPropertyChanged).PropertyChanged, AddressOf Me.CalculationStrategyProvider_PropertyChanged
            End If
        End Set

    End Property

    ''' <summary>
    ''' The Pririra provider forwards only Requesting. Its PropertyChanged is not observed, so a
    ''' variant change on it does not rebuild the results.
    ''' </summary>
    Private Property PririraCalculationStrategyProvider As ICalculationStrategyProvider

        Get
            Return Me.m_PririraCalculationStrategyProvider
        End Get

        Set(ByVal value As ICalculationStrategyProvider)

            If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                RemoveHandler Me.PririraCalculationStrategyProvider.Requesting, AddressOf Me.CalculationStrategyProvider_Requesting
            End If

            Me.m_PririraCalculationStrategyProvider = value

            If Me.PririraCalculationStrategyProvider IsNot Nothing Then
                AddHandler Me.PririraCalculationStrategyProvider.Requesting, AddressOf Me.CalculationStrategyProvider_Requesting
            End If

        End Set

    End Property

#End Region 'Encapsulated properties

#Region "IDisposable Support"

    Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

    ''' <summary>
    ''' Setting each property to Nothing runs its setter, which unhooks provider events and detaches
    ''' from the view controller. ViewController is cleared before ServiceContainer, and with a
    ''' Nothing container that setter resolves nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)

        If Not Me.disposedValue Then
            If disposing Then
                CalculationStrategyProvider = Nothing
                Me.PririraCalculationStrategyProvider = Nothing
                Me.ViewController = Nothing
                Me.ServiceContainer = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region 'IDisposable Support

    ''' <summary>
    ''' Restarted by OnStarted and stopped by OnCalculated, so it spans one run.
    ''' </summary>
    Private m_StopWatch As New Stopwatch
    ''' <summary>
    ''' Cached plus service; SetPririraCalculationStrategyProvider fills it and subscribes to its
    ''' changes once.
    ''' </summary>
    Private m_PlusService As IPlusService
End Class
