Imports System.Drawing
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports SellaVia.Math

''' <summary>
''' The lines and arcs of one perimeter (Gross or Net). Lengths are held in mm. Refresh rebuilds
''' the point sequences and the bounds from the elements; transforms act on every element.
''' </summary>
<Serializable>
Public Class PerimeterLineArcs
    Implements IPerimeterLineArcs, ITransform, ICloneable

    ''' <summary>Arcs are turned into points in steps of 2.8125° (360 / 128), as the opening cut samples them.</summary>
    Private Const ArcStep As Double = 2.8125
    Private Const Tolerance As Double = 0.01

    Private ReadOnly _LineList As New List(Of IPerimeterLine)
    Private ReadOnly _ArcList As New List(Of IPerimeterArc)
    Private ReadOnly _PointsLists As New List(Of List(Of PointD))
    Private _Bounds As RectangleF = RectangleF.Empty

    Public ReadOnly Property LineList As List(Of IPerimeterLine) Implements IPerimeterLineArcs.LineList
        Get
            Return _LineList
        End Get
    End Property

    Public ReadOnly Property ArcList As List(Of IPerimeterArc) Implements IPerimeterLineArcs.ArcList
        Get
            Return _ArcList
        End Get
    End Property

    ''' <summary>Sum of all line and arc lengths.</summary>
    Default Public ReadOnly Property length(unit As MeasurementUnit(Of Linear)) As Double Implements IPerimeterLineArcs.length
        Get
            Return _LineList.Sum(Function(l) l.length(unit)) + _ArcList.Sum(Function(a) a.length(unit))
        End Get
    End Property

    ''' <summary>
    ''' The elements joined end to start into point sequences, as of the last Refresh.
    ''' </summary>
    Public ReadOnly Property PointsLists As List(Of List(Of PointD)) Implements IPerimeterLineArcs.PointsLists
        Get
            Return _PointsLists
        End Get
    End Property

    Public ReadOnly Property Bounds As RectangleF Implements IPerimeterLineArcs.Bounds
        Get
            Return _Bounds
        End Get
    End Property

    Public Sub Clear() Implements IPerimeterLineArcs.Clear
        _LineList.Clear()
        _ArcList.Clear()
        _PointsLists.Clear()
        _Bounds = RectangleF.Empty
    End Sub

    ''' <summary>
    ''' Each element becomes a run of points (a line its two ends, an arc its sampled points). A run
    ''' whose first point meets the last point of the sequence being built is appended to it;
    ''' otherwise a new sequence starts.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        Dim runs As New List(Of List(Of PointD))
        For Each l As IPerimeterLine In _LineList
            runs.Add(New List(Of PointD) From {New PointD(l.StartPoint.X, l.StartPoint.Y), New PointD(l.EndPoint.X, l.EndPoint.Y)})
        Next
        For Each a As IPerimeterArc In _ArcList
            Dim run As New List(Of PointD) From {New PointD(a.StartPoint.X, a.StartPoint.Y)}
            Dim p As New PointD(a.StartPoint.X, a.StartPoint.Y)
            For i As Integer = 1 To CInt(Math.Ceiling(a.Angle(Degree.DEG) / ArcStep)) - 1
                Geo.DrivePoint_DEG(p, a.MPoint, ArcStep)
                run.Add(New PointD(p.X, p.Y))
            Next
            run.Add(New PointD(a.EndPoint.X, a.EndPoint.Y))
            runs.Add(run)
        Next

        _PointsLists.Clear()
        While runs.Count > 0
            Dim sequence As List(Of PointD) = runs(0)
            runs.RemoveAt(0)
            Dim found As Boolean = True
            While found
                found = False
                For i As Integer = 0 To runs.Count - 1
                    If Geo.Distance(sequence(sequence.Count - 1), runs(i)(0)) < Tolerance Then
                        sequence.AddRange(runs(i).Skip(1))
                    ElseIf Geo.Distance(sequence(sequence.Count - 1), runs(i)(runs(i).Count - 1)) < Tolerance Then
                        runs(i).Reverse()
                        sequence.AddRange(runs(i).Skip(1))
                    Else
                        Continue For
                    End If
                    runs.RemoveAt(i)
                    found = True
                    Exit For
                Next
            End While
            _PointsLists.Add(sequence)
        End While

        Dim points = _PointsLists.SelectMany(Function(s) s).ToList()
        If points.Count = 0 Then
            _Bounds = RectangleF.Empty
        Else
            Dim minX = points.Min(Function(p) p.X), minY = points.Min(Function(p) p.Y)
            _Bounds = New RectangleF(CSng(minX), CSng(minY), CSng(points.Max(Function(p) p.X) - minX), CSng(points.Max(Function(p) p.Y) - minY))
        End If
    End Sub

    ''' <summary>A copy with new line and arc objects, so changing the copy leaves this one as it is.</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim copy As New PerimeterLineArcs
        For Each l As IPerimeterLine In _LineList
            Dim line As New PerimeterLine
            line.SetValues(l.StartPoint.X, l.StartPoint.Y, l.EndPoint.X, l.EndPoint.Y)
            copy._LineList.Add(line)
        Next
        For Each a As IPerimeterArc In _ArcList
            Dim arc As New PerimeterArc
            arc.SetValues(a.MPoint.X, a.MPoint.Y, a.Radius(Linear.mm), a.StartAngle(Degree.DEG), a.EndAngle(Degree.DEG))
            copy._ArcList.Add(arc)
        Next
        Return copy
    End Function

    Public Sub Translate(dx As Double, dy As Double) Implements ITransform.Translate
        For Each element As ITransform In Elements()
            element.Translate(dx, dy)
        Next
    End Sub

    Public Sub Rotate(angle As Double) Implements ITransform.Rotate
        For Each element As ITransform In Elements()
            element.Rotate(angle)
        Next
    End Sub

    Public Sub RotateAt(angle As Double, point As PointD) Implements ITransform.RotateAt
        For Each element As ITransform In Elements()
            element.RotateAt(angle, point)
        Next
    End Sub

    Public Sub Mirror(mirrorLineBasePoint As PointD, mirrorLineAngle As Double) Implements ITransform.Mirror
        For Each element As ITransform In Elements()
            element.Mirror(mirrorLineBasePoint, mirrorLineAngle)
        Next
    End Sub

    Private Function Elements() As IEnumerable(Of ITransform)
        Return _LineList.OfType(Of ITransform)().Concat(_ArcList.OfType(Of ITransform)())
    End Function

End Class
