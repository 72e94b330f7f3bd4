''' <summary>
''' Captures a viewport's base point and zoom factor as a serializable snapshot that is fixed once
''' built.
''' </summary>
<Serializable()>
Friend Class ViewPortState
#Region " Property "
    ''' <summary>
    ''' 視窗基準點
    ''' </summary>
    ''' <remarks>這是ViewPortState類別的屬性設定</remarks>
    ReadOnly Property BasePoint() As PointF = New PointF()

    ''' <summary>
    ''' Zoom 的比例
    ''' </summary>
    ''' <remarks>這是ViewPortState類別的屬性設定</remarks>
    ReadOnly Property ZoomValue() As Double
#End Region


#Region " Functions "
    Sub New(ByVal basePoint As PointF, ByVal zoomValue As Double)
        ' Read-only auto-properties can only be assigned in the constructor, so a snapshot never
        ' changes.
        Me.BasePoint = basePoint
        Me.ZoomValue = zoomValue
    End Sub
#End Region
End Class
