' A named group of stud rail positions, with queries for the largest and smallest tangential
' distance at a given distance from the insert point.
Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Geometry
Imports SOLRITO.Contracts.HDBZ
Imports SellaVia.Common
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports System.Windows.Media.Media3D

''' <summary> A collection of <see cref="IStudrailPosition"/> objects </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IStudrailPositions

    ReadOnly Property Name As String

    ReadOnly Property PositionList As List(Of IStudrailPosition)

    ''' <summary>
    ''' IStudrailPositionService offers the same two queries, taking the group as an argument.
    ''' </summary>
    Function GetMaxTangentialDistance(distanceFromInsertPoint As Double) As Double

    Function GetMinTangentialDistance(distanceFromInsertPoint As Double) As Double

End Interface
