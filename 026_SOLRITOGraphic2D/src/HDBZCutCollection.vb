' Builds a sectional view of the element rings of one position. The element list comes from either
' of two result types, and each ring number gets one scaled HDBZCut in alternating colors. The
' cuts are spaced outward from the column face using the slab's dm. Single foundations also get a
' mirrored copy of every ring on the negative side. A legend line such as "2x Name" is built per
' element name. Init and Modify always discard the previous cuts and bindings before rebuilding.
Imports SellaVia.ViewGraphic
Imports SOLRITO.Contracts
Imports HdbZ.Results
Imports HdbZ.Contracts
Imports SOLRITO.Project
Imports ASFrame.Extensions
Imports SellaVia.Measurement

Public Class HDBZCutCollection
	Inherits AbstractBindingPartPicture
	Private m_position As HDBPosition
	Private m_serviceContainer As IApplicationService
	Private m_calculationService As ICalculationService
	Private m_isCleared As Boolean
	Private m_hdbzList As New List(Of HDBZCut)
	Private m_legend As List(Of String)
	Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = SellaVia.Measurement.Linear.cm
	Public Sub New(_Viewport As vp_Viewport, serviceProvider As IServiceProvider)
		MyBase.New(_Viewport, serviceProvider)
	End Sub

	Public Property Legend() As List(Of String)
		<DebuggerStepThrough>
		Get
			Return m_legend
		End Get
		<DebuggerStepThrough>
		Private Set(value As List(Of String))
			m_legend = value
		End Set
	End Property

	''' <summary>
	''' Clears before storing the new position, then rebuilds through Modify.
	''' </summary>
	Public Sub Init(ByRef position As HDBPosition)
		Me.Clear()
		m_position = position
		Me.Modify()
	End Sub

	''' <summary>
	''' Cuts, child graphics and bindings are all dropped first, so repeated calls never stack old
	''' graphics.
	''' </summary>
	Public Sub Modify()
		m_hdbzList.Clear()
		Me.Clear()
		m_bindings.Clear()
		Me.CreateArrangement()
	End Sub

	Public Sub CreateArrangement()
		Dim res As ETADResults
		Dim elementList As List(Of IHDBZPosition)
		' Only these two result types produce graphics; any other type, or an empty element list,
		' leaves the picture empty and Legend unchanged.
		If m_position IsNot Nothing AndAlso TypeOf m_position.Results Is ETADResults Then
			res = CType(m_position.Results, ETADResults)
			If res?.StaticResults?.Arrangement?.Elements IsNot Nothing AndAlso res.StaticResults.Arrangement.Elements.Count > 0 Then
				elementList = res.StaticResults.Arrangement.Elements
				InitGraphic(elementList)
				m_isCleared = False
			End If
		ElseIf m_position IsNot Nothing AndAlso TypeOf m_position.Results Is ETAResults Then
			Dim ETAres As ETAResults = CType(m_position.Results, ETAResults)
			If ETAres?.Arrangement?.Elements IsNot Nothing AndAlso ETAres.Arrangement.Elements.Count > 0 Then
				elementList = ETAres.Arrangement.Elements
				InitGraphic(elementList)
				m_isCleared = False
			End If
		End If
	End Sub

	Private Sub InitGraphic(ByRef elementList As List(Of IHDBZPosition))
		' The loops run from ring 1 to the highest ring number and skip numbers with no element;
		' Max is safe because callers pass a non-empty list.
		Dim rings = elementList.Max(Function(d) d.RingNumber)
		Legend = New List(Of String)
		Dim dic As New Dictionary(Of String, Integer)
		' The start offset is half the column width a for a single foundation, where the column is
		' centred, and the full width otherwise.
		Dim dist As Double = IIf(m_position.Geometry.Slab.SlabType.Equals(EnumDictionary.SlabTyp.SingleFoundation), m_position.Geometry.Column.a(measurementUnit) / 2, m_position.Geometry.Column.a(measurementUnit))

		For i = 1 To rings
			' Only the first element with each ring number is drawn.
			Dim innerElement As IHDBZPosition = elementList.Where(Function(d) d.RingNumber = i).FirstOrDefault()
			If innerElement IsNot Nothing Then
				' The dictionary keys supply the legend's names; its counts are not read.
				If dic.ContainsKey(innerElement.ElementName) = False Then
					dic.Add(innerElement.ElementName, 1)
				Else
					dic(innerElement.ElementName) += 1
				End If

				Dim Cut As New HDBZCut(Me.Viewport, innerElement.Element, m_serviceProvider)

				' Even rings get HdbZColor1 and odd rings HdbZColor2, so neighbouring rings
				' differ.
				If i Mod 2 = 0 Then
					Cut.HdbZColor = m_serviceProvider.GetService(Of ColorProxyController).HdbZColor1
				Else
					Cut.HdbZColor = m_serviceProvider.GetService(Of ColorProxyController).HdbZColor2
				End If

				Cut.Scaling(0.1, 0.1)

				' Ring 1 sits 0.3·dm past the start and each further ring 0.5·dm more. For
				' example, with a = 40 and dm = 20, rings land at 46, 56 and 66.
				dist += IIf(i = 1, 0.3 * m_position.Geometry.Slab.dm.Value(measurementUnit), 0.5 * m_position.Geometry.Slab.dm.Value(measurementUnit))
				Cut.Distance = dist
				Me.Add(Cut)
				m_hdbzList.Add(Cut)
				If m_position.Geometry.Slab.SlabType.Equals(EnumDictionary.SlabTyp.SingleFoundation) Then
					' The x shift adds half of SingleFoundationLX. The y shift subtracts Bounds.Y
					' and half the slab height h.
					Cut.Move(Cut.Distance + m_position.Geometry.Slab.SingleFoundationLX(measurementUnit) / 2, (-Cut.Bounds.Y - m_position.Geometry.Slab.h.Value(measurementUnit) / 2))
				Else
					Cut.Move(Cut.Distance, (-Cut.Bounds.Y - m_position.Geometry.Slab.h.Value(measurementUnit) / 2))
				End If

			End If

		Next

		' Single foundations repeat every ring on the negative side.
		If m_position.Geometry.Slab.SlabType.Equals(EnumDictionary.SlabTyp.SingleFoundation) Then
			' The negative side starts at −a/2 and subtracts the same spacing. With a = 40 and dm
			' = 20, ring 1 is at −26 and ring 2 at −36.
			dist = -m_position.Geometry.Column.a(measurementUnit) / 2
			For i = 1 To rings
				Dim innerElement As IHDBZPosition = elementList.Where(Function(d) d.RingNumber = i).FirstOrDefault()
				If innerElement Is Nothing Then Continue For
				If dic.ContainsKey(innerElement.ElementName) = False Then
					dic.Add(innerElement.ElementName, 1)
				Else
					dic(innerElement.ElementName) += 1
				End If

				Dim Cut As New HDBZCut(Me.Viewport, innerElement.Element, m_serviceProvider)

				If i Mod 2 = 0 Then
					Cut.HdbZColor = m_serviceProvider.GetService(Of ColorProxyController).HdbZColor1
				Else
					Cut.HdbZColor = m_serviceProvider.GetService(Of ColorProxyController).HdbZColor2
				End If

				Cut.Scaling(0.1, 0.1)
				dist -= IIf(i = 1, 0.3 * m_position.Geometry.Slab.dm.Value(measurementUnit), 0.5 * m_position.Geometry.Slab.dm.Value(measurementUnit))
				Cut.Distance = dist
				Me.Add(Cut)
				m_hdbzList.Add(Cut)
				' The cut is mirrored before the move, so the Bounds.Y used below belong to the
				' mirrored graphic.
				Cut.Mirror(New vp_Point(), 90)
				Cut.Move(m_position.Geometry.Slab.SingleFoundationLX(measurementUnit) / 2 + Cut.Distance, (-Cut.Bounds.Y - m_position.Geometry.Slab.h.Value(measurementUnit) / 2))
			Next
		End If


		Me.SetBounds()
		For Each gr As String In dic.Keys
			' The count covers every element with that name in the list, not the number of cuts
			' drawn, so mirrored copies do not double it.
			Dim legendText As String = String.Format("{0}x {1}", elementList.Where(Function(d) d.ElementName = gr).Count(), gr)
			Legend.Add(legendText)
		Next
	End Sub

	''' <summary>
	''' Wraps a plain number as a Linear in millimetres.
	''' </summary>
	Private Function ConvertLinear(arg As Double) As Linear
		Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(arg, Linear.mm)
	End Function


End Class
