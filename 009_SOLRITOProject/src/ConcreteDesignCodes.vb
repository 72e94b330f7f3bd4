' Defines five design-code variants, each a DesignCode subclass that differs from the others only
' in the constant data it reports: an identifier, display text, country values, national annex and
' the option lists filled in its constructor. Each constructor clears the concrete, slab-type,
' placing, diameter, steel-grade and element-type lists, then adds its own entries in a fixed
' order. DefaultConcrete reads from the concrete list by position, so it depends on the
' constructor having run and on the order of those additions. GetLoadIncrease is a plain lookup
' from an integer geometry case to a fixed number and throws for any case it does not list.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.EnumDictionary

''' <summary>
''' Of the three attribute arguments, only the middle one varies: 0 here, 1 for both ETANOR and ETA,
''' 2 for ETAA and 3 for ETASWE; the first and last are True in all five.
''' </summary>
<SOLRITODesignCode(True, 0, True)> _
Public Class ETADDesignCode
    Inherits DesignCode

#Region "Properties"
    ''' <summary>
    ''' Each of the five classes returns a different identifier (ETAD, ETANOR, ETA, ETAA, ETASWE),
    ''' so this is the value that tells the variants apart.
    ''' </summary>
    Public Overrides ReadOnly Property ID As String
        Get
            Return "ETAD"
        End Get
    End Property
    ''' <summary>
    ''' Display label, separate from ID; it adds a parenthesised suffix to the shared "SOLRITO -
    ''' ETA" text, which only the ETA variant omits.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "SOLRITO - ETA (Deutschland)"
    End Function
    '...................................................................................................
    Public Overrides ReadOnly Property ContryCode As Integer
        Get
            ' The number differs per variant: 49 here, 47 for ETANOR, 0 for ETA, 43 for ETAA and
            ' 46 for ETASWE.
            Return 49
        End Get
    End Property
    Public Overrides ReadOnly Property ContryID As String
        Get
            ' ETAD and ETA both return "D" here, so ContryID alone does not identify a variant.
            Return "D"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property Approval As String
        Get
            ' The approval string is identical in all five variants and cannot be used to tell
            ' them apart.
            Return "ETA-12/0454"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property DefaultConcrete As SOLRITO.Contracts.Concrete
        Get
            ' Picks the second grade by position, not by name: the Count > 1 guard keeps index 1
            ' in range, and with the list built below it yields C25/30. If the additions are
            ' reordered the default changes with them, and with fewer than two grades it is
            ' Nothing.
            If Concrete.Count > 1 Then Return Concrete(1)
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Matches ContryID here; ETA keeps ContryID "D" but returns "EU" as its annex.
    ''' </summary>
    Public Overrides ReadOnly Property NationalAnnex As String
        Get
            Return "D"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The base constructor runs before this body, so each Clear below discards whatever that list
    ''' already held and leaves exactly the entries added here.
    ''' </summary>
    Public Sub New()
        Concrete.Clear()

        ' Seven grades from C20/25 to C50/60; unlike ETA, ETAA and ETASWE there is no C28/35 or
        ' C32/40, so positions in this list differ from theirs after index 1.
        Concrete.Add(New SOLRITO.Contracts.Concrete("C20/25", 28800))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C25/30", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C30/37", 33600))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C35/45", 35000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C40/50", 36300))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C45/55", 37500))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C50/60", 38700))

        ' All five variants offer these same four slab types and the same two placing situations.
        SlabTypes.Clear()
        SlabTypes.Add(SlabTyp.CastInSituSlab)
        SlabTypes.Add(SlabTyp.PrefabricatedSlab)
        SlabTypes.Add(SlabTyp.BottomPlate)
        SlabTypes.Add(SlabTyp.SingleFoundation)

        PlacingSituation.Clear()
        PlacingSituation.Add(EElementPlacing.UP)
        PlacingSituation.Add(EElementPlacing.DOWN)

        ' Nine diameters from 6 to 28 mm in ascending order; unlike ETANOR, ETA and ETASWE, this
        ' list stops at 28 and offers neither 32 nor 40 mm.
        STeelDiameter.Clear()
        STeelDiameter.Add(Linear.Create(6, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(8, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(10, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(12, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(14, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(16, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(20, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(25, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(28, Measurement.Linear.mm))


        ' The steel-grade list is left empty after clearing; no variant adds a grade to it.
        SteelGradList.Clear()

        ' Every variant adds the same value, 4.
        m_SlabLiveLoadDefaultValues.Add(4)

        ' With the two entries below, ETAD ends with five element types, more than any other
        ' variant.
        ElementTypes.Clear()
        ElementTypes.Add(EnumDictionary.HDBArt.HDB2er3er)
        ElementTypes.Add(EnumDictionary.HDBArt.HDBcomplete)
        ElementTypes.Add(EnumDictionary.HDBArt.HDB_F)
        ' HDBZ and DURASteelShearHead are both offered here. ETAA adds only
        ' HDBZ, and the other variants offer neither.
        ElementTypes.Add(EnumDictionary.HDBArt.HDBZ)
        ElementTypes.Add(EnumDictionary.HDBArt.DURASteelShearHead)

        ' The units are set last and are the same in every variant: cm for the main unit and mm
        ' for the slab unit.
        m_MainLinearUnit = Measurement.Linear.cm
        m_SlabLinearUnit = Measurement.Linear.mm
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Nothing is computed; the result comes from a fixed table. For example, 5 gives 10, 3 gives
    ''' 40 and 7 gives 50. A case not listed, such as 0 or 11, throws NotImplementedException with
    ''' the text "GetLoadIncrease - GeometryCase 11", so callers must pass only the listed cases.
    ''' </summary>
    Public Overrides Function GetLoadIncrease(ByVal geometryCase As Integer) As Double
        Select Case geometryCase
            ' ETAD returns 10 for this group and for 101, while the other four variants return 15;
            ' every other case gives the same number in all five.
            Case 1, 5, 10 'Sandwich + Concrete Topping
                Return 10
            Case 2, 3, 6
                Return 40
            Case 4, 7
                Return 50
            Case 8
                Return 20
            Case 9
                Return 35
            ' Case 101 has the same value as the first group in every variant.
            Case 101
                Return 10
            Case Else
                ' Unlisted cases throw rather than fall back to a default value.
                Throw New NotImplementedException("GetLoadIncrease - GeometryCase " & geometryCase)
        End Select

    End Function


#End Region

End Class

''' <summary>
''' The middle attribute argument is 1, the same value ETA passes.
''' </summary>
<SOLRITODesignCode(True, 1, True)> _
Public Class ETANORDesignCode
    Inherits DesignCode

#Region "Properties"
    Public Overrides ReadOnly Property ID As String
        Get
            Return "ETANOR"
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return "SOLRITO - ETA (NOR)"
    End Function
    '...................................................................................................
    Public Overrides ReadOnly Property ContryCode As Integer
        Get
            ' Only the number differs from ETASWE's 46 and ETAD's 49; the rest of this class's
            ' scalar data follows the same pattern.
            Return 47
        End Get
    End Property
    Public Overrides ReadOnly Property ContryID As String
        Get
            ' ContryID and NationalAnnex are both "NOR" in this variant.
            Return "NOR"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property Approval As String
        Get
            Return "ETA-12/0454"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property DefaultConcrete As SOLRITO.Contracts.Concrete
        Get
            ' Given the B-grade list built below, index 1 yields B25.
            If Concrete.Count > 1 Then Return Concrete(1)
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property NationalAnnex As String
        Get
            Return "NOR"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Same sequence of steps as ETAD's constructor; only the concrete grades, diameters and
    ''' element types differ.
    ''' </summary>
    Public Sub New()
        Concrete.Clear()

        ' Five grades named B20 to B45 with no B40; the paired numbers repeat those of ETAD's
        ' C20/25 to C35/45 and C45/55 in the same order.
        Concrete.Add(New SOLRITO.Contracts.Concrete("B20", 28800))
        Concrete.Add(New SOLRITO.Contracts.Concrete("B25", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("B30", 33600))
        Concrete.Add(New SOLRITO.Contracts.Concrete("B35", 35000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("B45", 37500))

        SlabTypes.Clear()
        SlabTypes.Add(SlabTyp.CastInSituSlab)
        SlabTypes.Add(SlabTyp.PrefabricatedSlab)
        SlabTypes.Add(SlabTyp.BottomPlate)
        SlabTypes.Add(SlabTyp.SingleFoundation)


        PlacingSituation.Clear()
        PlacingSituation.Add(EElementPlacing.UP)
        PlacingSituation.Add(EElementPlacing.DOWN)

        ' Ten diameters: ETAD's run from 6 to 25 mm without 28, plus 32 and 40; ETASWE uses this
        ' same list.
        STeelDiameter.Clear()
        STeelDiameter.Add(Linear.Create(6, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(8, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(10, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(12, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(14, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(16, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(20, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(25, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(32, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(40, Measurement.Linear.mm))

        SteelGradList.Clear()

        m_SlabLiveLoadDefaultValues.Add(4)

        ' The list ends after these three entries in this variant.
        ElementTypes.Clear()
        ElementTypes.Add(EnumDictionary.HDBArt.HDB2er3er)
        ElementTypes.Add(EnumDictionary.HDBArt.HDBcomplete)
        ElementTypes.Add(EnumDictionary.HDBArt.HDB_F)

        m_MainLinearUnit = Measurement.Linear.cm
        m_SlabLinearUnit = Measurement.Linear.mm
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Same table as ETA, ETAA and ETASWE: 15 for cases 1, 5, 10 and 101, and the ETAD values for
    ''' every other case.
    ''' </summary>
    Public Overrides Function GetLoadIncrease(ByVal geometryCase As Integer) As Double
        Select Case geometryCase
            Case 1, 5, 10 'Sandwich + Concrete Topping
                Return 15
            Case 2, 3, 6
                Return 40
            Case 4, 7
                Return 50
            Case 8
                Return 20
            Case 9
                Return 35
            Case 101
                Return 15
            Case Else
                ' For example, geometryCase 12 reaches this branch and throws.
                Throw New NotImplementedException("GetLoadIncrease - GeometryCase " & geometryCase)
        End Select

    End Function


#End Region

End Class

''' <summary>
''' The middle attribute argument is 1, the same value ETANOR passes.
''' </summary>
<SOLRITODesignCode(True, 1, True)> _
Public Class ETADesignCode
    Inherits DesignCode

#Region "Properties"
    Public Overrides ReadOnly Property ID As String
        Get
            Return "ETA"
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return "SOLRITO - ETA"
    End Function
    '...................................................................................................
    Public Overrides ReadOnly Property ContryCode As Integer
        Get
            ' The only variant whose country code is 0, while its ContryID is "D" and its annex is
            ' "EU".
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property ContryID As String
        Get
            Return "D"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property Approval As String
        Get
            Return "ETA-12/0454"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property DefaultConcrete As SOLRITO.Contracts.Concrete
        Get
            ' Index 1 is still C25/30, because the extra grade C28/35 is inserted after it and the
            ' default stays the same as in ETAD.
            If Concrete.Count > 1 Then Return Concrete(1)
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property NationalAnnex As String
        Get
            ' The only annex value here that differs from the class's own ContryID.
            Return "EU"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Builds the widest option lists of the five variants.
    ''' </summary>
    Public Sub New()
        Concrete.Clear()

        ' Nine grades; C28/35 takes the same 32000 as C25/30, and C32/40 sits between C30/37 and
        ' C35/45 in both name and value.
        Concrete.Add(New SOLRITO.Contracts.Concrete("C20/25", 28800))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C25/30", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C28/35", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C30/37", 33600))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C32/40", 34100))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C35/45", 35000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C40/50", 36300))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C45/55", 37500))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C50/60", 38700))

        SlabTypes.Clear()
        SlabTypes.Add(SlabTyp.CastInSituSlab)
        SlabTypes.Add(SlabTyp.PrefabricatedSlab)
        SlabTypes.Add(SlabTyp.BottomPlate)
        SlabTypes.Add(SlabTyp.SingleFoundation)


        PlacingSituation.Clear()
        PlacingSituation.Add(EElementPlacing.UP)
        PlacingSituation.Add(EElementPlacing.DOWN)

        ' Fourteen diameters from 6 to 40 mm in ascending order: every size that any of the five
        ' variants offers appears here.
        STeelDiameter.Clear()
        STeelDiameter.Add(Linear.Create(6, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(8, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(10, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(12, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(14, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(16, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(20, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(25, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(26, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(28, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(30, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(32, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(36, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(40, Measurement.Linear.mm))

        SteelGradList.Clear()

        m_SlabLiveLoadDefaultValues.Add(4)

        ' Only the three element types shared by all variants.
        ElementTypes.Clear()
        ElementTypes.Add(EnumDictionary.HDBArt.HDB2er3er)
        ElementTypes.Add(EnumDictionary.HDBArt.HDBcomplete)
        ElementTypes.Add(EnumDictionary.HDBArt.HDB_F)

        m_MainLinearUnit = Measurement.Linear.cm
        m_SlabLinearUnit = Measurement.Linear.mm
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the same numbers as ETANOR's table for every case, e.g. 1 gives 15 and 9 gives 35.
    ''' </summary>
    Public Overrides Function GetLoadIncrease(ByVal geometryCase As Integer) As Double
        Select Case geometryCase
            Case 1, 5, 10 'Sandwich + Concrete Topping
                Return 15
            Case 2, 3, 6
                Return 40
            Case 4, 7
                Return 50
            Case 8
                Return 20
            Case 9
                Return 35
            Case 101
                Return 15
            Case Else
                ' Unlisted cases such as 102 throw here.
                Throw New NotImplementedException("GetLoadIncrease - GeometryCase " & geometryCase)
        End Select

    End Function


#End Region

End Class

''' <summary>
''' Variant with ID "ETAA": the same nine grades as ETA, but a different diameter list, and
''' HDBZ among the element types.
''' </summary>
<SOLRITODesignCode(True, 2, True)> _
Public Class ETAADesignCode
    Inherits DesignCode

#Region "Properties"
    ''' <summary>
    ''' Identifier for the variant described in the summary above.
    ''' </summary>
    Public Overrides ReadOnly Property ID As String
        Get
            Return "ETAA"
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return "SOLRITO - ETA (A)"
    End Function
    '...................................................................................................
    Public Overrides ReadOnly Property ContryCode As Integer
        Get
            Return 43
        End Get
    End Property
    Public Overrides ReadOnly Property ContryID As String
        Get
            ' ContryID and NationalAnnex are both "A" in this variant.
            Return "A"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property Approval As String
        Get
            Return "ETA-12/0454"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property DefaultConcrete As SOLRITO.Contracts.Concrete
        Get
            ' Since the grade list matches ETA's order, index 1 again yields C25/30.
            If Concrete.Count > 1 Then Return Concrete(1)
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property NationalAnnex As String
        Get
            Return "A"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Same steps as the ETA constructor; only the diameter list and the extra element type differ.
    ''' </summary>
    Public Sub New()
        Concrete.Clear()

        Concrete.Add(New SOLRITO.Contracts.Concrete("C20/25", 28800))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C25/30", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C28/35", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C30/37", 33600))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C32/40", 34100))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C35/45", 35000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C40/50", 36300))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C45/55", 37500))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C50/60", 38700))

        SlabTypes.Clear()
        SlabTypes.Add(SlabTyp.CastInSituSlab)
        SlabTypes.Add(SlabTyp.PrefabricatedSlab)
        SlabTypes.Add(SlabTyp.BottomPlate)
        SlabTypes.Add(SlabTyp.SingleFoundation)


        PlacingSituation.Clear()
        PlacingSituation.Add(EElementPlacing.UP)
        PlacingSituation.Add(EElementPlacing.DOWN)

        ' Ten diameters starting at 8 mm: it leaves out 6, 25, 28 and 32 but keeps 26, 30 and 36,
        ' which only ETA also offers.
        STeelDiameter.Clear()
        STeelDiameter.Add(Linear.Create(8, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(10, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(12, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(14, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(16, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(20, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(26, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(30, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(36, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(40, Measurement.Linear.mm))

        SteelGradList.Clear()

        m_SlabLiveLoadDefaultValues.Add(4)

        ElementTypes.Clear()
        ElementTypes.Add(EnumDictionary.HDBArt.HDB2er3er)
        ElementTypes.Add(EnumDictionary.HDBArt.HDBcomplete)
        ElementTypes.Add(EnumDictionary.HDBArt.HDB_F)
        ' HDBZ is the only element type added beyond the three shared by all
        ' variants.
        ElementTypes.Add(EnumDictionary.HDBArt.HDBZ)

        ' The units match every other variant.
        m_MainLinearUnit = Measurement.Linear.cm
        m_SlabLinearUnit = Measurement.Linear.mm
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Same lookup as ETA; for example, case 101 returns 15 and case 8 returns 20.
    ''' </summary>
    Public Overrides Function GetLoadIncrease(ByVal geometryCase As Integer) As Double
        Select Case geometryCase
            Case 1, 5, 10 'Sandwich + Concrete Topping
                Return 15
            Case 2, 3, 6
                Return 40
            Case 4, 7
                Return 50
            Case 8
                Return 20
            Case 9
                Return 35
            Case 101
                Return 15
            Case Else
                ' Any case outside the listed ones throws, just as in the other variants.
                Throw New NotImplementedException("GetLoadIncrease - GeometryCase " & geometryCase)
        End Select

    End Function


#End Region

End Class

''' <summary>
''' The middle attribute argument is 3, the highest of the five.
''' </summary>
<SOLRITODesignCode(True, 3, True)> _
Public Class ETASWEDesignCode
    Inherits DesignCode

#Region "Properties"
    Public Overrides ReadOnly Property ID As String
        Get
            Return "ETASWE"
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return "SOLRITO - ETA (SWE)"
    End Function
    '...................................................................................................
    Public Overrides ReadOnly Property ContryCode As Integer
        Get
            Return 46
        End Get
    End Property
    Public Overrides ReadOnly Property ContryID As String
        Get
            ' ContryID and NationalAnnex are both "SWE" in this variant.
            Return "SWE"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property Approval As String
        Get
            Return "ETA-12/0454"
        End Get
    End Property
    '...................................................................................................
    Public Overrides ReadOnly Property DefaultConcrete As SOLRITO.Contracts.Concrete
        Get
            ' With the grade list below, index 1 yields C25/30.
            If Concrete.Count > 1 Then Return Concrete(1)
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property NationalAnnex As String
        Get
            Return "SWE"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Combines ETA's concrete list with ETANOR's diameter list and the three common element types.
    ''' </summary>
    Public Sub New()
        Concrete.Clear()

        ' The same nine grades, in the same order, as ETA and ETAA.
        Concrete.Add(New SOLRITO.Contracts.Concrete("C20/25", 28800))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C25/30", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C28/35", 32000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C30/37", 33600))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C32/40", 34100))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C35/45", 35000))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C40/50", 36300))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C45/55", 37500))
        Concrete.Add(New SOLRITO.Contracts.Concrete("C50/60", 38700))

        SlabTypes.Clear()
        SlabTypes.Add(SlabTyp.CastInSituSlab)
        SlabTypes.Add(SlabTyp.PrefabricatedSlab)
        SlabTypes.Add(SlabTyp.BottomPlate)
        SlabTypes.Add(SlabTyp.SingleFoundation)

        PlacingSituation.Clear()
        PlacingSituation.Add(EElementPlacing.UP)
        PlacingSituation.Add(EElementPlacing.DOWN)

        ' The same ten diameters as ETANOR, ending with 32 and 40 mm.
        STeelDiameter.Clear()
        STeelDiameter.Add(Linear.Create(6, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(8, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(10, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(12, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(14, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(16, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(20, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(25, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(32, Measurement.Linear.mm))
        STeelDiameter.Add(Linear.Create(40, Measurement.Linear.mm))

        SteelGradList.Clear()

        m_SlabLiveLoadDefaultValues.Add(4)

        ' Only the three element types shared by all variants.
        ElementTypes.Clear()
        ElementTypes.Add(EnumDictionary.HDBArt.HDB2er3er)
        ElementTypes.Add(EnumDictionary.HDBArt.HDBcomplete)
        ElementTypes.Add(EnumDictionary.HDBArt.HDB_F)

        ' The units are the same as in the other four variants.
        m_MainLinearUnit = Measurement.Linear.cm
        m_SlabLinearUnit = Measurement.Linear.mm
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Same table as ETANOR, ETA and ETAA: for example, case 10 gives 15 and case 4 gives 50.
    ''' </summary>
    Public Overrides Function GetLoadIncrease(ByVal geometryCase As Integer) As Double
        Select Case geometryCase
            Case 1, 5, 10 'Sandwich + Concrete Topping
                Return 15
            Case 2, 3, 6
                Return 40
            Case 4, 7
                Return 50
            Case 8
                Return 20
            Case 9
                Return 35
            Case 101
                Return 15
            Case Else
                ' Unlisted geometry cases throw, so adding a case means extending this Select in
                ' each variant.
                Throw New NotImplementedException("GetLoadIncrease - GeometryCase " & geometryCase)
        End Select

    End Function


#End Region

End Class
