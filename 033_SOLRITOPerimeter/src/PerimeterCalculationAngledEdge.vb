Imports ASFrame.Extensions
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Perimeter.Calculation
Imports SellaVia.Common

''' <summary>
''' Builds the perimeters from the calculation's perimeter model (column, slab edges also at an
''' angle, openings) with the strategies of SOLRITO.Perimeter.Calculation, and stores them as lines
''' and arcs in the perimeter service: Gross without the openings, Net with them cut out.
''' </summary>
Public Class PerimeterCalculationAngledEdge
    Implements IPerimeterCalculationWithInit

    Private m_Model As Contracs.IPerimeterModel
    Private ReadOnly m_PerimeterService As IPerimeterService

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal model As Contracs.IPerimeterModel)
        m_Model = model
        m_PerimeterService = serviceContainer.GetService(Of IPerimeterService)()
        ' As with PerimeterCalculation, a new calculation starts with an empty perimeter list.
        m_PerimeterService.PerimeterList.Clear()
    End Sub

    Public Sub Init(ByVal model As Contracs.IPerimeterModel)
        m_Model = model
    End Sub

    Private Sub Init(ByVal designCodeCalculation As DesignCodeMethodBase) Implements IPerimeterCalculationWithInit.Init
        Init(designCodeCalculation.PerimeterModel)
    End Sub

    Public ReadOnly Property aIsBladeColumn As Boolean Implements IPerimeterCalculation.aIsBladeColumn
        Get
            Return m_Model.aIsBladeColumn
        End Get
    End Property

    Public ReadOnly Property bIsBladeColumn As Boolean Implements IPerimeterCalculation.bIsBladeColumn
        Get
            Return m_Model.bIsBladeColumn
        End Get
    End Property

    Public Sub SetUcritPerimeter(ByVal ls As Double) Implements IPerimeterCalculation.SetUcritPerimeter
        SetUiPerimeter("ucrit", ls)
    End Sub

    Public Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double) Implements IPerimeterCalculation.SetUiPerimeter
        SetUiPerimeter(id, ls, True)
    End Sub

    ''' <summary>The model already holds the slab edges, so affin changes nothing here.</summary>
    Public Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal affin As Boolean) Implements IPerimeterCalculation.SetUiPerimeter
        SetPerimeter(id, ls)
    End Sub

    ''' <summary>
    ''' Unit cases 1, 5 and 10 are the all-round shapes of the rectangular, round and oval column:
    ''' the perimeter is built as for a column without slab edge. Any other case takes the model's
    ''' edges.
    ''' </summary>
    Public Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal unitCase As Integer) Implements IPerimeterCalculation.SetUiPerimeter
        Select Case unitCase
            Case 1, 5, 10
                Dim edgeType = m_Model.EdgeType
                m_Model.EdgeType = Contracs.EEdgeType.None
                Try
                    SetPerimeter(id, ls)
                Finally
                    m_Model.EdgeType = edgeType
                End Try
            Case Else
                SetPerimeter(id, ls)
        End Select
    End Sub

    ''' <summary>
    ''' A model that no strategy handles yields no perimeter, and the list is left as it is.
    ''' </summary>
    Private Sub SetPerimeter(ByVal id As String, ByVal ls As Double)
        If m_Model Is Nothing Then Return
        Dim gross = PerimeterFactory.CreatePerimeter(m_Model, ls, False)
        Dim net = PerimeterFactory.CreatePerimeter(m_Model, ls, True)
        If gross Is Nothing OrElse net Is Nothing Then Return

        Dim u As Perimeter = TryCast(m_PerimeterService(id), Perimeter)
        If u Is Nothing Then
            u = New Perimeter With {.ID = id}
            m_PerimeterService.PerimeterList.Add(u)
        End If

        SetSections(u.Gross, gross)
        u.Net = New PerimeterLineArcs
        SetSections(u.Net, net)
        ' The cut-out perimeter is a new object without the flag, so it comes from Gross.
        u.HasCollisions = gross.HasCollisions

        CType(u, IRefresh).Refresh()
    End Sub

    ''' <summary>
    ''' Arcs of the strategies may run clockwise; they are stored counter-clockwise, from end to
    ''' start, as PerimeterArc always runs from start angle to end angle.
    ''' </summary>
    Private Shared Sub SetSections(ByVal la As IPerimeterLineArcs, ByVal perimeter As Contracs.IPerimeter)
        la.Clear()
        For Each section As Contracs.ISection In perimeter.Sections
            If TypeOf section Is Contracs.IArcSection Then
                Dim arcSection = CType(section, Contracs.IArcSection)
                Dim arc As New PerimeterArc
                If arcSection.Rotation = Contracs.EMathDirection.Negative Then
                    arc.SetValues(arcSection.CenterVector.X, arcSection.CenterVector.Y, arcSection.Radius, arcSection.EndAngle, arcSection.StartAngle)
                Else
                    arc.SetValues(arcSection.CenterVector.X, arcSection.CenterVector.Y, arcSection.Radius, arcSection.StartAngle, arcSection.EndAngle)
                End If
                la.ArcList.Add(arc)
            Else
                Dim lineSection = CType(section, Contracs.ILineSection)
                Dim line As New PerimeterLine
                line.SetValues(lineSection.StartVector.X, lineSection.StartVector.Y, lineSection.EndVector.X, lineSection.EndVector.Y)
                la.LineList.Add(line)
            End If
        Next
    End Sub

End Class
