''' <summary>
''' Degree-based angle helpers: trig functions that convert the degree argument to radians, two
''' arctangents that map X and Y components onto 0 to 360 degrees, and an overlap test for two
''' angular openings. Each opening is given as an upper bound Alpha1 and a lower bound Alpha2.
''' Openings on different sides of 360 are first moved into the same turn and then classified.
''' </summary>
Public Class Functions
#Region "Public Sub|Function()"

#Region "Winkelfunktionen"

   ''' <summary>
   ''' Father: Data_Stiramens_v2, Function: ATNXY,
   ''' </summary>
   Public Shared Function AtanGrad(X As Double, ByVal Y As Double) As Double
      Dim ATNValue As Double

      If X <> 0 Then
         ' Math.Atan only yields -90 to 90, so the quadrant is restored below: X = -1, Y = 1 gives
         ' -45 + 180 = 135, and X = 1, Y = -1 gives -45 + 360 = 315.
         ATNValue = Math.Atan(Y / X) * 180 / Math.PI
         If (X < 0 And Y >= 0) Then
            ATNValue = ATNValue + 180
         ElseIf (X < 0 And Y < 0) Then
            ATNValue = ATNValue + 180
         ElseIf (X > 0 And Y < 0) Then
            ATNValue = ATNValue + 360
         End If
      Else
         ' X = 0 skips the division; X = 0 with Y = 0 yields 90.
         If Y >= 0 Then
            ATNValue = 90
         Else
            ATNValue = 270
         End If
      End If

      Return ATNValue

   End Function

   Public Shared Function SinGrad(Alfa As Double) As Double
      Return Math.Sin(Alfa * Math.PI / 180)
   End Function

   Public Shared Function CosGrad(Alfa As Double) As Double
      Return Math.Cos(Alfa * Math.PI / 180)
   End Function

   Public Shared Function TanGrad(Alfa As Double) As Double
      Return Math.Tan(Alfa * Math.PI / 180)
   End Function

   Public Shared Function ACosGrad(X As Double) As Double
      ' Arccosine built from Atan as atan(-X/sqrt(1-X²)) + 90°, so X = 0.5 gives -30 + 90 = 60
      ' degrees.
      Return (Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1)) * 180 / Math.PI
   End Function


#End Region

#Region "Schnittpunkte"

   ''' <summary>
   ''' Bounds compare inclusively, so touching openings count as a hit; the ByRef outputs are
   ''' written only on a hit and keep the caller's values otherwise.
   ''' </summary>
   Public Shared Function Schnitt_Schnittwinkel(Öff_1_Alpha1 As Double, Öff_1_Alpha2 As Double, Öff_2_Alpha1 As Double, Öff_2_Alpha2 As Double,
        Optional ByRef W1_in_W2 As Boolean = Nothing, Optional ByRef W2_in_W1 As Boolean = Nothing, Optional ByRef ÜberschneidungsWinkel As Double = Nothing) As Boolean

      Dim Schnitt As Boolean = False

      'Alphas auf 360± verschieben, falls nötig
      If Öff_1_Alpha1 > 360 And Öff_1_Alpha2 > 360 And Öff_2_Alpha1 < 360 And Öff_2_Alpha2 < 360 Then
         Öff_2_Alpha1 = Öff_2_Alpha1 + 360
         Öff_2_Alpha2 = Öff_2_Alpha2 + 360
      End If
      If Öff_2_Alpha1 > 360 And Öff_2_Alpha2 > 360 And Öff_1_Alpha1 < 360 And Öff_1_Alpha2 < 360 Then
         Öff_1_Alpha1 = Öff_1_Alpha1 + 360
         Öff_1_Alpha2 = Öff_1_Alpha2 + 360
      End If

      If Öff_1_Alpha1 > 360 And Öff_1_Alpha2 > 360 And Öff_2_Alpha1 < 360 And Öff_2_Alpha2 < 360 Then
         Öff_2_Alpha1 = Öff_2_Alpha1 + 360
         Öff_2_Alpha2 = Öff_2_Alpha2 + 360
      End If
      If Öff_2_Alpha1 > 360 And Öff_2_Alpha2 > 360 And Öff_1_Alpha1 < 360 And Öff_1_Alpha2 < 360 Then
         Öff_1_Alpha1 = Öff_1_Alpha1 + 360
         Öff_1_Alpha2 = Öff_1_Alpha2 + 360
      End If

      'Falls Öff_1 kleiner als öff_2
      If Öff_1_Alpha1 > 360 And Öff_2_Alpha2 + 360 <= Öff_1_Alpha1 Then
         Öff_2_Alpha1 = Öff_2_Alpha1 + 360
         Öff_2_Alpha2 = Öff_2_Alpha2 + 360
      ElseIf Öff_2_Alpha1 > 360 And Öff_1_Alpha2 + 360 <= Öff_2_Alpha1 Then   'Falls Öff_2 kleiner als öff_1
         Öff_1_Alpha1 = Öff_1_Alpha1 + 360
         Öff_1_Alpha2 = Öff_1_Alpha2 + 360
      End If

      ' Opening 2's upper bound lies in opening 1: with 50..10 and 30..0 this holds, 10 > 0 rules
      ' out containment, and the overlap is 30 - 10 = 20.
      If Öff_1_Alpha1 >= Öff_2_Alpha1 And Öff_1_Alpha2 <= Öff_2_Alpha1 Then
         Schnitt = True

         If Öff_1_Alpha2 <= Öff_2_Alpha2 Then
            ' Opening 2 lies wholly in opening 1, so its width is the overlap and the later checks
            ' are skipped.
            W2_in_W1 = True
            ÜberschneidungsWinkel = Öff_2_Alpha1 - Öff_2_Alpha2
            Return Schnitt
         Else
            ÜberschneidungsWinkel = Öff_2_Alpha1 - Öff_1_Alpha2
         End If

      End If
      ' Opening 2's lower bound lies in opening 1, so the overlap reaches up to opening 1's upper
      ' bound.
      If Öff_1_Alpha1 >= Öff_2_Alpha2 And Öff_1_Alpha2 <= Öff_2_Alpha2 Then
         Schnitt = True
         ÜberschneidungsWinkel = Öff_1_Alpha1 - Öff_2_Alpha2
      End If

      If Öff_2_Alpha1 >= Öff_1_Alpha1 And Öff_2_Alpha2 <= Öff_1_Alpha1 And Öff_2_Alpha2 <= Öff_1_Alpha2 Then
         Schnitt = True
         W1_in_W2 = True
         ÜberschneidungsWinkel = Öff_1_Alpha1 - Öff_1_Alpha2
      End If


      Return Schnitt

   End Function
#End Region

#End Region
   ''' <summary>
   ''' Works from absolute values, then picks the quadrant: X = -1, Y = -1 gives 180 + 45 = 225, and
   ''' X = 0 with Y &lt; 0 gives 360 - 90 = 270.
   ''' </summary>
   Public Shared Function ATN2(X As Double, Y As Double) As Double
        Dim atn1 As Double

        If X <> 0 Then
            atn1 = Math.Atan(Math.Abs(Y) / Math.Abs(X)) * 180 / Math.PI
        Else
            atn1 = 90
        End If

        If X >= 0 And Y >= 0 Then
            ATN2 = atn1
        ElseIf X < 0 And Y >= 0 Then
            ATN2 = 180 - atn1
        ElseIf X < 0 And Y < 0 Then
            ATN2 = 180 + atn1
        Else
            ATN2 = 360 - atn1
        End If
    End Function
End Class
