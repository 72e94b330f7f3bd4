Imports SellaVia.Measurement

Namespace HDBS
''' <summary>A position of the HDB-S family: a slab on a wall support, loaded from both sides.</summary>
Public Interface IPositionHDBS
    Inherits IBasePosition

    Shadows ReadOnly Property Geometry As IGeometry
    Shadows ReadOnly Property Common As ICommon
    ReadOnly Property Loads As ILoads
    ReadOnly Property Material As IMaterial
    ReadOnly Property AnchorConfig As IAnchorConfig

End Interface

Public Interface ILoads
    ReadOnly Property Left As ILoadValues
    ReadOnly Property Right As ILoadValues
End Interface

''' <summary>The loads on one side of the support.</summary>
Public Interface ILoadValues
    Property LoadOption As ELoadOption
    ReadOnly Property VEd As IMeasurementProperty(Of Lineload)
    ReadOnly Property LineGdQd As IMeasurementProperty(Of Lineload)
    ReadOnly Property PointGdQd As IMeasurementProperty(Of Pointload)
    ReadOnly Property DistributedGdQd As IMeasurementProperty(Of Distributedload)
    ReadOnly Property AreaLength As IMeasurementProperty(Of Linear)
    ReadOnly Property LineA As IMeasurementProperty(Of Linear)
    ReadOnly Property PointA As IMeasurementProperty(Of Linear)
    ReadOnly Property PointB As IMeasurementProperty(Of Linear)
    ReadOnly Property RequiredShearReinforcement As IMeasurementProperty(Of Surface)
End Interface

Public Interface IMaterial
    Property RhoL As Double
    Property CotTheta As Double
    Property CotThetaOption As EMaterialCotOption
    ''' <summary>The concrete grade's name, e.g. "C30/37".</summary>
    Property Concrete As String
    ''' <summary>Angle of the anchors to the slab plane.</summary>
    ReadOnly Property Alpha As IMeasurementProperty(Of Degree)
    ''' <summary>Ratio of the acting to the resisting bending moment (SIA 262).</summary>
    Property Md_MRd As Double
    ''' <summary>Largest grain of the aggregate.</summary>
    ReadOnly Property GrainSize As IMeasurementProperty(Of Linear)
    Property TransversReinforcementOption As EMaterialTransversReinforcement
    ''' <summary>Grade of the reinforcing steel (SIA 262:2013).</summary>
    Property Steel As ESteelGrad
    Property BendingReinforcementPlasticDeformation As Boolean
    ''' <summary>The bending reinforcement is laid in tiers (ETA-A).</summary>
    Property IsTieredReinforcement As Boolean
    ''' <summary>Aggregate options of the Norwegian annex (ETANOR).</summary>
    Property IsMaximumAggregateSizeD_maxLittle16mm As Boolean
    Property IsCourseAggregateAmountLittle50Procent As Boolean
    Property IsSoftRockAsCoarseAggregate As Boolean
End Interface
End Namespace
