' Perimeter calculation that reuses the inherited geometry unchanged and adds only two overrides.
' SetUiPerimeter fetches the active design-code object from the calculation service, prepares the
' perimeter input values and hands over to the base SetUiPerimeter. The tangent calculation for
' rectangular openings measures from the opening's lower-left corner, derived from its centre and
' size in mm.
Imports SOLRITO.Contracts
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Project
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports ASFrame.Extensions

Public Class PerimeterCalculationSIA2622013
    Inherits PerimeterCalculation

    '------------------------------------------------------
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal designCodeCalculation As DesignCodeMethodBase)
        MyBase.New(serviceContainer, designCodeCalculation)
    End Sub

    '------------------------------------------------------
    Private Function GetDesignCodeMethodBase() As DesignCodeMethodBase
        ' Uses the strategy itself if it is a DesignCodeMethodBase, otherwise the selected variant
        ' of a variants calculation. Anything else, or no service at all, gives Nothing.
        Dim CalculationService As ICalculationService = m_serviceContainer.GetService(Of ICalculationService)()
        If CalculationService IsNot Nothing Then
            If TypeOf CalculationService.CalculationStrategy Is DesignCodeMethodBase Then
                Return CType(CalculationService.CalculationStrategy, DesignCodeMethodBase)
            ElseIf TypeOf CalculationService.CalculationStrategy Is IDesignCodeVariantsCalculation Then
                Return CType(CType(CalculationService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, DesignCodeMethodBase)
            End If
        End If
        Return Nothing
    End Function

    '-------------------------------------------------------
    Public Overrides Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal affin As Boolean)
        m_designCodeCalculation = GetDesignCodeMethodBase()
        If m_designCodeCalculation Is Nothing Then Exit Sub

        ' Both steps must come before the base call so that it works with the refreshed
        ' m_designCodeCalculation and perimeter values.
        Call SetValuesForCalculationOfPerimeter()
        Call MyBase.SetUiPerimeter(id, ls, affin)

    End Sub 'SetUiPerimeter

    '--------------------------------------------------------------------------

    Protected Overrides Sub Calculation_TangentToRectangleOpening(opening As Opening, ByRef nP1 As PointD, ByRef nP2 As PointD)
        ' The centre xs, ys is shifted by half of dx and dy to get the lower-left corner, and the
        ' tangent points seen from the origin come back through nP1 and nP2.
        SellaVia.Math.Geo.TangentToRectangle(New PointD(0, 0), opening.xs(mm) - opening.dx(mm) / 2, opening.ys(mm) - opening.dy(mm) / 2, opening.dx(mm), opening.dy(mm), nP1, nP2)
    End Sub

End Class 'PerimeterCalculationSIA2622013
