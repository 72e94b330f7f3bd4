Imports System.ComponentModel.Design
Imports ASFrame.Extensions
Imports Pririra.Graphic2D
Imports Pririra.Graphic2D.Views
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SolritoZ.Graphic2D
Imports SellaVia.ViewGraphic

''' <summary>
''' Five 2D cut classes, one per steel shear head type (DURA, HSP, AN, DN and HN), all derived from
''' ASteelShearHeadCut. Each class has two constructors that do nothing but forward their arguments
''' to the base constructor: one passes an HDBPosition and one does not. DURA and HSP accept
''' ISteelShearHeadProfileProperties directly. AN, DN and HN accept a SteelShearHeadUProfile and
''' convert it to that interface before the base call, so the base receives the same argument types
''' for every head type. The caller chooses the head type by which class it constructs.
''' </summary>
Public Class SteelShearHeadDURA2DCut
   Inherits ASteelShearHeadCut
   ''' <summary>
   ''' withEventHandling is passed to the base unchanged. Whether the cut reacts to events is
   ''' decided there.
   ''' </summary>
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal profileProperties As ISteelShearHeadProfileProperties,
                  withEventHandling As Boolean)
      ' Nothing runs after the base call and the class declares no fields, so all state the cut
      ' holds after construction comes from the base constructor.
      MyBase.New(viewPort, serviceContainer, profile, profileProperties, withEventHandling)
   End Sub
   ''' <summary>
   ''' Use this overload when the cut must be placed at a given position.
   ''' </summary>
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal profileProperties As ISteelShearHeadProfileProperties,
                  ByVal position As HDBPosition,
                  withEventHandling As Boolean)
      ' Forwards the position to the base. The other overload leaves the position to the base
      ' constructor.
      MyBase.New(viewPort, serviceContainer, profile, profileProperties, position, withEventHandling)
   End Sub

   Protected Overrides Sub setGraphic(ByVal profile As SteelShearHeadProfile, ByVal profileProperties As ISteelShearHeadProfileProperties)

   End Sub
End Class
''' <summary>
''' Cut for the HSP head. Its constructors match the DURA ones parameter for parameter, take the
''' profile properties directly, and add no code of their own.
''' </summary>
Public Class SteelShearHeadHSP2DCut
   Inherits ASteelShearHeadCut
   ''' <summary>
   ''' This overload has no HDBPosition, for callers that do not place the cut themselves.
   ''' </summary>
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal profileProperties As ISteelShearHeadProfileProperties,
                  withEventHandling As Boolean)
      MyBase.New(viewPort, serviceContainer, profile, profileProperties, withEventHandling)
   End Sub
   ''' <summary>
   ''' This overload forwards the HDBPosition to the base unchanged, together with the other
   ''' arguments in the same order.
   ''' </summary>
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal profileProperties As ISteelShearHeadProfileProperties,
                  ByVal position As HDBPosition,
                  withEventHandling As Boolean)
      MyBase.New(viewPort, serviceContainer, profile, profileProperties, position, withEventHandling)
   End Sub

   Protected Overrides Sub setGraphic(ByVal profile As SteelShearHeadProfile, ByVal profileProperties As ISteelShearHeadProfileProperties)

   End Sub
End Class
''' <summary>
''' Cut for the AN head. Callers pass a SteelShearHeadUProfile, which both constructors convert to
''' ISteelShearHeadProfileProperties before calling the base.
''' </summary>
Public Class SteelShearHeadAN2DCut
   Inherits ASteelShearHeadCut
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal uProfile As SteelShearHeadUProfile,
                  withEventHandling As Boolean)
      ' The U profile is handed to the base as its properties interface. AN, DN and HN cuts
      ' take a U profile, while DURA and HSP take the properties directly.
      MyBase.New(viewPort, serviceContainer, profile, CType(uProfile, ISteelShearHeadProfileProperties), withEventHandling)
   End Sub
   ''' <summary>
   ''' Same as the first overload, with the position also passed through to the base.
   ''' </summary>
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal uProfile As SteelShearHeadUProfile,
                  ByVal position As HDBPosition,
                  withEventHandling As Boolean)
      ' Same conversion as in the first overload. A uProfile of Nothing reaches the base as
      ' Nothing, because converting Nothing with CType to an interface type yields Nothing.
      MyBase.New(viewPort, serviceContainer, profile, CType(uProfile, ISteelShearHeadProfileProperties), position, withEventHandling)
   End Sub

   Protected Overrides Sub setGraphic(ByVal profile As SteelShearHeadProfile, ByVal profileProperties As ISteelShearHeadProfileProperties)

   End Sub
End Class
''' <summary>
''' Cut for the DN head. It has the same shape as the AN cut and differs from it only in its class
''' name.
''' </summary>
Public Class SteelShearHeadDN2DCut
   Inherits ASteelShearHeadCut
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal uProfile As SteelShearHeadUProfile,
                  withEventHandling As Boolean)
      ' CType makes the conversion from the U profile class to the interface parameter of the base
      ' constructor explicit.
      MyBase.New(viewPort, serviceContainer, profile, CType(uProfile, ISteelShearHeadProfileProperties), withEventHandling)
   End Sub
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal uProfile As SteelShearHeadUProfile,
                  ByVal position As HDBPosition,
                  withEventHandling As Boolean)
      ' The argument order follows the base signature: profile, properties, position, then the
      ' event flag.
      MyBase.New(viewPort, serviceContainer, profile, CType(uProfile, ISteelShearHeadProfileProperties), position, withEventHandling)
   End Sub

   Protected Overrides Sub setGraphic(ByVal profile As SteelShearHeadProfile, ByVal profileProperties As ISteelShearHeadProfileProperties)

   End Sub
End Class
''' <summary>
''' Cut for the HN head, built the same way as the AN and DN cuts, with the U profile converted
''' before each base call.
''' </summary>
Public Class SteelShearHeadHN2DCut
   Inherits ASteelShearHeadCut
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal uProfile As SteelShearHeadUProfile,
                  withEventHandling As Boolean)
      MyBase.New(viewPort, serviceContainer, profile, CType(uProfile, ISteelShearHeadProfileProperties), withEventHandling)
   End Sub
   ''' <summary>
   ''' This overload is the same as the one above with the position added. The position is passed
   ''' through without any check here.
   ''' </summary>
   Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService,
                  ByVal profile As SteelShearHeadProfile,
                  ByVal uProfile As SteelShearHeadUProfile,
                  ByVal position As HDBPosition,
                  withEventHandling As Boolean)
      MyBase.New(viewPort, serviceContainer, profile, CType(uProfile, ISteelShearHeadProfileProperties), position, withEventHandling)
   End Sub

   Protected Overrides Sub setGraphic(ByVal profile As SteelShearHeadProfile, ByVal profileProperties As ISteelShearHeadProfileProperties)

   End Sub
End Class
