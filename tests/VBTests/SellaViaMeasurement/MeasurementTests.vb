Imports SellaVia.Measurement
Imports Xunit

' Conversions and the value forms the calculations rest on.
Public Class MeasurementTests

    <Fact>
    Public Sub Linear_IsKeptInMillimetresAndReadInAnyUnit()
        ' The value is 125 mm, so it reads as 0.125 m.
        Dim x = Linear.Create(12.5, Linear.cm)
        Assert.Equal(125, x.Value(Linear.mm), 9)
        Assert.Equal(0.125, x.Value(Linear.m), 12)
        ' Setting a value in another unit converts it into mm: 2 in gives 50.8 mm (25.4 mm each),
        ' and 1 ft gives 304.8 mm.
        x.Value(Linear.inch) = 2
        Assert.Equal(50.8, x.Value(Linear.mm), 9)
        x.Value(Linear.foot) = 1
        Assert.Equal(304.8, x.Value(Linear.mm), 9)
        ' A unit can create a value in itself: mm.Create(3) reads back as exactly 3 mm.
        Assert.Equal(3, Linear.mm.Create(3).Value(Linear.mm))
    End Sub

    <Fact>
    Public Sub ValueSI_GivesExactMetresForMillimetreDiameters()
        ' Printing matches anchor diameters by exact equality on ValueSI.
        Assert.Equal(0.012, Linear.Create(12, Linear.mm).ValueSI)
        ' These assertions give no precision, so 12 mm must come out as exactly 0.012 m.
        Assert.Equal(0.025, Linear.Create(25, Linear.mm).ValueSI)
        Dim x = Linear.Create(0, Linear.mm)
        ' ValueSI is set in metres: 0.02 m reads back as 20 mm.
        x.ValueSI = 0.02
        Assert.Equal(20, x.Value(Linear.mm), 12)
    End Sub

    <Fact>
    Public Sub Loads_MomentsAreasAngles_ConvertWithTheirFactors()
        Assert.Equal(2500, Pointload.Create(2.5, Pointload.kN).Value(Pointload.N), 9)
        ' One kip is taken as 4448.2216152605 N.
        Assert.Equal(4448.2216152605, Pointload.Create(1, Pointload.kip).Value(Pointload.N), 9)
        ' Equal values across units: 7 kN/m = 7 N/mm, 150 kN/m² = 0.15 N/mm², and 15 N/cm² = 0.15
        ' MPa.
        Assert.Equal(7, Lineload.Create(7, Lineload.kN_m).Value(Lineload.N_mm), 12)
        Assert.Equal(0.15, Distributedload.Create(150, Distributedload.kN_m2).Value(Distributedload.N_mm2), 12)
        Assert.Equal(0.15, Distributedload.Create(15, Distributedload.N_cm2).Value(Distributedload.MPa), 12)
        Assert.Equal(150, Distributedload.Create(0.15, Distributedload.MN_m2).Value(Distributedload.kN_m2), 9)
        ' 1.2 kNm is 1,200,000 Nmm or 1200 Nm.
        Assert.Equal(1200000, PointMoment.Create(1.2, PointMoment.kNm).Value(PointMoment.Nmm), 6)
        Assert.Equal(1200, PointMoment.Create(1.2, PointMoment.kNm).Value(PointMoment.Nm), 9)
        Assert.Equal(350, Surface.Create(3.5, Surface.cm2).Value(Surface.mm2), 9)
        Assert.Equal(0.5, Surface.Create(5000, Surface.cm2).Value(Surface.m2), 12)
        Assert.Equal(Math.PI / 2, Degree.Create(90, Degree.DEG).Value(Degree.RAD), 12)
        Assert.Equal(8, LineMoment.Create(8, LineMoment.Nmm_mm).Value(LineMoment.Nmm_mm))
    End Sub

    <Fact>
    Public Sub Convert_AndConvertTo_GoThroughTheBaseUnit()
        ' Convert takes the value with its source and target units: 2437 mm gives 243.7 cm.
        ' ConvertTo is called on the source unit, so 10 mm gives 1 cm.
        Assert.Equal(243.7, Linear.Convert(2437, Linear.mm, Linear.cm), 9)
        Assert.Equal(1, Linear.mm.ConvertTo(10, Linear.cm), 12)
        Assert.Equal(180, Degree.Convert(Math.PI, Degree.RAD, Degree.DEG), 9)
    End Sub

    <Fact>
    Public Sub DefaultProperty_ExtensionsAndValue_AreOneValue()
        Dim x = Linear.Create(40, Linear.mm)
        ' The default property sets the value in the unit given: 3 cm replaces 40 mm with 30 mm.
        x(Linear.cm) = 3
        Assert.Equal(30, x.Value(Linear.mm), 12)
        ' The C# forms x.Value(u, v) and x.Value(u).
        MeasurementExtensions.Value(x, Linear.m, 0.5)
        ' After the extension has set 0.5 m, reading through the same extension in mm gives 500.
        Assert.Equal(500, MeasurementExtensions.Value(x, Linear.mm), 9)
    End Sub

    <Fact>
    Public Sub Clone_IsIndependent()
        Dim x = Pointload.Create(10, Pointload.kN)
        ' Setting the clone to 20 kN leaves the original at 10 kN.
        Dim y = x.Clone()
        y.Value(Pointload.kN) = 20
        Assert.Equal(10, x.Value(Pointload.kN), 12)
    End Sub

    <Fact>
    Public Sub Units_AreListedPerKindAndFoundBySymbol()
        ' The symbols come in the order mm, cm, m, in, ft. A symbol of another kind, such as kN,
        ' gives Nothing from GetUnit.
        Assert.Equal({"mm", "cm", "m", "in", "ft"}, Linear.GetUnitSymbols())
        Assert.Same(Linear.cm, Linear.GetUnit("cm"))
        Assert.Null(Linear.GetUnit("kN"))
        Assert.Equal(3, MeasurementUnit(Of Surface).GetUnits().Length)
    End Sub

    <Fact>
    Public Sub ToString_FormatsTheValueInTheUnitWithItsSymbol()
        ' 12500 N is written in kN with the "0.00" format and the unit symbol. The expected text
        ' uses the same ToString, so the decimal separator matches in any culture.
        Assert.Equal((12.5).ToString("0.00") & " kN", Pointload.Create(12500, Pointload.N).ToString(Pointload.kN, "0.00"))
    End Sub

End Class
