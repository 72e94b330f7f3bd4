' Change-notifying visibility toggles for the 2D HDB graphic: plan, motion corridors, cut,
' reinforcement grid, perimeter and laying areas.
Imports System.ComponentModel

Public Interface IHDB2DGraphicController
    Inherits INotifyPropertyChanged

    Property PlanVisibility As Boolean
    Property PlanMotionCorridorsVisibility As Boolean
    Property CutVisibility As Boolean
    Property ReinforcementGridVisibility As Boolean
    Property PerimeterVisibility As Boolean
    Property PlanLayingAreasVisibility As Boolean

End Interface
