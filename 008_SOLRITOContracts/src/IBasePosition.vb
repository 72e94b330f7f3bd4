Imports System.ComponentModel
Imports SellaVia.Measurement

''' <summary>
''' What a stud rail position (IPosition) and an HDB-S position share; IsHDBS tells which
''' geometry (Geometry or GeometryS) is in use. A position reports its changes, which the 3D
''' view follows.
''' </summary>
Public Interface IBasePosition
    Inherits INotifyPropertyChanged

    ReadOnly Property IsHDBS As Boolean

    ReadOnly Property Geometry As IBaseGeometry

    ReadOnly Property GeometryS As HDBS.IGeometry

    ''' <summary>The anchors of an HDB-S position.</summary>
    ReadOnly Property AnchorConfigS As HDBS.IAnchorConfig

    ReadOnly Property Common As IBaseCommon

    ReadOnly Property RailList As IRailList

End Interface

Public Interface IBaseGeometry

    ReadOnly Property Slab As ISlab

    ReadOnly Property Column As IColumn

End Interface

Public Interface IBaseSlab

    Property SlabType As EnumDictionary.SlabTyp

    ReadOnly Property Co As IMeasurementProperty(Of Linear)

    ReadOnly Property Cu As IMeasurementProperty(Of Linear)

End Interface

Public Interface IBaseCommon

    Property UnitCase As Integer

End Interface
