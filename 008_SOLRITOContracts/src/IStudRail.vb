Imports ASFrame.Extensions
Imports SellaVia.Data
Imports SellaVia.Measurement
Imports System.ComponentModel


''' <summary> Object representing a common studrail arrangement. </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IStudRail
    Inherits IStudrailPosition
    Inherits IDataXMLValues
    ''' <summary>
    ''' Returns IStudRail directly, unlike ICloneable.Clone, so callers need no cast.
    ''' </summary>
    Function Clone() As IStudRail

    ''' <summary> A collection of studrail elements </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    ReadOnly Property Elements As List(Of IStudRailElement)

    ''' <summary> is the total length off all subordinated elements (including gaps) </summary>
    ReadOnly Property Length() As Double

    Property Marking() As String

    ReadOnly Property DistanceToInsertPoint() As Double

    ''' <summary>
    ''' StudRailType values follow declaration order with DefaultRail = 0, so an unset field of
    ''' that type reads as DefaultRail and inserting a member renumbers the ones after it.
    ''' </summary>
    ReadOnly Property RailType As StudRailType

    Sub MoveTo(x As Double, y As Double)

    Property IsLoadBearing As Boolean

End Interface

Public Interface IStudRailElement
    Inherits IDataXMLValues
    ''' <summary>
    ''' ReadOnly fixes only the reference; anchors can still be added or removed in the List.
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    ReadOnly Property Anchors As List(Of IAnchor)

    ''' <summary>
    ''' Settable per element, while the rail's own DistanceToInsertPoint is read-only.
    ''' </summary>
    Property DistanceToInsertPoint() As Double

    ReadOnly Property Length() As Double

    ReadOnly Property StripWidth As Double

    ReadOnly Property StripThickness As Double

    Property Marking() As String
End Interface
''' <summary> to differentiate between standard rail and intermediate-rail </summary>
Public Enum StudRailType
    ''' <summary> default rail </summary>
    DefaultRail
    ''' <summary> intermediate rail </summary>
    IntermediateRail
    ''' <summary> constructive rail </summary>
    ConstructiveRail
End Enum
