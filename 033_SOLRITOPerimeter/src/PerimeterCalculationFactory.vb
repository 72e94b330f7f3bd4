' Picks and keeps a perimeter calculation for the current strategy of the application's
' calculation service. GetPerimeterCalculation first tries to reach a design code method base. If
' one is found, the position's design code decides the concrete calculation type, and for the ETA
' family the product decides it too. Otherwise a perimeter model taken from the strategy leads to
' the angled-edge calculation. One instance is cached in a field and re-initialised with Init when
' the needed type matches, so repeated calls hand back the same object.
Imports SOLRITO
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Perimeter.Contracs
Imports ASFrame.Extensions
Imports SellaVia.Common
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports SOLRITO.Project

Public Class PerimeterCalculationFactory
    ''' <summary>
    ''' The cached calculation is shared across calls. It is replaced whenever the required concrete
    ''' type differs, and set to Nothing when no model can be found.
    ''' </summary>
    Private m_PerimeterCalculationWithInit As IPerimeterCalculationWithInit = Nothing

    Private Function GetDesignCodeMethodBase(serviceContainer As IApplicationService) As DesignCodeMethodBase
        ' Returns Nothing when the service is missing or the strategy matches none of the three
        ' forms. Variant and multiple strategies are unwrapped to their selected variant or base
        ' calculation, and the CType calls throw if those are not a DesignCodeMethodBase.
        Dim calculationService = serviceContainer.GetService(Of ICalculationService)

        If calculationService IsNot Nothing Then

            If TypeOf calculationService.CalculationStrategy Is DesignCodeMethodBase Then
                Return CType(calculationService.CalculationStrategy, DesignCodeMethodBase)
            ElseIf TypeOf calculationService.CalculationStrategy Is IDesignCodeVariantsCalculation Then
                Return CType(CType(calculationService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, DesignCodeMethodBase)
            ElseIf TypeOf calculationService.CalculationStrategy Is IDesignCodeMultipleCalculation Then
                Return CType(CType(calculationService.CalculationStrategy, IDesignCodeMultipleCalculation).BaseCalculation, DesignCodeMethodBase)
            End If

        End If

        Return Nothing
    End Function

    Private Function GetPerimeterModel(serviceContainer As IApplicationService) As IPerimeterModel
        Dim calculationService = serviceContainer.GetService(Of ICalculationService)

        If calculationService IsNot Nothing Then

            ' Order matters here: a strategy that itself offers a perimeter model is used before
            ' any wrapper form is examined. Of the two multiple-calculation interfaces, only the
            ' HdbZ one prefers CurrentCalculation, falling back to BaseCalculation when that is
            ' Nothing.
            If TypeOf calculationService.CalculationStrategy Is IModelForCalculationOfPerimeter Then
                Return CType(calculationService.CalculationStrategy, IModelForCalculationOfPerimeter).PerimeterModel
            ElseIf TypeOf calculationService.CalculationStrategy Is IDesignCodeVariantsCalculation Then
                Return CType(CType(calculationService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, IModelForCalculationOfPerimeter).PerimeterModel
            ElseIf TypeOf calculationService.CalculationStrategy Is IDesignCodeMultipleCalculation Then
                Return CType(CType(calculationService.CalculationStrategy, IDesignCodeMultipleCalculation).BaseCalculation, IModelForCalculationOfPerimeter).PerimeterModel
            ElseIf TypeOf calculationService.CalculationStrategy Is HdbZ.Calculation.Contracts.IDesignCodeMultipleCalculation Then
                If CType(calculationService.CalculationStrategy, HdbZ.Calculation.Contracts.IDesignCodeMultipleCalculation).CurrentCalculation IsNot Nothing Then
                    Return CType(CType(calculationService.CalculationStrategy, HdbZ.Calculation.Contracts.IDesignCodeMultipleCalculation).CurrentCalculation, IModelForCalculationOfPerimeter).PerimeterModel
                Else
                    Return CType(CType(calculationService.CalculationStrategy, HdbZ.Calculation.Contracts.IDesignCodeMultipleCalculation).BaseCalculation, IModelForCalculationOfPerimeter).PerimeterModel
                End If
            End If

        End If
        Return Nothing
    End Function

    Public Function GetPerimeterCalculation(serviceContainer As IApplicationService) As IPerimeterCalculation
        Dim dcmb = GetDesignCodeMethodBase(serviceContainer)
        If dcmb IsNot Nothing Then

            ' Assumes the view controller's model is a HDBPosition; any other model makes
            ' this cast throw.
            Dim position = CType(serviceContainer.GetService(Of IViewController).Model, HDBPosition)

            Select Case position.Common.DesignCode

                Case "SWE"
                    ' GetType IsNot GetType compares exact runtime types, so even a subclass of
                    ' the wanted type is replaced by a new instance. On a match, the instance is
                    ' kept and only Init is called with the new method base.
                    If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculationSWE) Then
                        m_PerimeterCalculationWithInit = New PerimeterCalculationSWE(serviceContainer, dcmb)
                    Else
                        m_PerimeterCalculationWithInit.Init(dcmb)
                    End If

                ' Design code strings must match one of the listed literals exactly, and anything
                ' unlisted falls to Case Else and the general PerimeterCalculation.
                Case "SIA 262", "SIA 262 03"
                    If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculationSIA262) Then
                        m_PerimeterCalculationWithInit = New PerimeterCalculationSIA262(serviceContainer, dcmb)
                    Else
                        m_PerimeterCalculationWithInit.Init(dcmb)
                    End If
                Case "SIA 262:2013", "SIA 262:2013 03"
                    If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculationSIA2622013) Then
                        m_PerimeterCalculationWithInit = New PerimeterCalculationSIA2622013(serviceContainer, dcmb)
                    Else
                        m_PerimeterCalculationWithInit.Init(dcmb)
                    End If
                Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                    ' Within the ETA family, only ISEC uses the general calculation. Other
                    ' products get the angled-edge calculation, built from the PerimeterModel of
                    ' the method base, which is cast to DesignCodeCalculationBase and throws if it
                    ' is not one.
                    If position.Common.Product = EProduct.ISEC Then
                        If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculation) Then
                            m_PerimeterCalculationWithInit = New PerimeterCalculation(serviceContainer, dcmb)
                        Else
                            m_PerimeterCalculationWithInit.Init(dcmb)
                        End If
                    Else
                        If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculationAngledEdge) Then
                            m_PerimeterCalculationWithInit = New PerimeterCalculationAngledEdge(serviceContainer, CType(dcmb, DesignCodeCalculationBase).PerimeterModel)
                        Else
                            ' The angled-edge type is initialised with a perimeter model rather
                            ' than the method base, so the cast to it is needed to reach its Init
                            ' that takes a model.
                            CType(m_PerimeterCalculationWithInit, PerimeterCalculationAngledEdge).Init(CType(dcmb, DesignCodeCalculationBase).PerimeterModel)
                        End If
                    End If
                Case Else
                    If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculation) Then
                        m_PerimeterCalculationWithInit = New PerimeterCalculation(serviceContainer, dcmb)
                    Else
                        m_PerimeterCalculationWithInit.Init(dcmb)
                    End If
            End Select

        Else
            ' Without a design code method base, the strategy's perimeter model is used. If there
            ' is no model either, the cache is cleared and the method returns Nothing.
            Dim model = GetPerimeterModel(serviceContainer)
            If model Is Nothing Then
                m_PerimeterCalculationWithInit = Nothing
            Else
                If m_PerimeterCalculationWithInit Is Nothing OrElse m_PerimeterCalculationWithInit.GetType IsNot GetType(PerimeterCalculationAngledEdge) Then
                    m_PerimeterCalculationWithInit = New PerimeterCalculationAngledEdge(serviceContainer, model)
                Else
                    CType(m_PerimeterCalculationWithInit, PerimeterCalculationAngledEdge).Init(model)
                End If
            End If
        End If

        ' Callers receive the cached object itself, so a later call may re-initialise the very
        ' object they hold.
        Return m_PerimeterCalculationWithInit
    End Function

End Class
