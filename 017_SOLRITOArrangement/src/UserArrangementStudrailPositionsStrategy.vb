' Builds no layout of its own. It copies each rail of the position's CAD StudRailList, with its
' insert point and direction, into one new group named "UserArrangement".
Imports SOLRITO.Contracts
Imports SellaVia.Math


Public Class UserArrangementStudrailPositionsStrategy
	Inherits StudrailPositionsStrategySOLRITOBase

	Public Sub New(serviceContainer As IApplicationService)
		MyBase.New(serviceContainer)
	End Sub

	Protected Overrides Sub CreatePositions()
		CreateUserArrangement()
	End Sub

	''' <summary>
	''' The steel shear head is ignored, and both overloads produce the same arrangement.
	''' </summary>
	Protected Overrides Sub CreatePositions(steelShearHead As ISSHProperties)
		CreatePositions()
	End Sub

	Private Sub CreateUserArrangement()

		' The group is added before filling, so the list holds an empty group when the CAD rail
		' list is Nothing.
		Dim studrailPositions As New StudrailPositions("UserArrangement")
		_ListOfStudrailPositions.Add(studrailPositions)
		Dim railList As IRailList = _Position.CAD.StudRailList

		If railList IsNot Nothing Then
			For iRail As Integer = 0 To railList.Count - 1
				Dim studrailPosition As New StudrailPosition(railList(iRail).InsertPoint, railList(iRail).Direction)
				studrailPositions.PositionList.Add(studrailPosition)
			Next
		End If

	End Sub

End Class
