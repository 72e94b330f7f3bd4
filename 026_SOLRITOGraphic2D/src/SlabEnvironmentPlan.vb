' Draws dash-dot continuation lines next to the column for unit cases 8 and 9, using the column
' sizes a and b in the unit shared with SlabPlan. Init clears the item and stores slab, column and
' case. InitGraphic then creates four lines for case 8 or two for case 9 and hands off to
' SetGraphic, which positions them. Modify only repeats SetGraphic, so the number of lines is
' fixed at Init. Lines are laid out around the origin, then mirrored or rotated about it according
' to the column's edge flags, and the bounds are recomputed last.
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports System.Drawing.Drawing2D
Imports SOLRITO.Project
Imports SOLRITO.Contracts

Public Class SlabEnvironmentPlan
    : Inherits AGraphicItem


    '----- Die Fundamentplatte um deren Umgebung es hier geht
    Private slab As Slab
    '----- Die im Slab enthaltene Stütze
    Private column As Column
    Private geoCase As Integer
    ''' <summary>
    ''' Has five slots (upper bound 4), of which at most the first four are filled.
    ''' </summary>
    Private continuationLine(4) As vp_Line
    ''' <summary>
    ''' Taken from SlabPlan when the item is created, so both plans read column sizes in the same
    ''' unit.
    ''' </summary>
    Private measurementUnit As MeasurementUnit(Of SellaVia.Measurement.Linear) = SlabPlan.measurementUnit


    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)

        MyBase.New(_Viewport, serviceContainer)

    End Sub

    Public Overrides Sub Init(ByRef position As HDBPosition)

        Clear()

        slab = position.Geometry.Slab
        column = position.Geometry.Column
        geoCase = position.Common.UnitCase

        InitGraphic()

    End Sub

    Private Sub InitGraphic()

        Dim anzahl As Integer = 0

        ' For any other case no lines are created, and SetGraphic only recomputes the bounds.
        Select Case geoCase

            Case 8
                anzahl = 4

            Case 9
                anzahl = 2

        End Select

        For i As Integer = 0 To anzahl - 1

            continuationLine(i) = New vp_Line()
            continuationLine(i).LineStyle = DashStyle.DashDot

            MyBase.Add(continuationLine(i))

        Next

        SetGraphic()

    End Sub

    Public Overrides Sub InitPrinting(specification As String)


    End Sub

    Public Overrides Sub Modify(changedProperty As String)

        SetGraphic()

    End Sub

    Private Sub SetGraphic()

        Select Case geoCase

            Case 8
                Dim rSt As Double
                rSt = Math.Min(column.a(measurementUnit), column.b(measurementUnit))

                Dim quadraticScStNarrowSide As Double
                Dim quadraticScStLongSide As Double
                Dim quadraticScStDefinedSide As Double

                quadraticScStNarrowSide = column.a(measurementUnit)
                quadraticScStLongSide = column.b(measurementUnit)
                quadraticScStDefinedSide = column.a(measurementUnit)

                Dim rSt1 As Double
                Dim rSt2 As Double
                Dim rSt3 As Double
                Dim rSt4 As Double

                ' Example with a = 30 and b = 40: rSt1 = 15, rSt2 = 35, rSt3 = rSt4 = 30, giving
                ' lines (0,15)-(0,35), (30,15)-(30,35), (0,15)-(-20,15) and (0,-15)-(-20,-15).
                rSt1 = quadraticScStDefinedSide / 2
                rSt2 = quadraticScStDefinedSide / 2 + 20
                rSt3 = rSt
                rSt4 = quadraticScStDefinedSide
                continuationLine(0).SetValue(AX:=0, AY:=rSt1, EX:=0, EY:=rSt2)
                continuationLine(1).SetValue(AX:=rSt, AY:=rSt1, EX:=rSt, EY:=rSt1 + 20)
                continuationLine(2).SetValue(AX:=-rSt4 + rSt3, AY:=-rSt1 + rSt3, EX:=-rSt4 + rSt3 - 20, EY:=-rSt1 + rSt3)
                continuationLine(3).SetValue(AX:=-rSt4 + rSt3, AY:=-rSt1, EX:=-rSt4 + rSt3 - 20, EY:=-rSt1)

                ' Shifts everything horizontally by rSt4/2 − rSt3, which is −15 in the example
                ' above.
                Move(dx:=rSt4 / 2 - rSt3, dy:=0)

                ' Both mirrors can apply when the column is at the right and the bottom edge.
                If column.IsEdgeRight Then

                    Mirror(BasisPoint:=New vp_Point, Angle:=90)

                End If

                If column.IsEdgeDown Then

                    Mirror(BasisPoint:=New vp_Point, Angle:=0)

                End If

            Case 9

                Dim rSt1 As Double = 0
                Dim rSt2 As Double = 0

                rSt1 = column.a(measurementUnit)
                rSt2 = column.b(measurementUnit)

                ' Two vertical lines of length 20 rise from the column's upper corners; a = 30 and
                ' b = 40 give (-15,20)-(-15,40) and (15,20)-(15,40).
                continuationLine(0).SetValue(AX:=-rSt1 / 2, AY:=rSt2 / 2, EX:=-rSt1 / 2, EY:=rSt2 / 2 + 20)
                continuationLine(1).SetValue(AX:=rSt1 / 2, AY:=rSt2 / 2, EX:=rSt1 / 2, EY:=rSt2 / 2 + 20)

                ' Only the first matching flag is applied, checked in the order down, left, right;
                ' with none set, the lines stay above the column.
                If column.IsEdgeDown Then

                    Drive(DrivePoint:=New vp_Point, Angle:=180)

                ElseIf column.IsEdgeLeft Then

                    Drive(DrivePoint:=New vp_Point, Angle:=90)

                ElseIf column.IsEdgeRight Then

                    Drive(DrivePoint:=New vp_Point, Angle:=270)

                End If

        End Select

        ' Runs after every transformation, so the bounds cover the final positions.
        SetBounds()

    End Sub

End Class
