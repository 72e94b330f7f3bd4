' Lays out the perimeter around one column as twelve angular sectors around the column centroid,
' in degrees, and switches sectors off according to St.Fall and the PL.Rand_* flags. SetValue_SIA
' writes its results into class arrays shared with the rest of clsSOLRITO_u: mAlfa_A, mAlfa_E and
' mAlfa hold each sector's start, end and span, mSektor flags each sector on or off, and
' mWhS_A/mWhS_E hold one angular interval derived from the switched-off sectors. Inputs are the
' column sizes St.d and St.b, the offset ls and the SIA values picked by PL.norm. The steps run in
' a fixed order (reset, offsets, default spans, per-case trimming, span recount, interval), and
' each step reads what the earlier ones left in the shared fields.
Option Strict Off
Option Explicit On

Imports SOLRITO.Calculation.Kernel.utils
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Norms.Shear
Imports SOLRITO.Contracts.Norms.Shear.SIA
Imports SOLRITO.Contracts.Norms.Shear_durchlochte_Platten
Imports SOLRITO.DependencyRules.Contracts
Imports SOLRITO.Perimeter.Contracs
Imports SOLRITO.Project
Imports SellaVia.Common.Attributes
Imports SellaVia.Common.Base
Imports SellaVia.Common.Contracts
Imports SellaVia.Math

Partial Public Class clsSOLRITO_u

	''' <summary>
	''' Fills the sector fields for column St in slab PL at offset ls; ua = True makes every SIA
	''' read use the A-suffixed members (aA0, bA0, deltaA) instead of a0, b0 and delta. St.Fall is
	''' matched as an exact string, so an unknown value takes the Case Else default in the first
	''' Select and is skipped by all later ones.
	''' </summary>
	Private Sub SetValue_SIA(St As clsSOLRITO_Stütze, PL As clsSOLRITO_Platte, ls As Double, Optional ua As Boolean = False)

#Region "Deklaration"

		Dim SIAClass As ISIAClass = Nothing

		' Precondition: PL.norm must be SIA_ZUL, SIA_ZUL_2017 or SIA_ZUL_2021, because for any
		' other norm SIAClass stays Nothing and the member reads below cannot succeed.
		select case PL.norm
            Case EnumDictionary.eNorm.SIA_ZUL
				SIAClass = SIA
            Case EnumDictionary.eNorm.SIA_ZUL_2017, EnumDictionary.eNorm.SIA_ZUL_2021
				SIAClass = SIA262
		End select

		Dim i As Integer

		' Resets the arrays shared with earlier calls, so every sector starts out enabled and
		' every angle starts at 0 (Nothing assigned to a Double gives 0); without this, flags
		' switched off in a previous run would carry over.
		For i = 0 To UBound(mAlfa_A)
			mAlfa_A(i) = Nothing
			mAlfa_E(i) = Nothing
			mAlfa(i) = Nothing
			mSektor(i) = True
		Next i

		' mSa is the distance from the column centre to the straight part of the perimeter in the
		' direction of sectors 1 and 7, e.g. St.d = 40 and ls = 10 give 30.
		mSa = St.d / 2 + ls
		Dim hS As Double = St.d / 2
		Dim bS As Double = St.b / 2

        'Verschiebung der Durchstanzperimeter zum Schwerpunkt der Stütze
        'in Richtung der Hauptachsen
		Dim mSbx As Double = 0
		Dim mSby As Double = 0
		Dim n1, n2 As Double
		Dim alpha4 As Double
		Dim a17 As Double
		Dim a1 As Integer

		' Default offsets: the SIA value scaled by one tenth minus half the matching column size,
		' so b-values pair with St.b for mSbx and a-values with St.d for mSby; the cases below may
		' overwrite them.
		If ua = True Then
			mSbx = SIAClass.bA0 / 10 - St.b / 2
			mSby = SIAClass.aA0 / 10 - St.d / 2
		Else
			mSbx = SIAClass.b0 / 10 - St.b / 2
			mSby = SIAClass.a0 / 10 - St.d / 2
		End If

#End Region

		' Chooses mSb, the distance in the direction of sectors 4 and 10, plus the offsets and
		' alpha4 for each case; only fall6, fall7 and fall11 set alpha4 here, and fall10 sets it
		' further down.
		Select Case St.Fall
            Case Is = "fall6"
				' In fall6 both offsets take the same b-value without subtracting half the column,
				' so mSbx equals mSby.
				mSb = mSa

				If ua = True Then
					mSbx = SIAClass.bA0 / 10
                    mSby = mSbx
					alpha4 = SIAClass.deltaA
				Else
					mSbx = SIAClass.b0 / 10
                    mSby = mSbx
					alpha4 = SIAClass.delta
				End If

            Case is = "fall7"
				' In fall7 the offsets are the scaled SIA values themselves, with no half column
				' subtracted.
				mSb = mSa

				If ua = True Then
					mSbx = SIAClass.bA0 / 10
					mSby = SIAClass.aA0 / 10
					alpha4 = SIAClass.deltaA

				Else
					mSbx = SIAClass.b0 / 10
					mSby = SIAClass.a0 / 10
					alpha4 = SIAClass.delta

				End If

            Case is = "fall8"
				mSb = mSa
				If ua = True Then
					mSby = SIAClass.aA0 / 10 - St.d / 2
				Else
					mSby = SIAClass.a0 / 10 - St.d / 2
				End If

				' In fall8 both offsets come from the a-value, and hS and bS both take half of
				' St.d, so the column is measured with St.d in both directions.
				mSbx = mSby
                hS = St.d/2
                bS = hS
			Case is = "fall9"
				' In fall9 an edge flagged at top or bottom takes the offset from the b-value less
				' bS; otherwise it takes the a-value less half of St.d, and mSbx is then copied
				' from mSby.
				mSb = bS + ls
				If PL.Rand_Oben = True Or PL.Rand_Unten = true Then
					If ua = True Then
						mSby = SIAClass.bA0 / 10 - bS
					Else
						mSby = SIAClass.b0 / 10 - bS
					End If
				Else
					If ua = True Then
						mSby = SIAClass.aA0 / 10 - St.d / 2
					Else
						mSby = SIAClass.a0 / 10 - St.d / 2
					End If
				End If
                mSbx = mSby

			Case is = "fall10"
				' In fall10 only one offset is replaced, by half the difference of the column
				' sides along the longer side; the other keeps its default from the declaration
				' block, e.g. St.d = 60 and St.b = 40 give mSby = 10.
				mSb = bS + ls
				If St.d >= St.b Then
					mSby = (St.d - St.b) / 2
                Else
                    mSbx = (St.b - St.d) / 2
				End If

            Case is = "fall11"
				' In fall11 the offset is the scaled a-value minus half the side difference (St.d
				' - St.b), and the same value is used for both axes.
				mSb = bS + ls
				If ua = True Then
					mSby = SIAClass.aA0/10 - (St.d - St.b)/2
                    mSbx = mSby
					alpha4 = SIAClass.deltaA
				Else
                    mSby = SIAClass.a0/10 - (St.d - St.b)/2
                    mSbx = mSby
					alpha4 = SIAClass.delta
				End If

			Case Else
				mSb = bS + ls
		End Select


		' Each corner sector pair is split at 45°; fall5 later reuses mBeta(1) to mBeta(3) for its
		' own values.
		mBeta(1) = 45
		mBeta(2) = 45
		mBeta(3) = 45
		mBeta(4) = 45

		Select Case St.Fall
            ' Default layout: sectors 1 and 7 face the straight sides at distance mSa, sectors 4
            ' and 10 face the sides at distance mSb, and each corner between them is split into
            ' two sectors (2/3, 5/6, 8/9, 11/12).
            Case is = "fall1", "fall2", "fall3", "fall4", "fall6", "fall7", "fall8", "fall9"
				mAlfa(1) = 2 * AtanGrad(mSa, bS)

				' n1 and n2 are the components of ls along the two axes at the split angle mBeta,
				' which locate the split point on the rounded corner beyond the column corner (bS,
				' hS).
				n1 = ls * CosGrad(mBeta(1))
				n2 = ls * SinGrad(mBeta(1))
				' The angle to the split point, less the half of sector 1 that lies on that side,
				' gives the first corner sector; sector 3 takes whatever is left up to the angle
				' used for sector 4's edge.
				mAlfa(2) = AtanGrad(hS + n1, bS + n2) - mAlfa(1) / 2
				mAlfa(3) = AtanGrad(hS, mSb) - mAlfa(1) / 2 - mAlfa(2)

				mAlfa(4) = 2 * AtanGrad(mSb, hS)

				' The layout is symmetric: sectors 7 and 10 copy sectors 1 and 4, and each corner
				' repeats the same split using its own mBeta entry.
				mAlfa(7) = mAlfa(1)

				n1 = ls * CosGrad(mBeta(2))
				n2 = ls * SinGrad(mBeta(2))
				mAlfa(6) = AtanGrad(hS + n1, bS + n2) - mAlfa(7) / 2
				mAlfa(5) = AtanGrad(hS, mSb) - mAlfa(7) / 2 - mAlfa(6)

				n1 = ls * CosGrad(mBeta(3))
				n2 = ls * SinGrad(mBeta(3))
				mAlfa(8) = AtanGrad(hS + n1, bS + n2) - mAlfa(7) / 2
				mAlfa(9) = AtanGrad(hS, mSb) - mAlfa(7) / 2 - mAlfa(8)

				mAlfa(10) = mAlfa(4)

				n1 = ls * CosGrad(mBeta(4))
				n2 = ls * SinGrad(mBeta(4))
				mAlfa(12) = AtanGrad(hS + n1, bS + n2) - mAlfa(1) / 2
				mAlfa(11) = AtanGrad(hS, mSb) - mAlfa(1) / 2 - mAlfa(12)

				' mAlfa(0) accumulates the spans of all twelve sectors.
				mAlfa(0) = mAlfa(1)

                For a1 = 2 To 12
					mAlfa(0) = mAlfa(0) + mAlfa(a1)
                Next a1

				' Sector 1 is centred on 0°, so it starts at minus half its span, and each
				' following sector starts where the previous one ends; e.g. spans of 60 and 15
				' give sector 1 from -30 to 30 and sector 2 from 30 to 45.
				mAlfa_A(1) = -mAlfa(1) / 2
                For a1 = 1 To 11
					mAlfa_E(a1) = mAlfa_A(a1) + mAlfa(a1)
					mAlfa_A(a1 + 1) = mAlfa_E(a1)
                Next a1
                mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)

            ' For fall10 and fall11 the column is treated as a rectangle whose longer side has a
            ' straight part of half the side difference; with St.d >= St.b, sectors 1 and 7 get
            ' zero span.
            Case is = "fall10", "fall11"
                mAlfa(1) = 2*AtanGrad(mSa, Math.Max(0, (St.b - St.d)/2))

				n1 = ls * CosGrad(mBeta(1))
				n2 = ls * SinGrad(mBeta(1))
                If St.d >= St.b Then
                    mAlfa(1) = 0
                    ' Angle, seen from the centroid, of the point at 45° on a circle of radius
                    ' St.b/2 + ls whose centre is shifted by (St.d - St.b)/2; with St.d = St.b
                    ' this reduces to atan(1) = 45°.
                    mAlfa(2) = Math.Atan(SinGrad(45)*(St.b/2 + ls)/((St.d - St.b)/2 + CosGrad(45)*(St.b/2 + ls)))*180/Math.PI
                    mAlfa(3) = AtanGrad((St.d - St.b)/2, mSb) - mAlfa(2)
                    mAlfa(4) = 2*AtanGrad(mSb, (St.d - St.b)/2)
                Else
                    mAlfa(1) = 2*AtanGrad(mSa, (St.b - St.d)/2)
                    ' Same construction for St.b > St.d, with the shift added to the other
                    ' component and half of sector 1 taken off; sector 3 then fills up to 90° less
                    ' half of sector 1.
                    mAlfa(2) = Math.Atan((SinGrad(45)*(St.d/2 + ls) + (St.b - St.d)/2)/(CosGrad(45)*(St.d/2 + ls)))*180/Math.PI - mAlfa(1)/2
                    mAlfa(3) = 90 - mAlfa(2) - mAlfa(1)/2
                    mAlfa(4) = 0
                End If

                mAlfa(4) = 2 * AtanGrad(mSb, Math.Max(0, (St.d - St.b)/2))

                ' The corner sectors of the other three quadrants mirror sectors 2 and 3, so all
                ' four corners take the same spans.
                mAlfa(7) = mAlfa(1)

                mAlfa(6) = mAlfa(2)
                mAlfa(5) = mAlfa(3)

                mAlfa(8) = mAlfa(2)
                mAlfa(9) = mAlfa(3)

                mAlfa(10) = mAlfa(4)

                mAlfa(12) = mAlfa(2)
                mAlfa(11) = mAlfa(3)

                mAlfa(0) = mAlfa(1)

                For a1 = 2 To 12
                    mAlfa(0) = mAlfa(0) + mAlfa(a1)
                Next a1

                mAlfa_A(1) = -mAlfa(1) / 2
                For a1 = 1 To 11
                    mAlfa_E(a1) = mAlfa_A(a1) + mAlfa(a1)
                    mAlfa_A(a1 + 1) = mAlfa_E(a1)
                Next a1
                mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)

		End Select

		' Per-case trimming: switches off the sectors on the flagged side and moves the bounds of
		' the neighbouring sectors to the angles where the perimeter meets the offset line.
		Select Case St.Fall
            Case is = "fall1"

            Case is = "fall2"
                    ' fall2 switches off one half (2 to 6 or 8 to 12) and ends or starts sector 1
                    ' at the angle set by mSa and the offset mSbx.
                    If PL.Rand_Oben = True Then
                        For a1 = 2 To 6
                            mSektor(a1) = False
                        Next a1
                        mAlfa_E(1) = AtanGrad(mSa, mSbx)

                        ' When sector 1 would span more than 90°, its start is moved by a full
                        ' turn.
                        If mAlfa_E(1) - mAlfa_A(1) > 90 Then
                            mAlfa_A(1) = mAlfa_A(1) + 360
                        End If

                        mAlfa_A(7) = AtanGrad(-mSa, mSbx)
	
				Else
                        For a1 = 8 To 12
                            mSektor(a1) = False
                        Next a1
                        mAlfa_A(1) = AtanGrad(mSa, -mSbx)
                        ' Moving the end by a full turn keeps sector 1's end above its start once
                        ' the start has been moved to the new angle.
                        If mAlfa_A(1) > mAlfa_E(1) Then
                            mAlfa_E(1) = mAlfa_E(1) + 360
                        End If

                        mAlfa_E(7) = AtanGrad(-mSa, -mSbx)
	
				End If

            Case is = "fall3"
                ' fall3 either switches off sectors 5 to 9 and cuts at sector 4's end and sector
                ' 10's start, or switches off sectors 1 to 3 and 11 to 12 and cuts at sector 4's
                ' start and sector 10's end; sector 10's bound mirrors sector 4's as 360 minus the
                ' angle.
                If PL.Rand_Links = True Then
                    For a1 = 5 To 9
                        mSektor(a1) = False
	
				Next
                    mAlfa_E(4) = 180 - AtanGrad(mSby, mSb)
                    mAlfa_A(10) = 360 - mAlfa_E(4)
	
				Else
                    For a1 = 1 To 3
                        mSektor(a1) = False
    
				Next
                    For a1 = 11 To 12
                        mSektor(a1) = False
    
				Next
                    mAlfa_A(4) = AtanGrad(mSby, mSb)

                    mAlfa_E(10) = 360 - mAlfa_A(4)
	
				End If

            Case is = "fall4", "fall8"
                ' fall4 and fall8 handle a corner: each combination of top or bottom with left or
                ' right switches off the sectors of the three corner-side quadrants and cuts the
                ' two remaining straight-side sectors at the offset angles.
                If PL.Rand_Oben = True Then
                    If PL.Rand_Links = True Then
                        For a1 = 2 To 9
                            mSektor(a1) = False
						Next
                        mAlfa_E(1) = AtanGrad(mSa, mSbx)
                        ' Keeps sector 1's end within -180..180 so it stays on the same side of 0°
                        ' as its start.
                        If mAlfa_E(1) > 180 Then
                            mAlfa_E(1) = mAlfa_E(1) - 360
                        End If
                        mAlfa_A(10) = 180 + AtanGrad(mSby, mSb)
                    Else                'Rand_Rechts = TRUE
                        For a1 = 1 To 6
                            mSektor(a1) = False
						Next
                        For a1 = 11 To 12
                            mSektor(a1) = False
						Next
                        mAlfa_A(7) = AtanGrad(-mSa, mSbx)
                        mAlfa_E(10) = 360 - AtanGrad(mSby, mSb)
                    End If
                Else                    'Rand_Unten = TRUE
                    If PL.Rand_Links = True Then
                        For a1 = 5 To 12
                            mSektor(a1) = False
						Next
                        mAlfa_A(1) = AtanGrad(mSa, -mSbx)
                        If mAlfa_A(1) > mAlfa_E(1) Then
                            mAlfa_A(1) = mAlfa_A(1) - 360
                        End If
                        mAlfa_E(4) = 180 - AtanGrad(mSby, mSb)
                    Else                'Rand_Rechts = TRUE
                        For a1 = 1 To 3     'Sektor 1 bis 3, 8 bis 12
                            mSektor(a1) = False
						Next
                        For a1 = 8 To 12
                            mSektor(a1) = False
						Next
                        mAlfa_A(4) = AtanGrad(mSby, mSb)

                        mAlfa_E(7) = 360 - AtanGrad(-mSa, mSbx)
                    End If
                End If
            Case is = "fall5"
                ' fall5 skips the default layout and uses only sector 1 as a full turn: start 0,
                ' span 360, end 360, with all other sectors off.
                mBeta(1) = 0
                mBeta(2) = 360
                mBeta(3) = 0
                mAlfa(1) = mBeta(2)
                mAlfa_A(1) = mBeta(3)
                mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

                For a1 = 2 To 12
                    mSektor(a1) = False
				Next
            Case is = "fall6"
                ' fall6 with a positive offset: three fixed 45° corner slices and the straight
                ' sectors on the far side remain, and the two sectors next to the flagged edge end
                ' or start at the offset angle; the sector facing that edge is switched off.
                If mSby > 0 Then
                    If PL.Rand_Oben = True Then
                        For a1 = 2 To 6
                            mSektor(a1) = False
						Next
                        mSektor(10) = False
                        mAlfa_A(1) = 0
                        mAlfa_E(1) = AtanGrad(mSa, mSby)
                        mAlfa_A(7) = 180 - mAlfa_E(1)
                        mAlfa_E(7) = 180
                        mAlfa_A(8) = 180
                        mAlfa_E(8) = 225
                        mAlfa_A(9) = 225
                        mAlfa_E(9) = 270
                        mAlfa_A(11) = 270
                        mAlfa_E(11) = 315
                        mAlfa_A(12) = 315
                        mAlfa_E(12) = 360
                    ElseIf PL.Rand_Links = True Then
                        For a1 = 5 To 9
                            mSektor(a1) = False
						Next
                        mSektor(1) = False
                        mAlfa_A(2) = 0
                        mAlfa_E(2) = 45
                        mAlfa_A(3) = 45
                        mAlfa_E(3) = 90
                        mAlfa_A(4) = 90
                        mAlfa_E(4) = 180 - AtanGrad(mSby, mSb)
                        mAlfa_A(10) = 360 - mAlfa_E(4)
                        mAlfa_E(10) = 270
                        mAlfa_A(11) = 270
                        mAlfa_E(11) = 315
                        mAlfa_A(12) = 315
                        mAlfa_E(12) = 360
                    ElseIf PL.Rand_Unten = True Then
                        For a1 = 8 To 12
                            mSektor(a1) = False
						Next
                        mSektor(4) = False
                        mAlfa_A(1) = -AtanGrad(mSa, mSby)
                        mAlfa_E(1) = 0
                        mAlfa_A(2) = 0
                        mAlfa_E(2) = 45
                        mAlfa_A(3) = 45
                        mAlfa_E(3) = 90
                        mAlfa_A(5) = 90
                        mAlfa_E(5) = 135
                        mAlfa_A(6) = 135
                        mAlfa_E(6) = 180
                        mAlfa_A(7) = 180
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                    ElseIf PL.Rand_Rechts = True Then
                        For a1 = 1 To 3
                            mSektor(a1) = False
						Next
                        For a1 = 11 To 12
                            mSektor(a1) = False
						Next
                        mSektor(7) = False
                        mAlfa_A(4) = AtanGrad(mSby, mSb)
                        mAlfa_E(4) = 90
                        mAlfa_A(5) = 90
                        mAlfa_E(5) = 135
                        mAlfa_A(6) = 135
                        mAlfa_E(6) = 180
                        mAlfa_A(8) = 180
                        mAlfa_E(8) = 225
                        mAlfa_A(9) = 225
                        mAlfa_E(9) = 270
                        mAlfa_A(10) = 270
                        mAlfa_E(10) = 360 - mAlfa_A(4)
                    End If
                Else
                    ' fall6 without a positive offset keeps only sector 1, of width alpha4,
                    ' centred at 270, 0 (as 360), 90 or 180 for the top, left, bottom or right
                    ' flag.
                    For a1 = 2 To 12
                        mSektor(a1) = False
					Next

                    If PL.Rand_Oben = True Then
                        mAlfa_A(1) = 270 - alpha4 / 2
                    ElseIf PL.Rand_Links = True Then
                        mAlfa_A(1) = 360 - alpha4 / 2
                    ElseIf PL.Rand_Unten = True Then
                        mAlfa_A(1) = 90 - alpha4 / 2
                    ElseIf PL.Rand_Rechts = True Then
                        mAlfa_A(1) = 180 - alpha4 / 2
                    End If
                    ' The full turn is removed here and added back by the later sector 1 shift;
                    ' e.g. top edge with alpha4 = 90 gives 270 - 45 = 225, then -135 to -45, and
                    ' finally 225 to 315.
                    mAlfa_A(1) = mAlfa_A(1) - 360
                    mAlfa_E(1) = mAlfa_A(1) + alpha4
                End If
            Case is = "fall7"
                ' fall7 uses a small tolerance of 0.001 to decide whether either offset counts as
                ' positive; if so, the quarter at the flagged corner is left as fixed 45° slices
                ' plus the two cut straight sectors.
                If mSbx > 0.001 Or mSby > 0.001 Then
                    If PL.Rand_Oben = True Then
                        If PL.Rand_Links = True Then
                            For a1 = 2 To 9
                                mSektor(a1) = False
						Next
                            mAlfa_A(1) = 0
                            mAlfa_E(1) = AtanGrad(mSa, mSbx)
                            mAlfa_A(10) = 180 + AtanGrad(mSby, mSb)
                            mAlfa_E(10) = 270
                            mAlfa_A(11) = 270
                            mAlfa_E(11) = 315
                            mAlfa_A(12) = 315
                            mAlfa_E(12) = 360
                        Else
                            For a1 = 1 To 6
                                mSektor(a1) = False
						Next
                            For a1 = 11 To 12
                                mSektor(a1) = False
						Next
                            mAlfa_A(7) = 180 - AtanGrad(mSa, mSbx)
                            mAlfa_E(7) = 180
                            mAlfa_A(8) = 180
                            mAlfa_E(8) = 225
                            mAlfa_A(9) = 225
                            mAlfa_E(9) = 270
                            mAlfa_A(10) = 270
                            mAlfa_E(10) = 360 - AtanGrad(mSby, mSb)
                        End If
                    Else                '  unten =true
                        If PL.Rand_Links = True Then
                            For a1 = 5 To 12
                                mSektor(a1) = False
						Next
                            mAlfa_A(1) = -AtanGrad(mSa, mSbx)
                            mAlfa_E(1) = 0
                            mAlfa_A(2) = 0
                            mAlfa_E(2) = 45
                            mAlfa_A(3) = 45
                            mAlfa_E(3) = 90
                            mAlfa_A(4) = 90
                            mAlfa_E(4) = 180 - AtanGrad(mSby, mSb)
                        Else
                            For a1 = 1 To 3
                                mSektor(a1) = False
						Next
                            For a1 = 8 To 12
                                mSektor(a1) = False
						Next
                            mAlfa_A(4) = AtanGrad(mSby, mSb)
                            mAlfa_E(4) = 90
                            mAlfa_A(5) = 90
                            mAlfa_E(5) = 135
                            mAlfa_A(6) = 135
                            mAlfa_E(6) = 180
                            mAlfa_A(7) = 180
                            mAlfa_E(7) = 180 + AtanGrad(mSa, mSbx)
                        End If
                    End If
                Else
                    ' Without an offset, fall7 keeps a single sector of width alpha4 centred on
                    ' the diagonal 315, 225, 45 or 135, chosen by the corner flags.
                    For a1 = 2 To 12
                        mSektor(a1) = False
					Next
                    If PL.Rand_Oben = True Then
                        If PL.Rand_Links = True Then
                            mAlfa_A(1) = 315 - alpha4 / 2
                        Else
                            mAlfa_A(1) = 225 - alpha4 / 2

                        End If
                    Else
                        If PL.Rand_Links = True Then
                            mAlfa_A(1) = 45 - alpha4 / 2
                        Else
                            mAlfa_A(1) = 135 - alpha4 / 2
                        End If
                    End If
                    mAlfa_A(1) = mAlfa_A(1) - 360
                    mAlfa_E(1) = mAlfa_A(1) + alpha4
                End If

            Case is = "fall9"
                ' fall9 handles one flagged edge, checked in the order top, left, bottom, right,
                ' and cuts the neighbouring sectors with mSby as the offset.
                If PL.Rand_Oben = True Then
                    For a1 = 2 To 6
                        mSektor(a1) = False
					Next

                    mAlfa_E(1) = AtanGrad(mSa, mSby)

                    ' Takes off a full turn if the end has moved more than a whole revolution past
                    ' the start.
                    If mAlfa_E(1) - mAlfa_A(1) > 360 Then
                        mAlfa_E(1) = mAlfa_E(1) - 360
                    End If

                    mAlfa_A(7) = AtanGrad(-mSa, mSby)
                ElseIf PL.Rand_Links = True Then
                    For a1 = 5 To 9
                        mSektor(a1) = False
						Next
                    mAlfa_E(4) = 180 - AtanGrad(mSby, mSb)
                    mAlfa_A(10) = 360 - mAlfa_E(4)
                ElseIf PL.Rand_Unten = True Then
                    For a1 = 8 To 12
                        mSektor(a1) = False
						Next

                    mAlfa_A(1) = AtanGrad(mSa, -mSby)

                    If mAlfa_A(1) > mAlfa_E(1) Then
                        mAlfa_A(1) = mAlfa_A(1) - 360
                    End If

                    mAlfa_E(7) = AtanGrad(-mSa, -mSby)
                ElseIf PL.Rand_Rechts = True Then
                    For a1 = 1 To 3
                        mSektor(a1) = False
						Next

                    For a1 = 11 To 12
                        mSektor(a1) = False
						Next

                    mAlfa_A(4) = AtanGrad(mSby, mSb)

                    mAlfa_E(10) = 360 - mAlfa_A(4)
                End If

            Case is = "fall10"

                Dim a, b As Double
                If ua = True Then
                    a = SIAClass.aA0
                    b = SIAClass.bA0
                Else
                    a = SIAClass.a0
                    b = SIAClass.b0
                End If

                ' If a >= b and a is non-zero, sectors 1 and 7 are switched off; if b > a, sectors
                ' 4 and 10 are switched off; if both are about zero, the corner-only layout below
                ' is built.
                If a >= b And a > 0.0001 Then

                    mSektor(1) = False
                    mSektor(7) = False

                ElseIf b > a And b > 0.0001 Then

                    mSektor(4) = False
                    mSektor(10) = False

                Else

                    If ua = True Then
                        alpha4 = SIAClass.deltaA
                    Else
                        alpha4 = SIAClass.delta
                    End If

                    ' Starts from all sectors off and zeroed mG1/mG2, then gives each corner
                    ' sector a lower bound in mG2 and an upper bound in mG1; e.g. sector 2 runs
                    ' from 0 to 45 and sector 3 from 45 to 90.
                    For a1 = 1 To 12
                        mSektor(a1) = False
                        mG1(a1) = 0
                        mG2(a1) = 0
                    Next

                    mG1(2) = mBeta(1)
                    mG2(2) = 0
                    mG1(3) = 90
                    mG2(3) = 90 - mBeta(1)

                    mG1(5) = 180 - mBeta(2)
                    mG2(5) = 90
                    mG1(6) = 180
                    mG2(6) = 180 - mBeta(2)

                    mG1(8) = 180 + mBeta(3)
                    mG2(8) = 180
                    mG1(9) = 270
                    mG2(9) = 180 + mBeta(3)

                    mG1(11) = 360 - mBeta(4)
                    mG2(11) = 270
                    mG1(12) = 360
                    mG2(12) = 360 - mBeta(4)

                    ' a17 is twice the angle, seen from the centroid, of the point at alpha4/2 on
                    ' the circle of radius St.b/2 + ls shifted by (St.d - St.b)/2; with St.d =
                    ' St.b it equals alpha4 for alpha4 below 180.
                    a17 = 2 * Math.Atan(SinGrad(alpha4/2)*((St.b/2) + ls)/((St.d - St.b)/2 + CosGrad(alpha4/2)*((St.b/2) + ls))) * 180 / Math.PI

                    mSektor(2) = True
                    mSektor(12) = True

                    ' If half of a17 reaches past the end of sector 2, sector 3 and its mirror 11
                    ' are switched on and end or start at that angle; otherwise sector 2 and its
                    ' mirror 12 are shortened to it, and the mG bound becomes alpha4/2.
                    If a17/2 > mAlfa_E(2) Then
                        mAlfa_E(3) = a17/2
                        mAlfa_A(11) = 360 - mAlfa_E(3)
                        mG1(3) = alpha4/2
                        mG2(11) = 360 - mG1(3)

                        mSektor(3) = True
                        mSektor(11) = True

                    Else
                        mAlfa_E(2) = a17/2
                        mAlfa_A(12) = 360 - mAlfa_E(2)
                        mG1(2) = alpha4/2
                        mG2(12) = 360 - mG1(2)
                    End If


                    mSektor(6) = True
                    mSektor(8) = True

                    ' The same choice on the opposite side around 180°: half of a17 is compared
                    ' with sector 6's span, and sectors 5 and 9 are added only if it is larger.
                    If a17/2 > mAlfa_E(6) - mAlfa_A(6) Then

                        mSektor(5) = True
                        mSektor(9) = True

                        mAlfa_A(5) = 180 - a17/2
                        mAlfa_E(9) = 180 + a17/2
                        mG2(5) = 180 - alpha4/2
                        mG1(9) = 180 + alpha4/2

                    Else
                        mAlfa_A(6) = 180 - a17/2
                        mAlfa_E(8) = 180 + a17/2
                        mG2(6) = 180 - alpha4/2
                        mG1(8) = 180 + alpha4/2

                    End If

                End If

            Case is = "fall11"


                ' fall11 uses the layout with offsets while the offset plus half the side
                ' difference is positive, and the corner-only layout otherwise.
                If mSby + (St.d - St.b)/2 > 0 Then

                    If PL.Rand_Oben = True Then
                        For a1 = 2 To 6
                            mSektor(a1) = False
                        Next
                        mSektor(10) = False
                        ' Top edge: the sector bounds are shifted by a quarter turn (10 to 12
                        ' become 7 to 9, 2 to 4 become 11, 12 and 1), so the layout built for one
                        ' orientation serves the rotated one.
                        mAlfa_A(7) = mAlfa_A(10) - 90
                        mAlfa_E(7) = mAlfa_E(10) - 90
                        mAlfa_A(8) = mAlfa_A(11) - 90
                        mAlfa_E(8) = mAlfa_E(11) - 90
                        mAlfa_A(9) = mAlfa_A(12) - 90
                        mAlfa_E(9) = mAlfa_E(12) - 90
                        mAlfa_A(11) = mAlfa_A(2) + 270
                        mAlfa_E(11) = mAlfa_E(2) + 270
                        mAlfa_A(12) = mAlfa_A(3) + 270
                        mAlfa_E(12) = mAlfa_E(3) + 270
                        mAlfa_A(1) = mAlfa_A(4) + 270
                        mAlfa_E(1) = mAlfa_E(4) + 270
                        mAlfa_E(1) = AtanGrad(mSb, mSby)
                        If mAlfa_E(1) < mAlfa_A(1) Then
                            mAlfa_E(1) = mAlfa_E(1) + 360
                        End If
                        mAlfa_A(7) = AtanGrad(-mSb, mSby)
                        ' As in the other cases, sector 1 is held a full turn below its final
                        ' value until the later shift adds 360 back.
                        mAlfa_A(1) = mAlfa_A(1) - 360
                        mAlfa_E(1) = mAlfa_E(1) - 360
                        ' With the layout turned by a quarter, the distance for sectors 1 and 7
                        ' takes the value of mSb.
                        mSa = mSb
				ElseIf PL.Rand_Links = True Then
                        For a1 = 5 To 9
                            mSektor(a1) = False
						Next
                        mSektor(1) = False
                        mAlfa_E(4) = 180 - AtanGrad(mSby, mSb)
                        ' Keeps sector 4's end at or below 180.
                        If mAlfa_E(4) > 180 Then
                            mAlfa_E(4) = -AtanGrad(mSby, mSb)
						End If
                        mAlfa_A(10) = 360 - mAlfa_E(4)
                ElseIf PL.Rand_Unten = True Then
                        For a1 = 8 To 12
                            mSektor(a1) = False
						Next
                        mSektor(4) = False
                        ' Bottom edge: bounds are shifted by a quarter turn the other way (+90),
                        ' then sector 1's start and sector 7's end are recut at the offset angles.
                        mAlfa_A(5) = mAlfa_A(2) + 90
                        mAlfa_E(5) = mAlfa_E(2) + 90
                        mAlfa_A(6) = mAlfa_A(3) + 90
                        mAlfa_E(6) = mAlfa_E(3) + 90
                        mAlfa_A(7) = mAlfa_A(4) + 90
                        mAlfa_E(7) = mAlfa_E(4) + 90
                        mAlfa_A(1) = mAlfa_A(10) + 90
                        mAlfa_E(1) = mAlfa_E(10) + 90
                        mAlfa_A(2) = mAlfa_A(11) + 90
                        mAlfa_E(2) = mAlfa_E(11) + 90
                        mAlfa_A(3) = mAlfa_A(12) + 90
                        mAlfa_E(3) = mAlfa_E(12) + 90
                        mAlfa_A(1) = AtanGrad(mSb, -mSby)
                        mAlfa_E(7) = AtanGrad(-mSb, -mSby)
                        ' Brings sectors 1 to 3 back below 360: both bounds are reduced when both
                        ' exceed 360, and only the end when the start is still below 180.
                        For a1 = 1 To 3
                            If mAlfa_A(a1) > 360 And mAlfa_E(a1) > 360 Then
                                mAlfa_A(a1) = mAlfa_A(a1) - 360
                                mAlfa_E(a1) = mAlfa_E(a1) - 360
                            ElseIf mAlfa_E(a1) > 360 And mAlfa_A(a1) < 180 Then
                                mAlfa_E(a1) = mAlfa_E(a1) - 360
                            End If
						Next
                        mAlfa_A(1) = mAlfa_A(1) - 360
                        mAlfa_E(1) = mAlfa_E(1) - 360
                        mSa = mSb

				ElseIf PL.Rand_Rechts = True Then
                        For a1 = 1 To 3
                            mSektor(a1) = False
						Next
                        For a1 = 11 To 12
                            mSektor(a1) = False
						Next
                        mSektor(7) = False

                        mAlfa_A(4) = AtanGrad(mSby, mSb)
                        ' A negative start for sector 4 is lifted by 180 before it is mirrored
                        ' into sector 10's end.
                        If mAlfa_A(4) < 0 Then
                            mAlfa_A(4) = mAlfa_A(4) + 180
						End If
                        mAlfa_E(10) = 360 - mAlfa_A(4)
                    End If
                Else
                    'mSby < 0 .... kann nicht sein!!
                    For a1 = 1 To 12
                        ' Corner-only layout as in fall10, but which corner sectors are switched
                        ' on and where a17 cuts them follows the edge flag, centred on 270, 0, 90
                        ' or 180.
                        mSektor(a1) = False
                        mG1(a1) = 0
                        mG2(a1) = 0
                    Next

                    mG1(2) = mBeta(1)
                    mG2(2) = 0
                    mG1(3) = 90
                    mG2(3) = 90 - mBeta(1)

                    mG1(5) = 180 - mBeta(2)
                    mG2(5) = 90
                    mG1(6) = 180
                    mG2(6) = 180 - mBeta(2)

                    mG1(8) = 180 + mBeta(3)
                    mG2(8) = 180
                    mG1(9) = 270
                    mG2(9) = 180 + mBeta(3)

                    mG1(11) = 360 - mBeta(4)
                    mG2(11) = 270
                    mG1(12) = 360
                    mG2(12) = 360 - mBeta(4)

                    a17 = 2 * Math.Atan(SinGrad(alpha4 / 2) * ((St.b / 2) + ls) / ((St.d - St.b) / 2 + CosGrad(alpha4 / 2) * ((St.b / 2) + ls))) * 180 / Math.PI
                    If PL.Rand_Oben = True Then
                        mSektor(9) = True
                        mSektor(11) = True
                        ' Top edge: sectors 8, 9, 11 and 12 take the corner spans rotated by a
                        ' quarter turn before they are compared with half of a17 around 270.
                        mAlfa_A(8) = mAlfa_A(11) - 90
                        mAlfa_E(8) = mAlfa_E(11) - 90
                        mAlfa_A(9) = mAlfa_A(12) - 90
                        mAlfa_E(9) = mAlfa_E(12) - 90
                        mAlfa_A(11) = mAlfa_A(2) + 270
                        mAlfa_E(11) = mAlfa_E(2) + 270
                        mAlfa_A(12) = mAlfa_A(3) + 270
                        mAlfa_E(12) = mAlfa_E(3) + 270

                        If a17/2 > mAlfa_E(9) - mAlfa_A(9) Then
                            mSektor(8) = True
                            mSektor(12) = True
                            mAlfa_A(8) = 270 - a17/2
                            mAlfa_E(12) = 270 + a17/2
                            mG2(8) = 270 - alpha4/2
                            mG1(12) = 270 + alpha4/2
                        Else
                            mAlfa_A(9) = 270 - a17/2
                            mAlfa_E(11) = 270 + a17/2
                            mG2(9) = 270 - alpha4/2
                            mG1(11) = 270 + alpha4/2
                        End If
                    ElseIf PL.Rand_Links = True Then
                        mSektor(2) = True
                        mSektor(12) = True
                        If a17/2 > mAlfa_E(2) Then
                            mAlfa_E(3) = a17/2
                            mAlfa_A(11) = 360 - mAlfa_E(3)
                            mG1(3) = alpha4/2
                            mG2(11) = 360 - mG1(3)

                            mSektor(3) = True
                            mSektor(11) = True
                        Else
                            mAlfa_E(2) = a17/2
                            mAlfa_A(12) = 360 - mAlfa_E(2)
                            mG1(2) = alpha4/2
                            mG2(12) = 360 - mG1(2)
                        End If
                    ElseIf PL.Rand_Unten = True Then
                        ' Bottom edge: the spans move to sectors 2, 3, 5 and 6 and are cut
                        ' symmetrically around 90.
                        mSektor(3) = True
                        mSektor(5) = True
                        mAlfa_A(6) = mAlfa_A(3) + 90
                        mAlfa_E(6) = mAlfa_E(3) + 90
                        mAlfa_A(5) = mAlfa_A(2) + 90
                        mAlfa_E(5) = mAlfa_E(2) + 90
                        mAlfa_A(3) = mAlfa_A(12) - 270
                        mAlfa_E(3) = mAlfa_E(12) - 270
                        mAlfa_A(2) = mAlfa_A(11) - 270
                        mAlfa_E(2) = mAlfa_E(11) - 270

                        If a17/2 > mAlfa_E(3) - mAlfa_A(3) Then
                            mSektor(2) = True
                            mSektor(6) = True
                            mAlfa_A(2) = 90 - a17/2
                            mAlfa_E(6) = 90 + a17/2
                            mG2(2) = 90 - alpha4/2
                            mG1(6) = 90 + alpha4/2
                        Else
                            mAlfa_A(3) = 90 - a17/2
                            mAlfa_E(5) = 90 + a17/2
                            mG2(3) = 90 - alpha4/2
                            mG1(5) = 90 + alpha4/2
                        End If
                    ElseIf PL.Rand_Rechts = True Then
                        mSektor(6) = True
                        mSektor(8) = True

                        If a17/2 > mAlfa_E(6) - mAlfa_A(6) Then

                            mSektor(5) = True
                            mSektor(9) = True

                            mAlfa_A(5) = 180 - a17/2
                            mAlfa_E(9) = 180 + a17/2
                            mG2(5) = 180 - alpha4/2
                            mG1(9) = 180 + alpha4/2

                        Else
                            mAlfa_A(6) = 180 - a17/2
                            mAlfa_E(8) = 180 + a17/2
                            mG2(6) = 180 - alpha4/2
                            mG1(8) = 180 + alpha4/2

                        End If
                    End If
                End If
        End Select

#Region "Bestimmen des Kräfteansatzes von Fall5"

		' Because the cases moved bounds, spans are recounted from the final start and end; fall5
		' keeps its values as set.
		If St.Fall <> "fall5" Then
			For  a1 = 1 To 12

				' Switched-off sectors are counted as well, so mAlfa(0) sums all twelve spans
				' whatever their flags.
				mAlfa(a1) = mAlfa_E(a1) - mAlfa_A(a1)

            Next a1

			mAlfa(0) = mAlfa(1)

			For  a1 = 2 To 12
				mAlfa(0) = mAlfa(0) + mAlfa(a1)
            Next a1

			' An active sector 1 is moved up by a full turn, so a start of -30 becomes 330 and its
			' end lies above 360.
			If mSektor(1) = True Then
				mAlfa_A(1) = 360 + mAlfa_A(1)
				mAlfa_E(1) = 360 + mAlfa_E(1)
            End If
		End If

#End Region

#Region "Ermitteln der im Schub wirksamen Winkel"

		' fall1, fall5, fall10 and any other case not listed below leave both values at 0.
		mWhS_A = 0
		mWhS_E = 0

		Select Case St.Fall
            Case Is = "fall2", "fall3", "fall4", "fall8", "fall9"
				' Walks only the straight-side sectors 1, 4, 7 and 10 in steps of three; with
				' sector 1 on, mWhS_A is the end of the last active one before the first gap and
				' mWhS_E is the start of the next active one. The walk relies on the case above
				' having switched off one of 4, 7 or 10.
				If mSektor(1) = True Then
					a1 = 1
					Do
						a1 = a1 + 3

                    Loop While mSektor(a1) = True
                    mWhS_A = mAlfa_E(a1 - 3)
                    ' If the gap follows sector 1 directly, its shifted end is brought back below
                    ' 360.
                    If a1 = 4 And mWhS_A > 360 Then mWhS_A = mWhS_A - 360

                    Do
                        a1 = a1 + 3
                        ' Caps the index at 13 so the search stops after sector 10; if nothing
                        ' further is active, the interval ends at sector 1's start.
                        If a1 >= 13 Then
                            a1 = 13
                        End If
                    Loop Until mSektor(a1) = True Or a1 >= 13

                    If a1 <= 12 Then
                        mWhS_E = mAlfa_A(a1)
                    Else
                        mWhS_E = mAlfa_A(1)
                    End If
                Else
                    ' With sector 1 off, the first active straight sector gives the end, a full
                    ' turn higher, and the sector before the next gap gives the start; e.g. fall3
                    ' with a right edge starts the end at sector 4's start plus 360.
                    a1 = 1
                    Do
                        a1 = a1 + 3

                    Loop Until mSektor(a1) = True
                    mWhS_E = mAlfa_A(a1) + 360

                    Do
                        a1 = a1 + 3
                    Loop While mSektor(a1) = True
                    mWhS_A = mAlfa_E(a1 - 3)
                End If

            Case is = "fall6"
                ' fall6 reads the interval directly from the sectors next to the flagged edge, or
                ' from sector 1's own bounds when only sector 1 remains.
                If mSby > 0 Then
                    If PL.Rand_Oben = True Then
                        mWhS_A = mAlfa_E(1) - 360
                        mWhS_E = mAlfa_A(7)
                    ElseIf PL.Rand_Links = True Then
                        mWhS_A = mAlfa_E(4)
                        mWhS_E = mAlfa_A(10)
                    ElseIf PL.Rand_Unten = True Then
                        mWhS_A = mAlfa_E(7)
                        mWhS_E = mAlfa_A(1)
                    ElseIf PL.Rand_Rechts = True Then
                        mWhS_A = mAlfa_E(10)
                        mWhS_E = mAlfa_A(4) + 360
                    End If
                Else
                    mWhS_A = mAlfa_E(1)
                    mWhS_E = mAlfa_A(1) + 360
                End If

            Case is = "fall7"
                ' Uses the same 0.001 tolerance as the trimming, so the two always pick the same
                ' branch.
                If mSbx > 0.001 Or mSby > 0.001 Then
                If PL.Rand_Oben = True Then
                    If PL.Rand_Links = True Then
                        mWhS_A = mAlfa_E(1) - 360
                        mWhS_E = mAlfa_A(10)
                    Else
                        mWhS_A = mAlfa_E(10)
                        mWhS_E = mAlfa_A(7) + 360
                    End If
                Else
                    If PL.Rand_Links = True Then
                        mWhS_A = mAlfa_E(4)
                        mWhS_E = mAlfa_A(1)
                    Else
                        mWhS_A = mAlfa_E(7)
                        mWhS_E = mAlfa_A(4) + 360
                    End If
                End If
                Else
                    mWhS_A = mAlfa_E(1)
                    mWhS_E = mAlfa_A(1) + 360
                End If

		    Case is = "fall11"
                If mSby + (St.d - St.b) / 2 > 0 Then
                    If PL.Rand_Oben = True Then
                        ' Removes the full turn added earlier to sector 1 and puts the result back
                        ' into 0..360 if it drops below zero.
                        mWhS_A = mAlfa_E(1) - 360
                        If mWhS_A < 0 Then
                            mWhS_A = mWhS_A + 360
                        End If
                        mWhS_E = mAlfa_A(7)
                    ElseIf PL.Rand_Links = True Then
                        mWhS_A = mAlfa_E(4)
                        mWhS_E = mAlfa_A(10)
                    ElseIf PL.Rand_Unten = True Then
                        mWhS_A = mAlfa_E(7)
                        mWhS_E = mAlfa_A(1)
                    ElseIf PL.Rand_Rechts = True Then
                        mWhS_A = mAlfa_E(10)
                        mWhS_E = mAlfa_A(4) + 360
                    End If
                Else
                    '!!!!!!!!!!!!!!!!! mSby < 0 .... kann nicht sein
                    If PL.Rand_Oben = True Then
                        ' The corner-only layout gives an interval from half of a17 past the edge
                        ' direction round to half of a17 before it; e.g. top with a17 = 60 gives
                        ' 300 to 240, which the step below turns into 300 to 600.
                        mWhS_A = 270 + a17 / 2
                        mWhS_E = 270 - a17 / 2
                    ElseIf PL.Rand_Links = True Then
                        mWhS_A = a17 / 2
                        mWhS_E = 360 - a17 / 2
                    ElseIf PL.Rand_Unten = True Then
                        mWhS_A = 90 + a17 / 2
                        mWhS_E = 90 - a17 / 2
                    ElseIf PL.Rand_Rechts = True Then
                        mWhS_A = 180 + a17 / 2
                        mWhS_E = 180 - a17 / 2
                    End If
                End If

        End Select

#End Region
		' Keeps the end above the start by adding a full turn, e.g. 300 to 60 becomes 300 to 420.
		If mWhS_A > mWhS_E Then
			mWhS_E = mWhS_E + 360
		End If
	End Sub

End Class
