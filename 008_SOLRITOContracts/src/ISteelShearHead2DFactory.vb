' Builds plan and cut pictures of a steel shear head for a viewport from its results, one picture
' per call.
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.ViewGraphic

Public Interface ISteelShearHead2DFactory
    Function createSteelShearHeadPlan(viewPort As vp_Viewport, results As ISteelShearHeadResults) As vp_PartPicture

    Function createSteelShearHeadCut(viewPort As vp_Viewport, results As ISteelShearHeadResults) As vp_PartPicture
End Interface
