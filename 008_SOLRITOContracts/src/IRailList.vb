Imports ASFrame.Extensions
Imports SellaVia.Math
Imports System.ComponentModel
Imports System.Xml

''' <summary> Object representing a common ... </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IRailList
    Inherits IList(Of IStudRail)


    ''' <summary> Amount of the elements after firstcount </summary>
    ReadOnly Property IntermediateAreaCount As Integer

    ''' <summary>Stud Rail Number Before firstcount</summary>
    ReadOnly Property DefaultRailCount As Integer

    ''' <summary>
    ''' DefaultRailCount, IntermediateRailCount and ConstructiveRailCount mirror the three
    ''' StudRailType members.
    ''' </summary>
    ReadOnly Property IntermediateRailCount As Integer

    ReadOnly Property ConstructiveRailCount As Integer

    Property Placing() As ElementPlacing

    Sub AddFromXML(xmlNode As XmlNode)

    ''' <summary> Creating a deep copy of a collection </summary>
    Function Clone() As IRailList

    ''' <summary>
    ''' Takes no comparer, so the order is fixed by the implementation.
    ''' </summary>
    Sub Sort()

End Interface
