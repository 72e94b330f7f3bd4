' Orders PointD values along one axis, for example through List.Sort. SortBy picks the axis and
' whether values rise or fall, and it can be changed between sorts on the same instance.
Imports SellaVia.Math

Public Class PointSorter
    Implements System.Collections.Generic.IComparer(Of PointD)

    Public Sub New(direction As eDirection)
        MyBase.New()
        _sortBy = direction
    End Sub

    Private _sortBy As eDirection = eDirection.bottomToTop

    Public Property SortBy As eDirection
        Get
            Return _sortBy
        End Get
        Set(value As eDirection)
            _sortBy = value
        End Set
    End Property

    Public Function Compare(x As PointD, y As PointD) As Integer Implements IComparer(Of PointD).Compare
        '
        ' Die Zählrichtung ist abhängig vom Funktionsmodus!!!!
        '
        Select Case Me._sortBy
            ' The reversed cases swap the operands: under topToBottom, x=(1,5) and y=(1,2) give
            ' 2.CompareTo(5) < 0, so the higher point sorts first. A value matching no case
            ' returns 0.
            Case eDirection.bottomToTop : Return x.Y.CompareTo(y.Y)
            Case eDirection.rightToLeft : Return y.X.CompareTo(x.X)
            Case eDirection.topToBottom : Return y.Y.CompareTo(x.Y)
            Case eDirection.leftToRight : Return x.X.CompareTo(y.X)
        End Select
    End Function

    Public Enum eDirection
        bottomToTop
        rightToLeft
        topToBottom
        leftToRight
    End Enum

End Class
