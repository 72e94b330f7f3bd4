' Draws a lattice girder in plan view as a row of fixed-length sub-elements. Each sub-element is
' placed along one axis from a start point and clipped against the given polygons. Only
' sub-elements that are not null after their reset are kept as children. Bounds are computed once,
' after all children are added.
Imports SellaVia.ViewGraphic

Public Class LatticeGirderElementPlan
    Inherits vp_PartPicture

    Private _subElements As Integer
    Private _length As Double
    Private _width As Double
    Private _startPoint As New vp_Point
    Private _orientation As LatticeGirderDirection
    Private _latticeGirder As New vp_Rectangle

    Public Sub New(ByVal viewPort As vp_Viewport,
                    ByVal length As Double,
                    ByVal width As Double,
                    ByVal startPoint As vp_Point,
                   ByVal orientation As LatticeGirderDirection,
                   ByVal insideClippingPolygon As vp_Polygon,
                   ByVal outsideClippingAreas As List(Of vp_Polygon))

        Me.Viewport = viewPort
        _length = length
        _width = width
        _startPoint = startPoint
        _orientation = orientation

        ' Assigning the Double quotient to an Integer rounds to the nearest whole number, not
        ' down. For example, 2.6 sub-lengths gives 3 pieces, and 2.4 gives 2.
        _subElements =
            _length / LatticeGirderSubElementPlan.Length

        For i = 0 To _subElements - 1

            Dim subElement As LatticeGirderSubElementPlan

            ' North and South lay pieces out along Y. Every other direction steps along X, so
            ' piece i starts i sub-lengths from the start point.
            If _orientation = LatticeGirderDirection.North Or
                _orientation = LatticeGirderDirection.South Then

                subElement = New LatticeGirderSubElementPlan(Me.Viewport, orientation,
                                    New SellaVia.ViewGraphic.vp_Point(_startPoint.X, (_startPoint.Y + (i * LatticeGirderSubElementPlan.Length))),
                                    insideClippingPolygon,
                                    outsideClippingAreas)
                ' Reset runs before the null test, so the test sees the state Reset leaves.
                subElement.Reset()

                If subElement.IsNotNullElement Then
                    Me.Add(subElement)
                End If

            Else

                subElement = New LatticeGirderSubElementPlan(Me.Viewport, orientation,
                            New SellaVia.ViewGraphic.vp_Point((_startPoint.X + (i * LatticeGirderSubElementPlan.Length)), _startPoint.Y),
                            insideClippingPolygon,
                            outsideClippingAreas)

                subElement.Reset()

                If subElement.IsNotNullElement Then
                    Me.Add(subElement)
                End If
            End If

        Next

        ' Called after the loop so the bounds cover every child that was added.
        SetBounds()

    End Sub

    ''' <summary>
    ''' Sizes a girder from a piece count without a viewport or any child parts. SubElements is left
    ''' at 0.
    ''' </summary>
    Public Sub New(ByVal subElementsCount As Integer)
        _length = subElementsCount * LatticeGirderSubElementPlan.Length
        _width = LatticeGirderSubElementPlan.Width
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Changing these values later does not rebuild the child parts or their bounds.
    ''' </summary>
    Public Property Width As Double
        Get
            Return _width
        End Get
        Set(value As Double)
            _width = value
        End Set
    End Property

    Public Property Length As Double
        Get
            Return _length
        End Get
        Set(value As Double)
            _length = value
        End Set
    End Property

    Public Property SubElements As Integer
        Get
            Return _subElements
        End Get
        Set(value As Integer)
            _subElements = value
        End Set
    End Property

    Public Property StartPoint As vp_Point
        Get
            Return _startPoint
        End Get
        Set(value As vp_Point)
            _startPoint = value
        End Set
    End Property

    Public Property Orientation As LatticeGirderDirection
        Get
            Return _orientation
        End Get
        Set(value As LatticeGirderDirection)
            _orientation = value
        End Set
    End Property


#End Region

End Class
