Imports System.Text
Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

Namespace HDBS

    ''' <summary>
    ''' Slab and wall support of an HDB-S position; their changes are passed on as they are raised
    ''' ("Slab.H", "Support.T", ...).
    ''' </summary>
    <Serializable>
    Public Class Geometry
        Inherits PositionPart
        Implements Contracts.HDBS.IGeometry

        ''' <summary>
        ''' The slab and the support are created with the geometry and never replaced, so the
        ''' handlers hooked in the constructor stay valid for the whole life of the geometry.
        ''' </summary>
        Private ReadOnly m_slab As New Slab
        Private ReadOnly m_support As New Support

        ''' <summary>
        ''' Both children are hooked to Forward here in the constructor, and nowhere else in this
        ''' code. Their changes therefore reach the listeners of the geometry only through these two
        ''' lines.
        ''' </summary>
        Public Sub New()
            MyBase.New("Geometry")
            AddHandler m_slab.PropertyChanged, AddressOf Forward
            AddHandler m_support.PropertyChanged, AddressOf Forward
        End Sub

        ''' <summary>
        ''' Each call returns the same Slab instance, typed as the HDB-S interface. Changes made
        ''' through it reach the handler hooked in the constructor.
        ''' </summary>
        Public ReadOnly Property Slab As Contracts.HDBS.ISlab Implements Contracts.HDBS.IGeometry.Slab
            Get
                Return m_slab
            End Get
        End Property

        Public ReadOnly Property Support As Contracts.HDBS.ISupport Implements Contracts.HDBS.IGeometry.Support
            Get
                Return m_support
            End Get
        End Property

        ''' <summary>An HDB-S position has no column and no stud rail slab.</summary>
        Private ReadOnly Property BaseSlab As Contracts.ISlab Implements IBaseGeometry.Slab
            Get
                ' Callers reading through IBaseGeometry get Nothing for the stud rail slab of an
                ' HDB-S geometry and have to check for it.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The column is Nothing for the same reason, so code shared with column positions must not
        ''' assume a column exists.
        ''' </summary>
        Private ReadOnly Property BaseColumn As IColumn Implements IBaseGeometry.Column
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' TryCast gives Nothing for an IGeometry that is not a PositionPart, and the comparison
        ''' itself is left to PositionPart.Equals.
        ''' </summary>
        Public Overloads Function Equals(geometry As Contracts.HDBS.IGeometry) As Boolean Implements Contracts.HDBS.IGeometry.Equals
            Return MyBase.Equals(TryCast(geometry, PositionPart))
        End Function

        ''' <summary>
        ''' The two fragments are wrapped in Slab and Support elements, so that SetXMLValues can
        ''' find each one by name with SelectSingleNode.
        ''' </summary>
        Public Overrides Function GetXMLValues() As String
            Return "<Slab>" & m_slab.GetXMLValues() & "</Slab><Support>" & m_support.GetXMLValues() & "</Support>"
        End Function

        ''' <summary>
        ''' When a child element is missing, SelectSingleNode gives Nothing, and the SetXMLValues of
        ''' that child returns at once. The child then keeps its current values.
        ''' </summary>
        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            m_slab.SetXMLValues(xmlNode.SelectSingleNode("Slab"))
            m_support.SetXMLValues(xmlNode.SelectSingleNode("Support"))
        End Sub

    End Class

    ''' <summary>
    ''' The slab on the wall: effective width, thickness, static heights, lever arm and covers.
    ''' Changes are raised as "Slab.Name".
    ''' </summary>
    <Serializable>
    Public Class Slab
        Inherits PositionPart
        Implements Contracts.HDBS.ISlab

        ''' <summary>
        ''' SlabType and SlabWidthOption start at the zero member of their enums; the input option
        ''' for Z starts at DMinus10.
        ''' </summary>
        Private m_slabType As EnumDictionary.SlabTyp
        Private m_inputOptions As ESlabInputOption = ESlabInputOption.DMinus10
        Private m_slabWidthOption As ESlabWidthOption

        ''' <summary>
        ''' The defaults in mm fit together: with H = 250 and D = Dy = 210, H - D = 40 mm. Z = 189
        ''' is numerically 0.9 × 210, and both covers are 30 mm. The names given here are the same
        ''' keys that Lengths uses for the XML.
        ''' </summary>
        Public Sub New()
            MyBase.New("Slab")
            Beff = NewMeasurement("Beff", 1000, Linear.mm)
            H = NewMeasurement("H", 250, Linear.mm)
            D = NewMeasurement("D", 210, Linear.mm)
            Dy = NewMeasurement("Dy", 210, Linear.mm)
            Z = NewMeasurement("Z", 189, Linear.mm)
            Co = NewMeasurement("Co", 30, Linear.mm)
            Cu = NewMeasurement("Cu", 30, Linear.mm)
        End Sub

        Public Property SlabType As EnumDictionary.SlabTyp Implements IBaseSlab.SlabType
            Get
                Return m_slabType
            End Get
            Set(value As EnumDictionary.SlabTyp)
                ' The change is passed on under the short name, just as for the other fields of
                ' this class.
                SetValue(m_slabType, value, "SlabType")
            End Set
        End Property

        ''' <summary>How the lever arm Z is given.</summary>
        Public Property InputOptions As ESlabInputOption Implements Contracts.HDBS.ISlab.InputOptions
            Get
                Return m_inputOptions
            End Get
            Set(value As ESlabInputOption)
                SetValue(m_inputOptions, value, "InputOptions")
            End Set
        End Property

        Public Property SlabWidthOption As ESlabWidthOption Implements Contracts.HDBS.ISlab.SlabWidthOption
            Get
                Return m_slabWidthOption
            End Get
            Set(value As ESlabWidthOption)
                SetValue(m_slabWidthOption, value, "SlabWidthOption")
            End Set
        End Property

        ''' <summary>
        ''' These read-only auto-properties are set only in the constructor. The measurement objects
        ''' stay the same, and their values change through their unit indexer, for example
        ''' H(Linear.mm) = 300.
        ''' </summary>
        Public ReadOnly Property Beff As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ISlab.Beff
        Public ReadOnly Property H As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ISlab.H
        Public ReadOnly Property D As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ISlab.D
        Public ReadOnly Property Dy As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ISlab.Dy
        Public ReadOnly Property Z As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ISlab.Z
        Public ReadOnly Property Co As IMeasurementProperty(Of Linear) Implements IBaseSlab.Co
        Public ReadOnly Property Cu As IMeasurementProperty(Of Linear) Implements IBaseSlab.Cu

        ''' <summary>
        ''' The three enums are written first, and then every entry of Lengths in mm. Because the
        ''' same dictionary drives both directions, a length added to Lengths is saved and loaded
        ''' without further changes.
        ''' </summary>
        Public Overrides Function GetXMLValues() As String
            Dim sb As New StringBuilder
            sb.Append(ValueString("SlabType", m_slabType))
            sb.Append(ValueString("InputOptions", m_inputOptions))
            sb.Append(ValueString("SlabWidthOption", m_slabWidthOption))
            For Each pair In Lengths()
                sb.Append(ValueString(pair.Key, pair.Value(Linear.mm)))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' The enums go straight into their fields, while the lengths go through the unit indexer
        ''' of their properties. Each read passes the current value as its fallback, so a missing
        ''' element keeps that value.
        ''' </summary>
        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            m_slabType = ReadValue(xmlNode, "SlabType", m_slabType)
            m_inputOptions = ReadValue(xmlNode, "InputOptions", m_inputOptions)
            m_slabWidthOption = ReadValue(xmlNode, "SlabWidthOption", m_slabWidthOption)
            For Each pair In Lengths()
                pair.Value(Linear.mm) = ReadValue(xmlNode, pair.Key, pair.Value(Linear.mm))
            Next
        End Sub

        ''' <summary>
        ''' A new dictionary is built on every call; it maps each XML key to its measurement
        ''' property. Both GetXMLValues and SetXMLValues use it, so the keys cannot drift apart
        ''' between writing and reading.
        ''' </summary>
        Private Function Lengths() As Dictionary(Of String, IMeasurementProperty(Of Linear))
            Return New Dictionary(Of String, IMeasurementProperty(Of Linear)) From {
                {"Beff", Beff}, {"H", H}, {"D", D}, {"Dy", Dy}, {"Z", Z}, {"Co", Co}, {"Cu", Cu}}
        End Function

    End Class

    ''' <summary>The wall the slab rests on; a change of its thickness is raised as "Support.T".</summary>
    <Serializable>
    Public Class Support
        Inherits PositionPart
        Implements Contracts.HDBS.ISupport

        ''' <summary>
        ''' The wall thickness starts at 250 mm, the same value as the default slab thickness H.
        ''' </summary>
        Public Sub New()
            MyBase.New("Support")
            T = NewMeasurement("T", 250, Linear.mm)
        End Sub

        Public ReadOnly Property T As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ISupport.T

        Public Overrides Function GetXMLValues() As String
            ' The thickness is always stored in mm, whatever unit the caller shows.
            Return ValueString("T", T(Linear.mm))
        End Function

        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            ' A missing T element keeps the current thickness, because the current mm value is
            ' passed as the fallback.
            T(Linear.mm) = ReadValue(xmlNode, "T", T(Linear.mm))
        End Sub

    End Class

    ''' <summary>The loads on the two sides of the support; their changes are passed on as they are raised.</summary>
    <Serializable>
    Public Class Loads
        Inherits PositionPart
        Implements Contracts.HDBS.ILoads

        ''' <summary>
        ''' The two sides are created with the object and never replaced, so their handlers stay
        ''' hooked for its whole life.
        ''' </summary>
        Private ReadOnly m_left As New LoadValues
        Private ReadOnly m_right As New LoadValues

        Public Sub New()
            MyBase.New("Loads")
            ' Changes of both sides are passed on through Forward. Since both sides have the same
            ' part name, a listener can tell left from right only by the sender.
            AddHandler m_left.PropertyChanged, AddressOf Forward
            AddHandler m_right.PropertyChanged, AddressOf Forward
        End Sub

        Public ReadOnly Property Left As Contracts.HDBS.ILoadValues Implements Contracts.HDBS.ILoads.Left
            Get
                Return m_left
            End Get
        End Property

        Public ReadOnly Property Right As Contracts.HDBS.ILoadValues Implements Contracts.HDBS.ILoads.Right
            Get
                Return m_right
            End Get
        End Property

        Public Overrides Function GetXMLValues() As String
            ' Each side is wrapped in its own element, because both sides write the same element
            ' names inside it.
            Return "<Left>" & m_left.GetXMLValues() & "</Left><Right>" & m_right.GetXMLValues() & "</Right>"
        End Function

        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            ' A missing Left or Right element keeps that side as it is, because SetXMLValues of
            ' LoadValues returns on Nothing.
            m_left.SetXMLValues(xmlNode.SelectSingleNode("Left"))
            m_right.SetXMLValues(xmlNode.SelectSingleNode("Right"))
        End Sub

    End Class

    ''' <summary>
    ''' The loads on one side: support force VEd, a line or point load at its distance, the area
    ''' load, and the required shear reinforcement over its length. Both sides raise their changes
    ''' as "Loads.Name"; the sender tells the side.
    ''' </summary>
    <Serializable>
    Public Class LoadValues
        Inherits PositionPart
        Implements Contracts.HDBS.ILoadValues

        ''' <summary>
        ''' LoadOption starts at the zero member of ELoadOption.
        ''' </summary>
        Private m_loadOption As ELoadOption

        ''' <summary>
        ''' Every load value starts at 0. VEd and the line load are kept in kN/m, the point load in
        ''' kN, the area load in kN/m², the lengths and distances in mm, and the reinforcement area
        ''' in mm².
        ''' </summary>
        Public Sub New()
            MyBase.New("Loads")
            VEd = NewMeasurement("VEd", 0, Lineload.kN_m)
            LineGdQd = NewMeasurement("LineGdQd", 0, Lineload.kN_m)
            PointGdQd = NewMeasurement("PointGdQd", 0, Pointload.kN)
            DistributedGdQd = NewMeasurement("DistributedGdQd", 0, Distributedload.kN_m2)
            AreaLength = NewMeasurement("AreaLength", 0, Linear.mm)
            LineA = NewMeasurement("LineA", 0, Linear.mm)
            PointA = NewMeasurement("PointA", 0, Linear.mm)
            PointB = NewMeasurement("PointB", 0, Linear.mm)
            RequiredShearReinforcement = NewMeasurement("RequiredShearReinforcement", 0, Surface.mm2)
        End Sub

        Public Property LoadOption As ELoadOption Implements Contracts.HDBS.ILoadValues.LoadOption
            Get
                Return m_loadOption
            End Get
            Set(value As ELoadOption)
                SetValue(m_loadOption, value, "LoadOption")
            End Set
        End Property

        Public ReadOnly Property VEd As IMeasurementProperty(Of Lineload) Implements Contracts.HDBS.ILoadValues.VEd
        Public ReadOnly Property LineGdQd As IMeasurementProperty(Of Lineload) Implements Contracts.HDBS.ILoadValues.LineGdQd
        Public ReadOnly Property PointGdQd As IMeasurementProperty(Of Pointload) Implements Contracts.HDBS.ILoadValues.PointGdQd
        Public ReadOnly Property DistributedGdQd As IMeasurementProperty(Of Distributedload) Implements Contracts.HDBS.ILoadValues.DistributedGdQd
        Public ReadOnly Property AreaLength As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ILoadValues.AreaLength
        Public ReadOnly Property LineA As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ILoadValues.LineA
        Public ReadOnly Property PointA As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ILoadValues.PointA
        Public ReadOnly Property PointB As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.ILoadValues.PointB
        Public ReadOnly Property RequiredShearReinforcement As IMeasurementProperty(Of Surface) Implements Contracts.HDBS.ILoadValues.RequiredShearReinforcement

        ''' <summary>
        ''' Each value is written as a plain number in a fixed unit, and SetXMLValues reads it back
        ''' in the same unit. For example, VEd = 50 kN/m is saved as 50 and read back into
        ''' VEd(Lineload.kN_m). If the unit is changed on only one side, saved files come back
        ''' scaled.
        ''' </summary>
        Public Overrides Function GetXMLValues() As String
            Dim sb As New StringBuilder
            sb.Append(ValueString("LoadOption", m_loadOption))
            sb.Append(ValueString("VEd", VEd(Lineload.kN_m)))
            sb.Append(ValueString("LineGdQd", LineGdQd(Lineload.kN_m)))
            sb.Append(ValueString("PointGdQd", PointGdQd(Pointload.kN)))
            sb.Append(ValueString("DistributedGdQd", DistributedGdQd(Distributedload.kN_m2)))
            sb.Append(ValueString("AreaLength", AreaLength(Linear.mm)))
            sb.Append(ValueString("LineA", LineA(Linear.mm)))
            sb.Append(ValueString("PointA", PointA(Linear.mm)))
            sb.Append(ValueString("PointB", PointB(Linear.mm)))
            sb.Append(ValueString("RequiredShearReinforcement", RequiredShearReinforcement(Surface.mm2)))
            Return sb.ToString()
        End Function

        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            ' The enum goes straight into its field, while every measurement goes through its unit
            ' indexer with the current value as the fallback.
            m_loadOption = ReadValue(xmlNode, "LoadOption", m_loadOption)
            VEd(Lineload.kN_m) = ReadValue(xmlNode, "VEd", VEd(Lineload.kN_m))
            LineGdQd(Lineload.kN_m) = ReadValue(xmlNode, "LineGdQd", LineGdQd(Lineload.kN_m))
            PointGdQd(Pointload.kN) = ReadValue(xmlNode, "PointGdQd", PointGdQd(Pointload.kN))
            DistributedGdQd(Distributedload.kN_m2) = ReadValue(xmlNode, "DistributedGdQd", DistributedGdQd(Distributedload.kN_m2))
            AreaLength(Linear.mm) = ReadValue(xmlNode, "AreaLength", AreaLength(Linear.mm))
            LineA(Linear.mm) = ReadValue(xmlNode, "LineA", LineA(Linear.mm))
            PointA(Linear.mm) = ReadValue(xmlNode, "PointA", PointA(Linear.mm))
            PointB(Linear.mm) = ReadValue(xmlNode, "PointB", PointB(Linear.mm))
            RequiredShearReinforcement(Surface.mm2) = ReadValue(xmlNode, "RequiredShearReinforcement", RequiredShearReinforcement(Surface.mm2))
        End Sub

    End Class

    ''' <summary>
    ''' Concrete, reinforcement and aggregate of an HDB-S position. Changes are raised as
    ''' "Material.Name".
    ''' </summary>
    <Serializable>
    Public Class Material
        Inherits PositionPart
        Implements Contracts.HDBS.IMaterial

        ''' <summary>
        ''' RhoL starts at 0 percent.
        ''' </summary>
        Private m_rhoL As Double
        ' 1.2 is the lowest cot theta that every validation kernel allows (EC2 and ETA from 1.2,
        ' ETAA up to 1.667); the validation checks it on every ETA position, also on those of HDB.
        Private m_cotTheta As Double = 1.2
        ''' <summary>
        ''' The cot theta option starts as EditOption, together with the value 1.2 above.
        ''' </summary>
        Private m_cotThetaOption As EMaterialCotOption = EMaterialCotOption.EditOption
        Private m_concrete As String = String.Empty
        ''' <summary>
        ''' The ratio Md_MRd starts at 1.0.
        ''' </summary>
        Private m_md_MRd As Double = 1.0
        Private m_transversReinforcementOption As Contracts.HDBS.EMaterialTransversReinforcement
        Private m_steel As ESteelGrad
        Private m_bendingReinforcementPlasticDeformation As Boolean
        Private m_isTieredReinforcement As Boolean
        Private m_isMaximumAggregateSizeD_maxLittle16mm As Boolean
        Private m_isCourseAggregateAmountLittle50Procent As Boolean
        Private m_isSoftRockAsCoarseAggregate As Boolean

        ''' <summary>
        ''' The angle Alpha starts at 90 degrees and the grain size at 16 mm.
        ''' </summary>
        Public Sub New()
            MyBase.New("Material")
            Alpha = NewMeasurement("Alpha", 90, Degree.DEG)
            GrainSize = NewMeasurement("GrainSize", 16, Linear.mm)
        End Sub

        ''' <summary>Ratio of the bending reinforcement in percent.</summary>
        Public Property RhoL As Double Implements Contracts.HDBS.IMaterial.RhoL
            Get
                Return m_rhoL
            End Get
            Set(value As Double)
                SetValue(m_rhoL, value, "RhoL")
            End Set
        End Property

        Public Property CotTheta As Double Implements Contracts.HDBS.IMaterial.CotTheta
            Get
                Return m_cotTheta
            End Get
            Set(value As Double)
                ' SetValue stores the value as given under the name "CotTheta".
                SetValue(m_cotTheta, value, "CotTheta")
            End Set
        End Property

        Public Property CotThetaOption As EMaterialCotOption Implements Contracts.HDBS.IMaterial.CotThetaOption
            Get
                Return m_cotThetaOption
            End Get
            Set(value As EMaterialCotOption)
                SetValue(m_cotThetaOption, value, "CotThetaOption")
            End Set
        End Property

        Public Property Concrete As String Implements Contracts.HDBS.IMaterial.Concrete
            Get
                Return m_concrete
            End Get
            Set(value As String)
                ' Nothing is turned into an empty string, so Concrete never returns Nothing to its
                ' readers.
                SetValue(m_concrete, If(value, String.Empty), "Concrete")
            End Set
        End Property

        Public ReadOnly Property Alpha As IMeasurementProperty(Of Degree) Implements Contracts.HDBS.IMaterial.Alpha

        Public Property Md_MRd As Double Implements Contracts.HDBS.IMaterial.Md_MRd
            Get
                Return m_md_MRd
            End Get
            Set(value As Double)
                SetValue(m_md_MRd, value, "Md_MRd")
            End Set
        End Property

        Public ReadOnly Property GrainSize As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.IMaterial.GrainSize

        Public Property TransversReinforcementOption As Contracts.HDBS.EMaterialTransversReinforcement Implements Contracts.HDBS.IMaterial.TransversReinforcementOption
            Get
                Return m_transversReinforcementOption
            End Get
            Set(value As Contracts.HDBS.EMaterialTransversReinforcement)
                SetValue(m_transversReinforcementOption, value, "TransversReinforcementOption")
            End Set
        End Property

        Public Property Steel As ESteelGrad Implements Contracts.HDBS.IMaterial.Steel
            Get
                Return m_steel
            End Get
            Set(value As ESteelGrad)
                SetValue(m_steel, value, "Steel")
            End Set
        End Property

        Public Property BendingReinforcementPlasticDeformation As Boolean Implements Contracts.HDBS.IMaterial.BendingReinforcementPlasticDeformation
            Get
                Return m_bendingReinforcementPlasticDeformation
            End Get
            Set(value As Boolean)
                SetValue(m_bendingReinforcementPlasticDeformation, value, "BendingReinforcementPlasticDeformation")
            End Set
        End Property

        Public Property IsTieredReinforcement As Boolean Implements Contracts.HDBS.IMaterial.IsTieredReinforcement
            Get
                Return m_isTieredReinforcement
            End Get
            Set(value As Boolean)
                SetValue(m_isTieredReinforcement, value, "IsTieredReinforcement")
            End Set
        End Property

        Public Property IsMaximumAggregateSizeD_maxLittle16mm As Boolean Implements Contracts.HDBS.IMaterial.IsMaximumAggregateSizeD_maxLittle16mm
            Get
                Return m_isMaximumAggregateSizeD_maxLittle16mm
            End Get
            Set(value As Boolean)
                SetValue(m_isMaximumAggregateSizeD_maxLittle16mm, value, "IsMaximumAggregateSizeD_maxLittle16mm")
            End Set
        End Property

        Public Property IsCourseAggregateAmountLittle50Procent As Boolean Implements Contracts.HDBS.IMaterial.IsCourseAggregateAmountLittle50Procent
            Get
                Return m_isCourseAggregateAmountLittle50Procent
            End Get
            Set(value As Boolean)
                SetValue(m_isCourseAggregateAmountLittle50Procent, value, "IsCourseAggregateAmountLittle50Procent")
            End Set
        End Property

        Public Property IsSoftRockAsCoarseAggregate As Boolean Implements Contracts.HDBS.IMaterial.IsSoftRockAsCoarseAggregate
            Get
                Return m_isSoftRockAsCoarseAggregate
            End Get
            Set(value As Boolean)
                SetValue(m_isSoftRockAsCoarseAggregate, value, "IsSoftRockAsCoarseAggregate")
            End Set
        End Property

        ''' <summary>
        ''' Alpha is written in degrees and GrainSize in mm, and SetXMLValues reads them back in the
        ''' same units. The plain fields are written as they are held.
        ''' </summary>
        Public Overrides Function GetXMLValues() As String
            Dim sb As New StringBuilder
            sb.Append(ValueString("RhoL", m_rhoL))
            sb.Append(ValueString("CotTheta", m_cotTheta))
            sb.Append(ValueString("CotThetaOption", m_cotThetaOption))
            sb.Append(ValueString("Concrete", m_concrete))
            sb.Append(ValueString("Alpha", Alpha(Degree.DEG)))
            sb.Append(ValueString("Md_MRd", m_md_MRd))
            sb.Append(ValueString("GrainSize", GrainSize(Linear.mm)))
            sb.Append(ValueString("TransversReinforcementOption", m_transversReinforcementOption))
            sb.Append(ValueString("Steel", m_steel))
            sb.Append(ValueString("BendingReinforcementPlasticDeformation", m_bendingReinforcementPlasticDeformation))
            sb.Append(ValueString("IsTieredReinforcement", m_isTieredReinforcement))
            sb.Append(ValueString("IsMaximumAggregateSizeD_maxLittle16mm", m_isMaximumAggregateSizeD_maxLittle16mm))
            sb.Append(ValueString("IsCourseAggregateAmountLittle50Procent", m_isCourseAggregateAmountLittle50Procent))
            sb.Append(ValueString("IsSoftRockAsCoarseAggregate", m_isSoftRockAsCoarseAggregate))
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Most fields are set directly and not through their properties; only Alpha and GrainSize
        ''' go through their unit indexers. Each read passes the current value as its fallback.
        ''' </summary>
        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            m_rhoL = ReadValue(xmlNode, "RhoL", m_rhoL)
            m_cotTheta = ReadValue(xmlNode, "CotTheta", m_cotTheta)
            m_cotThetaOption = ReadValue(xmlNode, "CotThetaOption", m_cotThetaOption)
            m_concrete = ReadValue(xmlNode, "Concrete", m_concrete)
            Alpha(Degree.DEG) = ReadValue(xmlNode, "Alpha", Alpha(Degree.DEG))
            m_md_MRd = ReadValue(xmlNode, "Md_MRd", m_md_MRd)
            GrainSize(Linear.mm) = ReadValue(xmlNode, "GrainSize", GrainSize(Linear.mm))
            m_transversReinforcementOption = ReadValue(xmlNode, "TransversReinforcementOption", m_transversReinforcementOption)
            m_steel = ReadValue(xmlNode, "Steel", m_steel)
            m_bendingReinforcementPlasticDeformation = ReadValue(xmlNode, "BendingReinforcementPlasticDeformation", m_bendingReinforcementPlasticDeformation)
            m_isTieredReinforcement = ReadValue(xmlNode, "IsTieredReinforcement", m_isTieredReinforcement)
            m_isMaximumAggregateSizeD_maxLittle16mm = ReadValue(xmlNode, "IsMaximumAggregateSizeD_maxLittle16mm", m_isMaximumAggregateSizeD_maxLittle16mm)
            m_isCourseAggregateAmountLittle50Procent = ReadValue(xmlNode, "IsCourseAggregateAmountLittle50Procent", m_isCourseAggregateAmountLittle50Procent)
            m_isSoftRockAsCoarseAggregate = ReadValue(xmlNode, "IsSoftRockAsCoarseAggregate", m_isSoftRockAsCoarseAggregate)
        End Sub

    End Class

    ''' <summary>
    ''' The anchors: diameter Da (NaN = chosen by the calculation), spacings Sa and Sb, how they are
    ''' given, alignment and the largest number per element. Changes are raised as
    ''' "AnchorConfig.Name".
    ''' </summary>
    <Serializable>
    Public Class AnchorConfig
        Inherits PositionPart
        Implements Contracts.HDBS.IAnchorConfig

        ''' <summary>
        ''' The default joins AutoA and AutoB with Or, so both flags are set at once. A test for
        ''' either flag finds it set on a new anchor configuration.
        ''' </summary>
        Private m_inputOptions As Contracts.HDBS.EAnchorInputOption = Contracts.HDBS.EAnchorInputOption.AutoA Or Contracts.HDBS.EAnchorInputOption.AutoB
        Private m_alignment As Contracts.HDBS.EAnchorAlignment
        ''' <summary>
        ''' At most 6 anchors per element, unless a value is set or loaded.
        ''' </summary>
        Private m_maxAnchorCount As Integer = 6

        Public Sub New()
            MyBase.New("AnchorConfig")
            Da = NewMeasurement("Da", Double.NaN, Linear.mm)
            ' The spacings Sa and Sb start at 0 mm.
            Sa = NewMeasurement("Sa", 0, Linear.mm)
            Sb = NewMeasurement("Sb", 0, Linear.mm)
        End Sub

        ''' <summary>
        ''' These measurement objects are set once in the constructor; only their values change,
        ''' through the unit indexer.
        ''' </summary>
        Public ReadOnly Property Da As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.IAnchorConfig.Da
        Public ReadOnly Property Sa As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.IAnchorConfig.Sa
        Public ReadOnly Property Sb As IMeasurementProperty(Of Linear) Implements Contracts.HDBS.IAnchorConfig.Sb

        Public Property InputOptions As Contracts.HDBS.EAnchorInputOption Implements Contracts.HDBS.IAnchorConfig.InputOptions
            Get
                Return m_inputOptions
            End Get
            Set(value As Contracts.HDBS.EAnchorInputOption)
                SetValue(m_inputOptions, value, "InputOptions")
            End Set
        End Property

        Public Property Alignment As Contracts.HDBS.EAnchorAlignment Implements Contracts.HDBS.IAnchorConfig.Alignment
            Get
                Return m_alignment
            End Get
            Set(value As Contracts.HDBS.EAnchorAlignment)
                SetValue(m_alignment, value, "Alignment")
            End Set
        End Property

        Public Property MaxAnchorCount As Integer Implements Contracts.HDBS.IAnchorConfig.MaxAnchorCount
            Get
                Return m_maxAnchorCount
            End Get
            Set(value As Integer)
                SetValue(m_maxAnchorCount, value, "MaxAnchorCount")
            End Set
        End Property

        ''' <summary>
        ''' TryCast gives Nothing for an IAnchorConfig that is not a PositionPart, and the
        ''' comparison is left to PositionPart.Equals.
        ''' </summary>
        Public Overloads Function Equals(anchorConfig As Contracts.HDBS.IAnchorConfig) As Boolean Implements Contracts.HDBS.IAnchorConfig.Equals
            Return MyBase.Equals(TryCast(anchorConfig, PositionPart))
        End Function

        Public Overrides Function GetXMLValues() As String
            Dim sb As New StringBuilder
            ' The lengths are written in mm. Da is written as it is held, so an unset Da goes out
            ' as NaN.
            sb.Append(ValueString("Da", Da(Linear.mm)))
            sb.Append(ValueString("Sa", Sa(Linear.mm)))
            sb.Append(ValueString("Sb", Me.Sb(Linear.mm)))
            sb.Append(ValueString("InputOptions", m_inputOptions))
            sb.Append(ValueString("Alignment", m_alignment))
            sb.Append(ValueString("MaxAnchorCount", m_maxAnchorCount))
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' The lengths go through their unit indexers and the other fields are set directly. Each
        ''' read passes the current value as its fallback, so a missing element keeps it.
        ''' </summary>
        Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
            If xmlNode Is Nothing Then Return
            Da(Linear.mm) = ReadValue(xmlNode, "Da", Da(Linear.mm))
            Sa(Linear.mm) = ReadValue(xmlNode, "Sa", Sa(Linear.mm))
            Sb(Linear.mm) = ReadValue(xmlNode, "Sb", Sb(Linear.mm))
            m_inputOptions = ReadValue(xmlNode, "InputOptions", m_inputOptions)
            m_alignment = ReadValue(xmlNode, "Alignment", m_alignment)
            m_maxAnchorCount = ReadValue(xmlNode, "MaxAnchorCount", m_maxAnchorCount)
        End Sub

    End Class

End Namespace
