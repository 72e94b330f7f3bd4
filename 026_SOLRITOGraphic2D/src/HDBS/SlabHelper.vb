' Sizes the slab drawing around a support. GetSlabPartsLength finds the slab lengths left and
' right of a support of thickness t from the stud rails of the arrangement service and from the
' left and right loads, and returns the total. GetSlabWidth gives the width to draw.
Imports System
Imports ASFrame.Extensions
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Namespace HDBS
Public Class SlabHelper

    ''' <summary>
    ''' Returns lL + t + lR. Example: t = 20, H = 25, no rails, EndSupport, no loads gives
    ''' lL = 0 and lR = 150, so the result is 170.
    ''' </summary>
    Public Shared Function GetSlabPartsLength(serviceContainer As IApplicationService, pos As IPositionHDBS, ByRef lL As Double, ByRef lR As Double, ByRef t As Double) As Double
        Dim ml = Linear.cm
        Dim slab = pos.Geometry.Slab

        ' Support thickness in cm. It is also returned through the ByRef t.
        t = pos.Geometry.Support.T.Value(ml)

        Dim addToLeft = 0.0#
        Dim addToRight = 0.0#

        ' Without rails, the extremes default to the support faces. For t = 20 this gives
        ' addToRight = -10/10 - 10 = -9, which is negative, so the 6·H fallback applies.
        Dim leftXPos = -t / 2
        Dim rightXPos = t / 2
        Dim csList = serviceContainer.GetService(Of IArrangementService)()
        If csList IsNot Nothing Then
            Dim rl = csList.StudRailList
            ' The first rail seeds both extremes whatever its direction. Every rail, the first
            ' included, then counts only at angles 90, 0 or about 180.
            If rl IsNot Nothing AndAlso rl.Count > 0 Then
                leftXPos = rl.Item(0).InsertPoint.X
                rightXPos = rl.Item(0).InsertPoint.X
                For i As Integer = 0 To rl.Count - 1
                    If rl(i).Direction.Angle = 90 Then
                        leftXPos = Math.Min(leftXPos, rl(i).InsertPoint.X)
                        rightXPos = Math.Max(rightXPos, rl(i).InsertPoint.X)
                    ElseIf rl(i).Direction.Angle = 0 Then
                        leftXPos = Math.Min(leftXPos, rl(i).InsertPoint.X)
                        rightXPos = Math.Max(rightXPos, rl(i).InsertPoint.X + rl(i).Length)
                    ElseIf Math.Abs(rl(i).Direction.Angle - 180) < 0.01 Then
                        leftXPos = Math.Min(leftXPos, rl(i).InsertPoint.X - rl(i).Length)
                        rightXPos = Math.Max(rightXPos, rl(i).InsertPoint.X)
                    End If
                Next
            End If
        End If

        ' Rail extremes are divided by 10 before being compared with t/2. With t = 20 and the
        ' leftmost rail reaching X = -400, addToLeft = -10 - (-40) = 30.
        addToLeft = (-t / 2) - (leftXPos / 10.0)
        addToRight = (rightXPos / 10) - (t / 2)
        ' If rails reach past the right face, lR is that overhang plus H. Otherwise it is 6·H; for
        ' example, H = 25 gives 150.
        lR = CDbl(IIf(addToRight > 0, addToRight + slab.H.Value(ml), 6 * slab.H.Value(ml)))
        ' lL stays 0 unless the support is IntermediatesSupports.
        lL = CDbl(IIf(pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports), CDbl(IIf(addToLeft > 0, addToLeft + slab.H.Value(ml), 6 * slab.H.Value(ml))), 0))

        ' With intermediate supports, a positive left line load or point load raises lL to at
        ' least its distance A plus H. And does not short-circuit, so every operand is evaluated.
        If (pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports) And pos.Loads.Left.LoadOption.Equals(ELoadOption.LineLoad) And pos.Loads.Left.LineGdQd.Value(Lineload.kN_m) > 0) Then
            lL = Math.Max(lL, pos.Loads.Left.LineA.Value(ml) + slab.H.Value(ml))
        End If

        If (pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports) And pos.Loads.Left.LoadOption.Equals(ELoadOption.PointLoad) And pos.Loads.Left.PointGdQd.Value(Pointload.kN) > 0) Then
            lL = Math.Max(lL, pos.Loads.Left.PointA.Value(ml) + slab.H.Value(ml))
        End If

        ' Right loads extend lR for any support type, again to at least A plus H.
        If (pos.Loads.Right.LoadOption.Equals(ELoadOption.LineLoad) And pos.Loads.Right.LineGdQd.Value(Lineload.kN_m) > 0) Then
            lR = Math.Max(lR, pos.Loads.Right.LineA.Value(ml) + slab.H.Value(ml))
        End If

        If (pos.Loads.Right.LoadOption.Equals(ELoadOption.PointLoad) And pos.Loads.Right.PointGdQd.Value(Pointload.kN) > 0) Then
            lR = Math.Max(lR, pos.Loads.Right.PointA.Value(ml) + slab.H.Value(ml))
        End If

        Return lL + t + lR
    End Function


    ''' <summary>
    ''' An ENDLESS slab is drawn 100 wide, and any other option uses Beff in cm.
    ''' </summary>
    Public Shared Function GetSlabWidth(serviceContainer As IApplicationService, pos As IPositionHDBS) As Double
        Dim measurement = Linear.cm
        Dim b As Double
        If pos.Geometry.Slab.SlabWidthOption.Equals(ESlabWidthOption.ENDLESS) Then
            b = 100
        Else
            b = pos.Geometry.Slab.Beff.Value(measurement)
        End If
        Return b
    End Function
End Class
End Namespace
