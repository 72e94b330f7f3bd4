''' <summary>
''' Options for a reinforcement grid, built from element options of three kinds: single staves,
''' meshes and basic grids. Each kind derives from IReinforcementGridElementOptions, which adds XML
''' value persistence, a position from EnumDictionary and read-only type name and description
''' strings. IReinforcementGridOptions holds the list of element options together with NomCx and
''' NomCy, and can be cloned and persisted as XML. Mesh options point to mesh types only by the
''' String names XMeshType and YMeshType. A mesh type has a name and four bar lists, covering
''' horizontal, vertical and both kinds of edge bars, and each bar has a diameter, a distance and a
''' direction.
''' </summary>
Public Interface IReinforcementGridSingleStaveOptions
    Inherits IReinforcementGridElementOptions

    Property Diameter As Double
    Property IsDoubleStave As Boolean
    Property Direction As Double
    Property Distance As Double
    Property Count As Integer
    Property Position As Double

End Interface

Public Interface IReinforcementGridMeshOptions
    Inherits IReinforcementGridElementOptions

    Property XMeshType As String
    Property XOffsetX As Double
    Property XOffsetY As Double
    Property YMeshType As String
    Property YOffsetX As Double
    Property YOffsetY As Double
    Property Direction As Double
    Property LayerX As Integer
    Property LayerY As Integer
End Interface

Public Interface IReinforcementGridBasicGridOptions
    Inherits IReinforcementGridElementOptions
    Property XDiameter As Double
    Property XDistanceyY As Double
    Property XOffsetY As Double
    Property YDiameter As Double
    Property YDistanceyX As Double
    Property YOffsetX As Double
    Property IsDoubleStave As Boolean
    Property LayerX As Integer
    Property LayerY As Integer
End Interface

Public Interface IReinforcementGridElementOptions
    Inherits SellaVia.Data.IDataXMLValues
    Property ReinforcementElementPosition As EnumDictionary.ReinforcementElementPosition
    ReadOnly Property ElementType As String
    ReadOnly Property ElementType_Description As String
End Interface

Public Interface IReinforcementGridMeshBar
    Property Diameter As Double
    Property Distance As Double
    Property Direction As Double
End Interface

Public Interface IReinforcementGridMeshType
    Property MeshName As String
    Property MeshBarsHorizontal As List(Of IReinforcementGridMeshBar)
    Property MeshBarsVertical As List(Of IReinforcementGridMeshBar)
    Property MeshEdgeBarsHorizontal As List(Of IReinforcementGridMeshBar)
    Property MeshEdgeBarsVertical As List(Of IReinforcementGridMeshBar)
End Interface

Public Interface IReinforcementGridOptions
    Inherits SellaVia.Data.IDataXMLValues
    Inherits ICloneable
    ReadOnly Property ElementOptions As List(Of IReinforcementGridElementOptions)
    Property NomCx As Double
    Property NomCy As Double
End Interface
