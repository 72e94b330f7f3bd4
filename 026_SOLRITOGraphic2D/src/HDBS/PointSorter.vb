' Orders PointD values for sorting by their X coordinate alone.
Imports SellaVia.Math
Namespace HDBS
    Public Class PointSorter
        Implements Collections.Generic.IComparer(Of PointD)

        Public Sub New()
            MyBase.New
        End Sub

        Public Function Compare(x As PointD, y As PointD) As Integer Implements Collections.Generic.IComparer(Of PointD).Compare
            ' Y is ignored, so comparing (2,5) with (2,1) returns 0 and treats them as equal.
            Return x.X.CompareTo(y.X)
        End Function
    End Class
End Namespace
