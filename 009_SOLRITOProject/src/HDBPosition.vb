Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports SellaVia.Common
Imports SellaVia.Data

''' <summary>
''' A position of the project: one column in its slab with loads, material, arrangement and
''' options. Changes of its parts are raised by the position under their dotted names
''' ("Common.DesignCode", "Column.a", "Slab.dm", ...); a new design code or geometry case
''' refills the parts' lists first. Two positions are equal when they write the same XML.
''' The same position holds the parts of an HDB-S slab on a wall (GeometryS, LoadsS, MaterialS,
''' AnchorConfigS); IsHDBS tells which family is in use and follows the unit case 101.
''' A list of calculations (the Allplan exchange) names the position SOLRITO_CALCULATION.
''' </summary>
<Serializable>
<Xml.Serialization.XmlRoot("SOLRITO_CALCULATION")>
Public Class HDBPosition
    Inherits StructurePosition
    Implements IModel, Contracts.IPosition, Contracts.HDBS.IPositionHDBS

    Private m_isHDBS As Boolean
    Private ReadOnly m_geometryS As New HDBS.Geometry
    Private ReadOnly m_loadsS As New HDBS.Loads
    Private ReadOnly m_materialS As New HDBS.Material
    Private ReadOnly m_anchorConfigS As New HDBS.AnchorConfig

    Public Sub New()
        Dim parts As INotifyPropertyChanged() = {Common, Geometry, Loads, Arrangement, CAD, StealShearHead, LatticeBeam, Pririra, Options, m_geometryS, m_loadsS, m_materialS, m_anchorConfigS}
        For Each part In parts
            AddHandler part.PropertyChanged, AddressOf OnPartChanged
        Next
    End Sub

    Public ReadOnly Property Common As New PositionCommon

    Public ReadOnly Property Geometry As New Geometry

    Public ReadOnly Property Loads As New PositionLoads

    Public ReadOnly Property Arrangement As New Arrangement

    Public ReadOnly Property CAD As New CAD

    Public ReadOnly Property StealShearHead As New SteelShearHead

    ''' <summary>The bond proof of a slab of precast elements with lattice girders.</summary>
    Public ReadOnly Property LatticeBeam As New BondProof

    Public ReadOnly Property Pririra As New PririraOptions

    ''' <summary>The calculation options of the design code; they follow it.</summary>
    Public ReadOnly Property Options As New PositionOptions

    ''' <summary>The slab's flexural reinforcement that the grid service lays; the dialog of the grid service sets it.</summary>
    Public Property ReinforcementGridOptions As Contracts.IReinforcementGridOptions = New ReinforcementGridOptions() With {.NomCx = 30, .NomCy = 30}

    ''' <summary>The rails the arrangement placed, kept in the CAD part that the position saves; Nothing until it ran.</summary>
    Public Property RailList As Contracts.IRailList Implements Contracts.IBasePosition.RailList
        Get
            Return CAD.StudRailList
        End Get
        Set(value As Contracts.IRailList)
            CAD.StudRailList = value
        End Set
    End Property

    ''' <summary>The results of the last calculation; Nothing when it is not calculated.</summary>
    Public Property Results As Object

    ''' <summary>
    ''' An HDB-S position (slab on a wall support) instead of a stud rail position; set with the
    ''' unit case (101 is HDB-S) and raised as "IsHDBS".
    ''' </summary>
    Public Property IsHDBS As Boolean Implements Contracts.IBasePosition.IsHDBS
        Get
            Return m_isHDBS
        End Get
        Set(value As Boolean)
            If m_isHDBS = value Then Return
            m_isHDBS = value
            OnPropertyChanged("IsHDBS")
        End Set
    End Property

    Public ReadOnly Property GeometryS As Contracts.HDBS.IGeometry Implements Contracts.IBasePosition.GeometryS, Contracts.HDBS.IPositionHDBS.Geometry
        Get
            Return m_geometryS
        End Get
    End Property

    ''' <summary>The loads on the left and the right side of the HDB-S support.</summary>
    Public ReadOnly Property LoadsS As Contracts.HDBS.ILoads Implements Contracts.HDBS.IPositionHDBS.Loads
        Get
            Return m_loadsS
        End Get
    End Property

    Public ReadOnly Property MaterialS As Contracts.HDBS.IMaterial Implements Contracts.HDBS.IPositionHDBS.Material
        Get
            Return m_materialS
        End Get
    End Property

    Public ReadOnly Property AnchorConfigS As Contracts.HDBS.IAnchorConfig Implements Contracts.IBasePosition.AnchorConfigS, Contracts.HDBS.IPositionHDBS.AnchorConfig
        Get
            Return m_anchorConfigS
        End Get
    End Property

    Public Property Name As String Implements Contracts.IPosition.Name
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property

    ''' <summary>Sets the parts' lists and rules to the design code and geometry case.</summary>
    Public Sub FillComponentList()
        Geometry.FillComponentList(Common.DesignCode, Common.UnitCase)
        Arrangement.FillComponentList(Common.DesignCode, Common.UnitCase)
        Options.FillComponentList(Common.DesignCode)
        Loads.FillComponentList(Common.DesignCode)
    End Sub

    Public Overloads Function Equals(position As Contracts.IPosition) As Boolean Implements Contracts.IPosition.Equals
        Dim other As HDBPosition = TryCast(position, HDBPosition)
        Return other IsNot Nothing AndAlso other.GetXML() = GetXML()
    End Function

    Public Overrides Function GetXMLValues() As String
        Dim sb As New StringBuilder(MyBase.GetXMLValues())
        sb.Append("<Common>").Append(Common.GetXMLValues()).Append("</Common>")
        sb.Append("<Geometry>").Append(Geometry.GetXMLValues()).Append("</Geometry>")
        sb.Append("<Loads>").Append(Loads.GetXMLValues()).Append("</Loads>")
        sb.Append("<Arrangement>").Append(Arrangement.GetXMLValues()).Append("</Arrangement>")
        sb.Append("<SteelShearHead>").Append(StealShearHead.GetXMLValues()).Append("</SteelShearHead>")
        sb.Append("<BondProof>").Append(LatticeBeam.GetXMLValues()).Append("</BondProof>")
        sb.Append("<Pririra>").Append(Pririra.GetXMLValues()).Append("</Pririra>")
        sb.Append("<Options>").Append(Options.GetXMLValues()).Append("</Options>")
        sb.Append("<ReinforcementGridOptions>").Append(ReinforcementGridOptions.GetXMLValues()).Append("</ReinforcementGridOptions>")
        sb.Append(SellaVia.XML.ValueString("IsHDBS", m_isHDBS.ToString()))
        sb.Append("<GeometryS>").Append(m_geometryS.GetXMLValues()).Append("</GeometryS>")
        sb.Append("<LoadsS>").Append(m_loadsS.GetXMLValues()).Append("</LoadsS>")
        sb.Append("<MaterialS>").Append(m_materialS.GetXMLValues()).Append("</MaterialS>")
        sb.Append("<AnchorConfigS>").Append(m_anchorConfigS.GetXMLValues()).Append("</AnchorConfigS>")
        sb.Append(CAD.GetXMLValues())
        Return sb.ToString()
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        MyBase.SetXMLValues(xmlNode)
        Common.SetXMLValues(xmlNode.SelectSingleNode("Common"))
        FillComponentList()
        Geometry.SetXMLValues(xmlNode.SelectSingleNode("Geometry"))
        Loads.SetXMLValues(xmlNode.SelectSingleNode("Loads"))
        Arrangement.SetXMLValues(xmlNode.SelectSingleNode("Arrangement"))
        StealShearHead.SetXMLValues(xmlNode.SelectSingleNode("SteelShearHead"))
        LatticeBeam.SetXMLValues(xmlNode.SelectSingleNode("BondProof"))
        Pririra.SetXMLValues(xmlNode.SelectSingleNode("Pririra"))
        Options.SetXMLValues(xmlNode.SelectSingleNode("Options"))
        ReinforcementGridOptions.SetXMLValues(xmlNode.SelectSingleNode("ReinforcementGridOptions"))
        m_isHDBS = SellaVia.XML.GetAttributes(xmlNode.SelectSingleNode("IsHDBS"), "value", Common.UnitCase = Contracts.EUnitCase.VectorBased)
        m_geometryS.SetXMLValues(xmlNode.SelectSingleNode("GeometryS"))
        m_loadsS.SetXMLValues(xmlNode.SelectSingleNode("LoadsS"))
        m_materialS.SetXMLValues(xmlNode.SelectSingleNode("MaterialS"))
        m_anchorConfigS.SetXMLValues(xmlNode.SelectSingleNode("AnchorConfigS"))
        CAD.SetXMLValues(xmlNode)
    End Sub

    ''' <summary>
    ''' The option of a new design code is told after the code: the calculation takes up the code
    ''' first, and the kernel calculation that the validation reads then fits it.
    ''' </summary>
    Private Sub OnPartChanged(sender As Object, e As PropertyChangedEventArgs)
        Dim current As PositionPart = Options.Current
        If e.PropertyName = "Common.DesignCode" OrElse e.PropertyName = "Common.UnitCase" Then FillComponentList()
        If e.PropertyName = "Common.UnitCase" Then IsHDBS = (Common.UnitCase = Contracts.EUnitCase.VectorBased)
        OnPropertyChanged(e.PropertyName)
        If Options.Current IsNot current Then OnPropertyChanged("Options.Current")
    End Sub

#Region "Contracts"

    Private ReadOnly Property IGeometry As Contracts.IGeometry Implements Contracts.IPosition.Geometry
        Get
            Return Geometry
        End Get
    End Property

    Private ReadOnly Property IBaseGeometry As Contracts.IBaseGeometry Implements Contracts.IBasePosition.Geometry
        Get
            Return Geometry
        End Get
    End Property

    Private ReadOnly Property ILoads As Contracts.ILoads Implements Contracts.IPosition.Loads
        Get
            Return Loads
        End Get
    End Property

    Private ReadOnly Property IBondProof As Contracts.IBondProof Implements Contracts.IPosition.BondProof
        Get
            Return LatticeBeam
        End Get
    End Property

    Private ReadOnly Property IPririra As Contracts.IPririra Implements Contracts.IPosition.Pririra
        Get
            Return Pririra
        End Get
    End Property

    Private ReadOnly Property ICommon As Contracts.ICommon Implements Contracts.IPosition.Common
        Get
            Return Common
        End Get
    End Property

    Private ReadOnly Property IBaseCommon As Contracts.IBaseCommon Implements Contracts.IBasePosition.Common
        Get
            Return Common
        End Get
    End Property

    Private ReadOnly Property ICommonS As Contracts.HDBS.ICommon Implements Contracts.HDBS.IPositionHDBS.Common
        Get
            Return Common
        End Get
    End Property

#End Region

End Class
