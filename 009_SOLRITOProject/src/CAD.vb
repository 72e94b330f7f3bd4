' Model for CAD data that holds three lists, stud rails, lattice girders and HdbZ positions, and
' converts them to and from XML. GetXMLValues wraps everything in a CAD element, while
' SetXMLValues expects the parent of that element. Reading needs an IArrangementService registered
' with ApplicationServices; without it nothing is read. The properties set their values without
' raising change events.
Imports SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Data
Imports System.Xml
Imports SellaVia.Math
Imports SellaVia.XML

<Serializable()> _
Public Class CAD
    Implements IModel, IDataXMLValues


    Protected Sub OnPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub
    Protected Sub OnPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

#Region "Public properties"

    Private _StudRailList As IRailList
    ''' <summary>
    ''' ExpandableObjectConverter lets a property grid expand the list to show its members.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Property StudRailList() As IRailList
        Get
            Return (_StudRailList)
        End Get
        Set(ByVal value As IRailList)
            _StudRailList = value
        End Set
    End Property


    Private _LatticeGirderList As List(Of Pririra.Contracts.ILatticeGirder)
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Property LatticeGirderList As List(Of Pririra.Contracts.ILatticeGirder)
        Get
            Return (_LatticeGirderList)
        End Get
        Set(ByVal value As List(Of Pririra.Contracts.ILatticeGirder))
            _LatticeGirderList = value
        End Set
    End Property

    Private m_hdbZPositions As List(Of HdbZ.Contracts.ISimpleHDBZPosition)
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Property HdbZPositions As List(Of HdbZ.Contracts.ISimpleHDBZPosition)
        Get
            Return (m_hdbZPositions)
        End Get
        Set(ByVal value As List(Of HdbZ.Contracts.ISimpleHDBZPosition))
            m_hdbZPositions = value
        End Set
    End Property

#End Region

#Region "Public XML"

    ''' <summary>
    ''' Returns the XML values of this class
    ''' </summary>
    Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
        Dim xmlValues As New System.Text.StringBuilder
        xmlValues.Append("<CAD>")


        ' RailList
        xmlValues.Append("<StudRailList>")
        ' The StudRailList element is always written, even with no list. The other two lists are
        ' omitted entirely when they are Nothing.
        If Not _StudRailList Is Nothing Then
            ' Each rail is wrapped in a StudRail element. When reading, every child of
            ' StudRailList is handed to AddFromXML.
            For i = 0 To _StudRailList.Count - 1
                xmlValues.Append("<StudRail>")
                xmlValues.Append(_StudRailList.Item(i).GetXMLValues)
                xmlValues.Append("</StudRail>")
            Next
        End If
        xmlValues.Append("</StudRailList>")

        ' Lattice Girders
        If _LatticeGirderList IsNot Nothing Then
            xmlValues.Append("<LatticeGirderList>")
            For i = 0 To _LatticeGirderList.Count - 1
                ' Girder XML is appended without a wrapper per item, and each child node is passed
                ' to the factory on reading.
                xmlValues.Append(_LatticeGirderList(i).GetXMLValues)
            Next
            xmlValues.Append("</LatticeGirderList>")
        End If

        If Not Object.ReferenceEquals(Me.m_hdbZPositions, Nothing) Then
            xmlValues.Append("<HdbZPositions>")
            For Each hdbZPosition In Me.m_hdbZPositions
                ' SecurityElement.Escape replaces characters such as quotes and ampersands, so the
                ' name stays a valid attribute value.
                xmlValues.AppendFormat("<Position ElementName=""{0}"">", System.Security.SecurityElement.Escape(hdbZPosition.ElementName))
                xmlValues.Append(XML.ValueString("InsertPointX", hdbZPosition.InsertPoint.X.ToString))
                xmlValues.Append(XML.ValueString("InsertPointY", hdbZPosition.InsertPoint.Y.ToString))
                ' Only the angle of the direction is stored; on reading, the position is rebuilt
                ' from that angle, so the direction's length is not kept.
                xmlValues.Append(XML.ValueString("Angle", CType(hdbZPosition.Direction, Vector2D).Angle.ToString))
                xmlValues.Append(XML.ValueString("Ring", hdbZPosition.RingNumber.ToString))
                xmlValues.Append("</Position>")
            Next
            xmlValues.Append("</HdbZPositions>")
        End If

        xmlValues.Append("</CAD>")
        Return xmlValues.ToString

    End Function

    ''' <summary>
    ''' Sets all values based on the Xml Node
    ''' </summary>
    ''' <param name="xmlNode">Xml Node</param>
    Public Sub SetXMLValues(xmlNode As System.Xml.XmlNode) Implements IDataXMLValues.SetXMLValues
        If (Not xmlNode Is Nothing) Then
            ' The CAD child is selected here, which matches the outer element that GetXMLValues
            ' writes.
            Dim cadNode As XmlNode = xmlNode.SelectSingleNode("CAD")
            If (Not cadNode Is Nothing) Then
                Dim tmpNode As XmlNode
                Dim arrangementService As IArrangementService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IArrangementService)), IArrangementService)

                If Not arrangementService Is Nothing Then
                    ' Cloning the service's list and clearing it gives an empty list of the same
                    ' concrete type for AddFromXML to fill.
                    _StudRailList = arrangementService.StudRailList.Clone
                    _StudRailList.Clear()

                    tmpNode = cadNode.SelectSingleNode("StudRailList")
                    If Not tmpNode Is Nothing Then
                        For i As Integer = 0 To tmpNode.ChildNodes.Count - 1
                            _StudRailList.AddFromXML(tmpNode.ChildNodes(i))
                        Next
                    End If

                    tmpNode = cadNode.SelectSingleNode("LatticeGirderList")
                    ' When the element is absent, the previous lattice girder list is kept rather
                    ' than cleared; the same holds for HdbZ positions below.
                    If Not tmpNode Is Nothing Then
                        _LatticeGirderList = New List(Of Pririra.Contracts.ILatticeGirder)
                        For i = 0 To tmpNode.ChildNodes.Count - 1
                            Dim latticeGirder = Pririra.Contracts.Factories.LatticeGirderFactory.CreateFromXML(tmpNode.ChildNodes(i))
                            ' Entries for which the factory returns Nothing are skipped.
                            If (Not latticeGirder Is Nothing) Then _LatticeGirderList.Add(latticeGirder)
                        Next
                    End If

                    tmpNode = cadNode.SelectSingleNode("HdbZPositions")
                    If Not Object.ReferenceEquals(tmpNode, Nothing) Then
                        Me.m_hdbZPositions = New List(Of HdbZ.Contracts.ISimpleHDBZPosition)
                        For Each xmlHdbZPosition As XmlNode In tmpNode.ChildNodes
                            ' Every Position must carry ElementName; if it is missing, Attributes
                            ' returns Nothing and reading Value throws.
                            Dim elementName As String = xmlHdbZPosition.Attributes("ElementName").Value
                            ' A missing coordinate, angle or ring reads as 0.
                            Dim insertPoint As New Vector2D(GetAttributes(Of Double)(xmlHdbZPosition.SelectSingleNode("InsertPointX"), "value", 0),
                                                            GetAttributes(Of Double)(xmlHdbZPosition.SelectSingleNode("InsertPointY"), "value", 0))

                            Dim angle As Double = GetAttributes(Of Double)(xmlHdbZPosition.SelectSingleNode("Angle"), "value", 0)
                            Dim ringNumber As Integer = GetAttributes(Of Integer)(xmlHdbZPosition.SelectSingleNode("Ring"), "value", 0)

                            ' The factory builds the position from the insert point, angle and
                            ' name; the ring number is set afterwards.
                            Dim hdbZPosition As HdbZ.Contracts.ISimpleHDBZPosition = HdbZ.Project.ProductFactory.CreateHdbZPosition(insertPoint, angle, elementName)
                            hdbZPosition.RingNumber = ringNumber

                            Me.m_hdbZPositions.Add(hdbZPosition)
                        Next

                    End If

                End If

            End If
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Re-raises an event from a child list unchanged, keeping the original sender.
    ''' </summary>
    Protected Sub OpeningsList_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        OnPropertyChanged(sender, e)
    End Sub

#Region "Implements IModelChanged"
    <NonSerialized()>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements IModel.PropertyChanged
#End Region

End Class
