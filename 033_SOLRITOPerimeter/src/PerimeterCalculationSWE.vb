' Overrides three corner cases of the base perimeter calculation so that the gross critical
' perimeter becomes one straight 45-degree line. Case4 and Case7 first hand off to other base
' cases, depending on the perimeter ID and the design code's inner or outer perimeter type, and
' build the line only when none of those apply; Case8 always builds it. Each builder offsets a
' point diagonally by ls and intersects the diagonal through it with a horizontal and a vertical
' boundary line. It then mirrors the result according to PL.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Common
Imports SellaVia.Math
Imports ASFrame.Extensions
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Perimeter.Calculation


Public Class PerimeterCalculationSWE
    Inherits PerimeterCalculation

#Region "Construct"

    Public Sub New(ServiceContainer As IApplicationService, ByVal designCodeCalculation As DesignCodeMethodBase)
        MyBase.New(ServiceContainer, designCodeCalculation)
    End Sub

#End Region


#Region "Methods"

    Protected Overrides Sub SetUcritPerimeter_Case4(ByVal ls As Double, ByVal u As SOLRITO.Contracts.IPerimeter)
        ' VB binds And tighter than Or, so this reads (ID not "ua" and inner type normal) or (ID
        ' "ua" and outer type normal and ID not "uGTS").
        If u.ID <> "ua" And m_designCodeCalculation.GetInnerPerimeterType = PerimeterType.NormalPerimeter Or u.ID = "ua" And m_designCodeCalculation.OuterPerimeterType = PerimeterType.NormalPerimeter And Not u.ID = "uGTS" Then
            SetUcritPerimeter_Case1(ls, u)
            Exit Sub
        ElseIf m_designCodeCalculation.GetInnerPerimeterType = PerimeterType.DirectionPerimeter Then
            SetUcritPerimeter_Case2(ls, u)
            Exit Sub
        ElseIf m_designCodeCalculation.GetInnerPerimeterType = PerimeterType.Tucked_in_diagonal Then
            SetUcritPerimeter_Case3(ls, u)
            Exit Sub
        End If

        ' Called before the first entry of LineList is written below.
        SetPerimeterElementsCount(u.Gross, 1, 0)

        ' CType raises an exception if the controller's model is not an HDBPosition.
        Dim Position As HDBPosition = CType(CType(m_serviceContainer.GetService(Of IViewController)(), IController).Model, HDBPosition)

        ' Splits the distance ls into equal x and y parts along the 45-degree diagonal.
        Dim dl As Double = ls / Math.Sqrt(2.0)
        Dim sqr2 As Double = Math.Sqrt(2.0)
        ' A point ls away from the column corner (a/2, -b/2); with a=400, b=300 and ls=200 this
        ' gives about (341.4, -291.4).
        Dim v_o_r As New Vector2D(m_designCodeCalculation.a / 2.0 + dl, -m_designCodeCalculation.b / 2.0 - dl)
        ' Upper end: the diagonal through v_o_r meets the horizontal line y = b/2 + e; with e=100
        ' that is about (882.8, 250).
        Dim v_o_l As Vector2D = VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, m_designCodeCalculation.b / 2.0 + Position.Geometry.Column.e(Linear.mm)), New Vector2D(1, 0), v_o_r, New Vector2D(sqr2, sqr2))
        ' Lower end: the same diagonal meets the vertical line x = -(a/2 + c); with c=100 that is
        ' about (-300, -932.8).
        Dim v_u_l As Vector2D = VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(-(m_designCodeCalculation.a / 2.0 + Position.Geometry.Column.c(Linear.mm)), 0), New Vector2D(0, -1), v_o_r, New Vector2D(-sqr2, -sqr2))
        DirectCast(u.Gross.LineList(0), PerimeterLine).SetValues(v_u_l.X, v_u_l.Y, v_o_l.X, v_o_l.Y)

        ' If Gross does not implement ITransform, the line keeps its unmirrored position.
        Dim T As ITransform = TryCast(u.Gross, ITransform)

        If T IsNot Nothing Then
            If PL.Rand_Unten Then
                T.Mirror(New PointD, 0)
            End If

            ' Both flags can be set, so both mirrors may apply in turn.
            If PL.Rand_Rechts Then
                T.Mirror(New PointD, 90)
            End If
        End If
    End Sub

    Protected Overrides Sub SetUcritPerimeter_Case7(ByVal ls As Double, ByVal u As SOLRITO.Contracts.IPerimeter)
        If u.ID <> "ua" And m_designCodeCalculation.GetInnerPerimeterType = PerimeterType.NormalPerimeter Or u.ID = "ua" And m_designCodeCalculation.OuterPerimeterType = PerimeterType.NormalPerimeter And Not u.ID = "uGTS" Then
            SetUcritPerimeter_Case5(ls, u)
            Exit Sub
        ElseIf (m_designCodeCalculation.GetInnerPerimeterType And PerimeterType.DirectionPerimeter) = PerimeterType.DirectionPerimeter Then
            SetUcritPerimeter_Case6(ls, u)
            Exit Sub
        End If

        SetPerimeterElementsCount(u.Gross, 1, 0)

        Dim Position As HDBPosition = CType(CType(m_serviceContainer.GetService(Of IViewController)(), IController).Model, HDBPosition)

        Dim dl As Double = ls / Math.Sqrt(2.0)
        Dim sqr2 As Double = Math.Sqrt(2.0)
        ' Places v_o_r at distance a/2 + ls from the origin along the diagonal; a=400 and ls=200
        ' give about (282.8, -282.8).
        Dim v_o_r As New Vector2D(m_designCodeCalculation.a / (2.0 * Math.Sqrt(2)) + dl, -m_designCodeCalculation.a / (2.0 * Math.Sqrt(2)) - dl)
        Dim v_o_l As Vector2D = VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, m_designCodeCalculation.a / 2.0 + Position.Geometry.Column.e(Linear.mm)), New Vector2D(1, 0), v_o_r, New Vector2D(sqr2, sqr2))
        Dim v_u_l As Vector2D = VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(-(m_designCodeCalculation.a / 2.0 + Position.Geometry.Column.c(Linear.mm)), 0), New Vector2D(0, -1), v_o_r, New Vector2D(-sqr2, -sqr2))
        DirectCast(u.Gross.LineList(0), PerimeterLine).SetValues(v_u_l.X, v_u_l.Y, v_o_l.X, v_o_l.Y)

        Dim T As ITransform = TryCast(u.Gross, ITransform)

        If T IsNot Nothing Then
            If PL.Rand_Unten Then
                T.Mirror(New PointD, 0)
            End If

            If PL.Rand_Rechts Then
                T.Mirror(New PointD, 90)
            End If
        End If
    End Sub

    Protected Overrides Sub SetUcritPerimeter_Case8(ByVal ls As Double, ByVal u As SOLRITO.Contracts.IPerimeter)
        ' Builds the diagonal line unconditionally, with no hand-off to other cases.
        SetPerimeterElementsCount(u.Gross, 1, 0)

        Dim Position As HDBPosition = CType(CType(m_serviceContainer.GetService(Of IViewController)(), IController).Model, HDBPosition)

        Dim dl As Double = ls / Math.Sqrt(2.0)
        Dim sqr2 As Double = Math.Sqrt(2.0)
        Dim v_o_r As New Vector2D(m_designCodeCalculation.a / 2.0 + dl, -m_designCodeCalculation.a / 2.0 - dl)
        ' Boundary lines sit at y = a/2 and x = -a/2, with no e or c offsets from the column.
        Dim v_o_l As Vector2D = VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(0, m_designCodeCalculation.a / 2.0), New Vector2D(1, 0), v_o_r, New Vector2D(sqr2, sqr2))
        Dim v_u_l As Vector2D = VectorGeo.GetPointOfIntersectionOfTwoLines(New Vector2D(-(m_designCodeCalculation.a / 2.0), 0), New Vector2D(0, -1), v_o_r, New Vector2D(-sqr2, -sqr2))
        DirectCast(u.Gross.LineList(0), PerimeterLine).SetValues(v_u_l.X, v_u_l.Y, v_o_l.X, v_o_l.Y)

        Dim T As ITransform = TryCast(u.Gross, ITransform)

        If T IsNot Nothing Then
            If PL.Rand_Unten Then
                T.Mirror(New PointD, 0)
            End If

            If PL.Rand_Rechts Then
                T.Mirror(New PointD, 90)
            End If
        End If
    End Sub

#End Region

End Class
