' Supplies the design code with country identifier IT, overriding the base DesignCode identity
' members and replacing the base option lists with its own. Construction happens in one pass: the
' base constructor first, then each list is cleared and refilled and the two linear units are
' assigned. DefaultConcrete later reads the second entry of the concrete list built there.
' GetLoadIncrease maps a geometry case number to a fixed percentage and throws for numbers outside
' its table.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement
Imports ASFrame.Extensions

<SOLRITODesignCode(True, 6, True)>
Public Class ETAITDesignCode
    Inherits DesignCode

    ''' <summary>
    ''' This key is distinct from the display text that ToString returns, so the two can be changed
    ''' independently.
    ''' </summary>
    Public Overrides ReadOnly Property ID As String
        Get
            Return "ETAIT"
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "HDB - ETA (IT)"
    End Function

    Public Overrides ReadOnly Property ContryCode As Integer
        Get
            Return 39
        End Get
    End Property

    Public Overrides ReadOnly Property ContryID As String
        Get
            Return "IT"
        End Get
    End Property

    Public Overrides ReadOnly Property Approval As String
        Get
            Return "ETA-12/0454"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultConcrete As Concrete
        Get
            ' Needs at least two concrete entries and returns index 1, so the constructor's list
            ' yields C25/30. With a list of one entry or none it returns Nothing rather than
            ' falling back to index 0.
            If Me.Concrete.Count > 1 Then
                Return Me.Concrete(1)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property NationalAnnex As String
        Get
            Return "IT"
        End Get
    End Property

    Public Sub New()
        ' Calling the base constructor first means the inherited lists are already in place, so
        ' the Clear calls that follow discard any base entries before this class fills them.
        MyBase.New
        ' Definiere die Liste der Betonsorten, die im Designcode enthalten sind

        Me.Concrete.Clear()
        ' Order matters here because DefaultConcrete takes the entry at index 1. Adding a grade at
        ' the front would shift C20/25 to index 1 and make it the default.
        Me.Concrete.Add(New Concrete("C20/25", 28800.0))
        Me.Concrete.Add(New Concrete("C25/30", 32000.0))
        Me.Concrete.Add(New Concrete("C28/35", 32000.0))
        Me.Concrete.Add(New Concrete("C30/37", 33600.0))
        Me.Concrete.Add(New Concrete("C32/40", 34100.0))
        Me.Concrete.Add(New Concrete("C35/45", 35000.0))
        Me.Concrete.Add(New Concrete("C40/50", 36300.0))
        Me.Concrete.Add(New Concrete("C45/55", 37500.0))
        Me.Concrete.Add(New Concrete("C50/60", 38700.0))

        SlabTypes.Clear()
        SlabTypes.Add(SlabTyp.CastInSituSlab)
        SlabTypes.Add(SlabTyp.PrefabricatedSlab)
        SlabTypes.Add(SlabTyp.BottomPlate)
        SlabTypes.Add(SlabTyp.SingleFoundation)

        ' Definiere die Liste der Einbausituationen, die im Designcode enthalten sind
        PlacingSituation.Clear()
        PlacingSituation.Add(EElementPlacing.UP)
        PlacingSituation.Add(EElementPlacing.DOWN)

        ' Definiere die Liste der Stahldurchmesserwerte, die im Designcode enthalten sind
        STeelDiameter.Clear()
        ' Adds fourteen diameters in ascending order from 6 mm to 40 mm, fixed in millimetres
        ' independent of the main linear unit.
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(6, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(8, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(10, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(12, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(14, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(16, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(20, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(25, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(26, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(28, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(30, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(32, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(36, Linear.mm))
        STeelDiameter.Add(MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(40, Linear.mm))

        ' Standardwerte für die Stahlsorten
        SteelGradList.Clear()

        ' Standardlasten für die Decken festlegen
        m_SlabLiveLoadDefaultValues.Add(4.0)

        ElementTypes.Clear()
        ElementTypes.Add(HDBArt.HDB2er3er)
        ElementTypes.Add(HDBArt.HDBcomplete)
        ElementTypes.Add(HDBArt.HDB_F)
        ElementTypes.Add(HDBArt.HDBZ)

        ' Standardmaßeinheit  für den Designcode
        m_MainLinearUnit = Linear.cm

        ' The main linear unit set just above is centimetres, while slab lengths use millimetres,
        ' so each kind of length follows its own unit.
        m_SlabLinearUnit = Linear.mm

    End Sub

    ''' <summary>
    ''' Aufslags %-Werte für Deckenelemente
    ''' </summary>
    Public Overrides Function GetLoadIncrease(geometryCase As Integer) As Double
        ' Returns a fixed percentage per geometry case. For example, case 8 gives 20.0, case 9
        ' gives 35.0, and cases 1, 5 and 10 all give 15.0.
        Select Case geometryCase
            Case 1, 5, 10
                Return 15.0
            Case 2, 3, 6
                Return 40.0
            Case 4, 7
                Return 50.0
            Case 8
                Return 20.0
            Case 9
                Return 35.0
            ' Case 101 stands apart from the numbers 1 to 10 yet uses the same 15.0 as cases 1, 5
            ' and 10.
            Case 101
                ' Nötige Traglast bei Plattenbemessung
                Return 15.0
            ' No default percentage exists: any other number, for example 11, throws
            ' NotImplementedException naming that number, so callers must stay within the listed
            ' cases.
            Case Else
                Throw New NotImplementedException($"GetLoadIncrease - GeometryCase {geometryCase}")
        End Select

    End Function

End Class
