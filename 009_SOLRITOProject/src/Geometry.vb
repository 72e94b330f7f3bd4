Imports System.Xml
Imports SOLRITO.Contracts

''' <summary>
''' Slab, column and openings of a position; their changes are passed on as they are raised.
''' </summary>
<Serializable>
Public Class Geometry
    Inherits PositionPart
    Implements IGeometry

    ''' <summary>
    ''' The three parts already exist when these lines run, because the initializers of the
    ''' read-only auto-properties run right after MyBase.New. Each part is hooked once and never
    ''' replaced, so Forward hears all of their changes for the object's life.
    ''' </summary>
    Public Sub New()
        MyBase.New("Geometry")
        AddHandler Slab.PropertyChanged, AddressOf Forward
        AddHandler Column.PropertyChanged, AddressOf Forward
        AddHandler OpeningsList.PropertyChanged, AddressOf Forward
    End Sub

    Public ReadOnly Property Slab As New Slab

    Public ReadOnly Property Column As New Column

    Public ReadOnly Property OpeningsList As New OpeningList

    ''' <summary>
    ''' These explicit, private implementations give IBaseGeometry its Slab and Column, while
    ''' callers of Geometry keep the concrete types.
    ''' </summary>
    Private ReadOnly Property BaseSlab As ISlab Implements IBaseGeometry.Slab
        Get
            Return Slab
        End Get
    End Property

    Private ReadOnly Property BaseColumn As IColumn Implements IBaseGeometry.Column
        Get
            Return Column
        End Get
    End Property

    ''' <summary>Sets the lists and edge rules of the design code and geometry case.</summary>
    Public Sub FillComponentList(designCode As String, geometryCase As Integer)
        ' Both parts get the same code and case, and Column is set before Slab.
        Column.FillComponentList(designCode, geometryCase)
        Slab.FillComponentList(designCode, geometryCase)
    End Sub

    Public Overloads Function Equals(geometry As IGeometry) As Boolean Implements IGeometry.Equals
        Return MyBase.Equals(TryCast(geometry, PositionPart))
    End Function

    Public Overrides Function GetXMLValues() As String
        ' Each part is wrapped in its own element, named as SetXMLValues looks it up.
        Return "<Slab>" & Slab.GetXMLValues() & "</Slab><Column>" & Column.GetXMLValues() & "</Column><Openings>" & OpeningsList.GetXMLValues() & "</Openings>"
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        ' Without a node nothing changes, and a missing child reaches its part as Nothing.
        If xmlNode Is Nothing Then Return
        Slab.SetXMLValues(xmlNode.SelectSingleNode("Slab"))
        Column.SetXMLValues(xmlNode.SelectSingleNode("Column"))
        OpeningsList.SetXMLValues(xmlNode.SelectSingleNode("Openings"))
    End Sub

End Class
