' Holds two outlines of one perimeter, a gross set and a net set of lines and arcs, and derives
' lengths from them. Length prefers the net outline and falls back to the gross one, while deltaU
' gives gross minus net. Clear and Refresh pass straight through to both outlines, and a negative
' length from an outline marks it as unusable.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

Public Class Perimeter
    Implements IPerimeter

    Private _ID As String = String.Empty
    Private _Gross As IPerimeterLineArcs = New PerimeterLineArcs()
    Private _Net As IPerimeterLineArcs = New PerimeterLineArcs()

    Public Sub Clear() Implements IPerimeter.Clear
        _Gross.Clear()
        _Net.Clear()
    End Sub

    Public ReadOnly Property deltaU(unit As MeasurementUnit(Of Linear)) As Double Implements IPerimeter.deltaU
        Get
            ' Both outlines are checked in mm first, and if either reports a negative length, -1
            ' is returned instead of a difference; for example, gross 1200 mm and net 950 mm give
            ' 250 mm.
            If _Net.length(Linear.mm) >= 0& And _Gross.length(Linear.mm) >= 0& Then
                Return _Gross.length(unit) - _Net.length(unit)
            Else
                Return -1.0
            End If
        End Get
    End Property

    Public ReadOnly Property Gross As IPerimeterLineArcs Implements IPerimeter.Gross
        Get
            Return _Gross
        End Get
    End Property

    Private ReadOnly Property IPerimeter_ID As String Implements IPerimeter.ID
        Get
            Return _ID
        End Get
    End Property

    Public ReadOnly Property length(unit As MeasurementUnit(Of Linear)) As Double Implements IPerimeter.Length
        Get
            ' A negative net length sends the lookup to the gross outline, and -1 results only
            ' when both are negative.
            If _Net.length(Linear.mm) >= 0 Then
                Return _Net.length(unit)
            Else
                If _Gross.length(Linear.mm) >= 0 Then
                    Return _Gross.length(unit)
                Else
                    Return -1
                End If
            End If
        End Get
    End Property

    Public Property Net As IPerimeterLineArcs Implements IPerimeter.Net
        Get
            Return _Net
        End Get
        Set(value As IPerimeterLineArcs)
            _Net = value
        End Set
    End Property

    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property

    Public Property HasCollisions As Boolean Implements IPerimeter.HasCollisions

    Public Sub Refresh() Implements IRefresh.Refresh
        ' Both outline objects must also implement IRefresh, or these casts throw.
        CType(_Gross, IRefresh).Refresh()
        CType(_Net, IRefresh).Refresh()
    End Sub
End Class
