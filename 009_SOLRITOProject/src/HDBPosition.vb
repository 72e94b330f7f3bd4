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
''' </summary>
<Serializable>
Public Class HDBPosition
    Inherits StructurePosition
    Implements IModel, Contracts.IPosition

    Public Sub New()
        Dim parts As INotifyPropertyChanged() = {Common, Geometry, Loads, Arrangement, CAD, StealShearHead, LatticeBeam, Pririra}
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

    ''' <summary>The rails the arrangement placed; Nothing until it ran.</summary>
    Public Property RailList As Contracts.IRailList Implements Contracts.IBasePosition.RailList

    ''' <summary>The results of the last calculation; Nothing when it is not calculated.</summary>
    Public Property Results As Object

    ''' <summary>A stud rail position; HDB-S positions are not held by this class.</summary>
    Public ReadOnly Property IsHDBS As Boolean Implements Contracts.IBasePosition.IsHDBS
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property GeometryS As Contracts.HDBS.IGeometry Implements Contracts.IBasePosition.GeometryS
        Get
            Return Nothing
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
        CAD.SetXMLValues(xmlNode)
    End Sub

    Private Sub OnPartChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "Common.DesignCode" OrElse e.PropertyName = "Common.UnitCase" Then FillComponentList()
        OnPropertyChanged(e.PropertyName)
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

#End Region

End Class
