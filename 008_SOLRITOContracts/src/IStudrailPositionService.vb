Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Common
Imports SellaVia.Math


''' <summary>
''' Create overloads are told apart by argument count and types: a String first argument selects
''' the arrangementName forms, an Integer selects count, and a Double selects studrailLength. An
''' Integer passed where only a Double fits widens silently, so Create(1000, 500) runs the
''' studrailLength form.
''' </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IStudrailPositionService
    Inherits IService


    Property MaxDiagonalsCount As Integer

    ReadOnly Property IsArrangementManipulated As Boolean

    ''' <summary> A collection of stud rail Positions by name </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    ReadOnly Property ListOfStudrailPositions As List(Of IStudrailPositions)

    ''' <summary> A collection of breakpointPositions from direct editing </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    ReadOnly Property ListOfBreakpointPosition As List(Of IBreakpointPosition)

    ''' <summary>
    ''' Takes the collection explicitly, unlike IStudrailPositions.GetMaxTangentialDistance.
    ''' ListOfStudrailPositions is a List, so finding a collection by Name is a linear search,
    ''' and the type does not prevent duplicate names.
    ''' </summary>
    Function GetMaxTangentialDistance(studrailPositions As IStudrailPositions, distanceFromInsertPoint As Double) As Double

    Function GetMinTangentialDistance(studrailPositions As IStudrailPositions, distanceFromInsertPoint As Double) As Double

    ''' <summary> Initialize a stud rail Position from the design code without a studrail length </summary>
    Sub Init()

    ''' <summary> Initialize a stud rail Position from the design code </summary>
    Sub Create()

    ''' <summary> Initialize a stud rail Position from the design code having a studrail length </summary>
    ''' <param name="studrailLength">max possible length of a studrail</param>
    ''' <param name="maxStudRailDistance">maximum distance of two stud rails in the first grid in direction x</param>
    Sub Create(studrailLength As Double, maxStudRailDistance As Double)

    ''' <summary> Initialize a stud rail Position from the design code without a studrail length </summary>
    Sub Create(arrangementName As String)

    ''' <summary> Initialize a stud rail Position from the design code having a studrail length </summary>
    ''' <param name="studrailLength">max possible length of a studrail</param>
    ''' <param name="maxStudRailDistance">maximum distance of two stud rails in the first grid in direction x</param>
    Sub Create(arrangementName As String, studrailLength As Double, maxStudRailDistance As Double)

    ''' <summary> Initialize a stud rail Position from the design code without a studrail length </summary>
    Sub Create(count As Integer)

    ''' <summary> Initialize a stud rail Position from the design code having a studrail length </summary>
    ''' <param name="studrailLength">max possible length of a studrail</param>
    ''' <param name="maxStudRailDistance">maximum distance of two stud rails in the first grid in direction x</param>
    Sub Create(count As Integer, studrailLength As Double, maxStudRailDistance As Double)

    ''' <summary> Initialize a stud rail Position from the design code having a studrail length </summary>
    ''' <param name="studrailLength">max possible length of a studrail</param>
    ''' <param name="maxStudRailDistance">maximum distance of two stud rails in the first grid in direction x</param>
    Sub Create(studrailLength As Double, maxStudRailDistance As Double, steelShearHead As ISSHProperties)

    ''' <summary> Initialize a stud rail Position from the design code having a studrail length </summary>
    ''' <param name="studrailLength">max possible length of a studrail</param>
    ''' <param name="maxStudRailDistance">maximum distance of two stud rails in the first grid in direction x</param>
    Sub Create(count As Integer, studrailLength As Double, maxStudRailDistance As Double, steelShearHead As ISSHProperties)

    ''' <summary> Initialize a stud rail Position from the design code having a studrail length </summary>
    ''' <param name="studrailLength">max possible length of a studrail</param>
    ''' <param name="maxStudRailDistance">maximum distance of two stud rails in the first grid in direction x</param>
    Sub Create(arrangementName As String, studrailLength As Double, maxStudRailDistance As Double, steelShearHead As ISSHProperties)

    ReadOnly Property MotionCorridors As IMotionCorridors(Of IStudRail)

    ''' <summary>
    ''' t, sa, sb, lA and beff are all Doubles and sumAnchorCounts and ny are both Integers, so
    ''' swapped arguments still compile; sa and sb match the names on IResultHDBSValues.
    ''' </summary>
    Sub Create(ByVal arrangementHDBS As EAnchorAlignment, ByVal t As Double, ByVal sa As Double, ByVal sb As Double, ByVal lA As Double, ByVal beff As Double, ByVal sumAnchorCounts As Integer, ByVal ny As Integer)

    ''' <summary>
    ''' Same parameter list as the Create overload above.
    ''' </summary>
    Sub Add(ByVal arrangementHDBS As EAnchorAlignment, ByVal t As Double, ByVal sa As Double, ByVal sb As Double, ByVal lA As Double, ByVal beff As Double, ByVal sumAnchorCounts As Integer, ByVal ny As Integer)

End Interface
