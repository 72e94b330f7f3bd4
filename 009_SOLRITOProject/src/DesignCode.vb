Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

''' <summary>
''' A design code of the program: its ID and approval, the concretes, slab types, placings,
''' steel diameters and element types it offers, its units and its load increase per geometry
''' case. The derived classes fill the lists in their constructors.
''' </summary>
Public MustInherit Class DesignCode
    Implements IHDBDesignCode

    Protected m_SlabLiveLoadDefaultValues As New List(Of Double)
    Protected m_MainLinearUnit As MeasurementUnit(Of Linear) = Linear.cm
    Protected m_SlabLinearUnit As MeasurementUnit(Of Linear) = Linear.mm

    Protected Sub New()
        Dim mark = GetType(SOLRITODesignCodeAttribute)
        Dim attribute = DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), mark), SOLRITODesignCodeAttribute)
        Enabled = attribute Is Nothing OrElse attribute.Enabled
    End Sub

    Public MustOverride ReadOnly Property ID As String Implements IDesignCode.ID

    Public MustOverride ReadOnly Property ContryCode As Integer Implements IDesignCode.ContryCode

    Public MustOverride ReadOnly Property ContryID As String

    Public MustOverride ReadOnly Property Approval As String

    Public MustOverride ReadOnly Property NationalAnnex As String

    ''' <summary>The concrete a new position gets.</summary>
    Public MustOverride ReadOnly Property DefaultConcrete As Concrete

    ''' <summary>Whether the code can be chosen.</summary>
    Public Property Enabled As Boolean Implements IHDBDesignCode.Enabled

    Public ReadOnly Property Concrete As New List(Of Concrete)

    Public ReadOnly Property SlabTypes As New List(Of SlabTyp)

    Public ReadOnly Property PlacingSituation As New List(Of EElementPlacing)

    Public ReadOnly Property STeelDiameter As New List(Of Linear)

    Public ReadOnly Property SteelGradList As New List(Of String)

    Public ReadOnly Property ElementTypes As New List(Of HDBArt)

    Public ReadOnly Property SlabLiveLoadDefaultValues As IList(Of Double)
        Get
            Return m_SlabLiveLoadDefaultValues
        End Get
    End Property

    Public ReadOnly Property MainLinearUnit As MeasurementUnit(Of Linear)
        Get
            Return m_MainLinearUnit
        End Get
    End Property

    Public ReadOnly Property SlabLinearUnit As MeasurementUnit(Of Linear)
        Get
            Return m_SlabLinearUnit
        End Get
    End Property

    ''' <summary>The anchor diameters of the last GetListOfAnchorDiameters.</summary>
    Public ReadOnly Property ListOfAnchorDiameters As New List(Of Linear)

    ''' <summary>
    ''' Takes the anchor diameters the calculation can choose for the element type and slab type,
    ''' smallest first, as the printouts list them. HDB-Z elements come in 10, 12, 14, 16, 20 and
    ''' 25 mm (the HDB-Z calculation). Stud rails come in 10 to 20 and 25 mm; 10 and 18 mm only in
    ''' the dBase3_HDB mode (the kernel's availability), and no 25 mm in a precast slab (the kernel
    ''' turns it off there).
    ''' </summary>
    Public Sub GetListOfAnchorDiameters(art As HDBArt, slabType As SlabTyp)
        ListOfAnchorDiameters.Clear()
        If art = HDBArt.HDBZ Then
            For Each dA In {10, 12, 14, 16, 20, 25}
                ListOfAnchorDiameters.Add(Linear.Create(dA, Linear.mm))
            Next
            Return
        End If
        For Each dA In {10, 12, 14, 16, 18, 20, 25}
            If (dA = 10 OrElse dA = 18) AndAlso HdbData.StartProgramMode <> ProgramMode.dBase3_HDB Then Continue For
            If dA = 25 AndAlso slabType = SlabTyp.PrefabricatedSlab Then Continue For
            ListOfAnchorDiameters.Add(Linear.Create(dA, Linear.mm))
        Next
    End Sub

    ''' <summary>The load increase in percent for the geometry case.</summary>
    Public MustOverride Function GetLoadIncrease(geometryCase As Integer) As Double

End Class

''' <summary>
''' Marks a design code class: whether it can be chosen and its place in the list of codes. The
''' third argument, set on every code, is not read.
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False)>
Public Class SOLRITODesignCodeAttribute
    Inherits Attribute

    Public Sub New(enabled As Boolean, order As Integer, third As Boolean)
        Me.Enabled = enabled
        Me.Order = order
    End Sub

    Public ReadOnly Property Enabled As Boolean

    Public ReadOnly Property Order As Integer

End Class
