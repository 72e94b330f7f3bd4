''' <summary>
''' A screen coordinate system of the 2D window: origin and end point of its axes in pixels, the
''' line width of the axes and the labels of the vertical and the horizontal axis.
''' </summary>
Public Class CoordinateSystem

    Private ReadOnly m_origin As Point
    Private ReadOnly m_end As Point
    Private ReadOnly m_lineWidth As Integer
    Private ReadOnly m_verticalLabel As String
    Private ReadOnly m_horizontalLabel As String

    Public Sub New(ByVal origin As Point, ByVal endPoint As Point, ByVal lineWidth As Integer, ByVal verticalLabel As String, ByVal horizontalLabel As String)
        m_origin = origin
        m_end = endPoint
        m_lineWidth = lineWidth
        m_verticalLabel = verticalLabel
        m_horizontalLabel = horizontalLabel
    End Sub

End Class
