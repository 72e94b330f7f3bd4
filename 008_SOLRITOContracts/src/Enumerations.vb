''' <summary>Product family of a position.</summary>
Public Enum EProduct
    HDB
    FDB
    Pririra
    HDBV
    Standard
    Slab
    DKM
    ISEC
    HCC
    Latus
    BSFlex
    Fighter
    FZ
    GarageLift
    Doppelkopf
    eXtraMurEta
End Enum

Public Enum EPrintSubject
    Results
    PartsList
    OrderList
End Enum

''' <summary>
''' The case that decides the shear reinforcement. The HDB-Z printout names Static,
''' NonPredominantlyStatic (dynamic loads), Seismic and Minimum and prints nothing for the others:
''' None (the HDB kernel's start value, no other case set), Reinforcement (the HDB-Z kernel's start
''' value), AsC_for_Seismic_Design (the seismic steel replaces an area that no check asked for) and
''' Original_Vrdct_not_relevant (the seismic steel exceeds the area of the checks).
''' </summary>
Public Enum EDecisiveCalculation
    [Static]
    NonPredominantlyStatic
    Seismic
    Minimum
    None
    Reinforcement
    AsC_for_Seismic_Design
    Original_Vrdct_not_relevant
End Enum

Public Enum EDirectionOfLoad
    DownwardLoad
    UpwardLoad
End Enum

''' <summary>
''' The direction of the lattice girders (FDB) of a position: parallel or perpendicular to the
''' edge of the slab; the ...ToEdgeOfSlab names are the same two values.
''' </summary>
Public Enum ELatticeGirderDirection
    Parallel
    Perpendicular
    ParallelToEdgeOfSlab = Parallel
    PerpendicularToEdgeOfSlab = Perpendicular
End Enum

''' <summary>Where a vertical joint of the precast slab lies beside the column: free, or fixed at a side.</summary>
Public Enum EJointHorizontalAlignment
    Free
    Left
    Center
    Right
End Enum

''' <summary>Where a horizontal joint of the precast slab lies beside the column: free, or fixed at a side.</summary>
Public Enum EJointVerticalAlignment
    Free
    Top
    Center
    Bottom
End Enum

Public Enum EInputInclinationDiagonalBar
    Angle
    Height
End Enum

Public Enum ELatticeGriderType
    Type1
    Type3
    Type115
    Type116
    ' The against-shear input's names of the first two types.
    F = 0
    M = 1
    Z = 6
    ZT = 7
End Enum

Public Enum ESlabWidthOption
    None
    ' The 1 m strip with no edge distance, under the name each HDB-S kernel gives it.
    Exactly = 0
    KommaFestlegen = 0
    RestrictedAt1m = 0
    b1000 = 0
    ENDLESS = 0
    EstimatedByApplicationService = 3
    ActualWidth
    SlabWidth
    PositiveConstantValue
    RefAtBoxOuterEdge
    b600
    Verteilt
    EckverankerungMitundOhneHandausdaten
    Trapez
    LConsole
End Enum

Public Enum EValidationType
    [Error]
    Warning
    Note
End Enum

Public Enum ElementPlacing
    BoltDistance
    Crosswise
    Lengthwise
    Below
    Inside
End Enum

''' <summary>
''' OK: positions are made with the apply button, which adds a position or replaces the one of the
''' same number. NEW: with the separate new/copy position buttons; the model is always a position of
''' the project and the apply button renames and replaces the selected one.
''' </summary>
Public Enum ECreatePositionsWith
    OK
    [NEW]
End Enum

Public Enum ELoadOption
    LineLoad
    PointLoad
End Enum

Public Enum EHdbZArrangement
    Auto
    None
    简约
    简约对角线
    满布
    经济对角线
    ArrangementTangential
    ExternalDistribution
    ' The position's layout (elements on the column axes) and the one the required length is sought
    ' with (a smooth border) are 048's simple and full layouts.
    FixedAxis_HdbZOnAxis = 2
    Smooth_borderline_section = 4
    TWTIC_Combined = 10
    TWTIC_Staggered
    TWTIC_NotStaggered
End Enum

''' <summary>Lever-arm input of an HDB-S slab, bit flags that the input toggles.</summary>
Public Enum ESlabInputOption
    DMinus10 = 1
    Blanket = 1
    Z = 2
    Input = 2
End Enum

''' <summary>Grade of the reinforcing steel: fsd is 435 N/mm² for B500 and 609 N/mm² for B700.</summary>
Public Enum ESteelGrad
    B500
    B700
End Enum

Public Enum EMaterialCotOption
    UseInput
    EditOption
End Enum

''' <summary>The position's unit case (geometry case): its value is Common.UnitCase.</summary>
Public Enum EUnitCase
    Typ_1 = 1
    Typ_2 = 2
    Typ_3 = 3
    Typ_4 = 4
    Typ_5 = 5
    Typ_6 = 6
    Typ_7 = 7
    CRF3 = 8
    CRF4 = 9
    Typ_10 = 10
    Typ_11 = 11
    VectorBased = 101
End Enum

''' <summary>Inner perimeter option of a position on soil (InnerOptions); Auto, the default, is 0.</summary>
Public Enum EInnerSoilBearing
    Auto = 0
End Enum
