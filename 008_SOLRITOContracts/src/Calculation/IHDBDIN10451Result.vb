' Declares IHDBDIN10451Result and its six-value load-increase record. The result binds
' IPerimeterResultBase to the HDBDIN10451 inner and outer perimeter types and adds
' reinforcement-ratio and stud-rail contracts, which the EC2 result lacks. It is the only result
' contract here with writable members, so any holder of the interface can change these flags and
' dynamic values.
Imports SOLRITO.Contracts.Calculation.Perimeter

Namespace Calculation

<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IHDBDIN10451LoadIncreaseResults
    ReadOnly Property V As Double
    ReadOnly Property M As Double
    ReadOnly Property E As Double
    ReadOnly Property Cx As Double
    ReadOnly Property Cy As Double
    ReadOnly Property C As Double
End Interface


Public Interface IHDBDIN10451Result(Of PerimeterTyp, BaseDynType)

        Inherits IPerimeterResultBase(Of PerimeterTyp, IInnerPerimeterResultHDBDIN10451(Of PerimeterTyp), IOuterPerimeterResultHDBDIN10451(Of PerimeterTyp))
        Inherits IDefaultAnchorResults, IDefaultResult, IReinforcementRatioResult, IOpeningResult, IDefaultStudRailResults, IBondProofResults, ICalculationErrorResult


        ReadOnly Property LoadIncreaseResults As IHDBDIN10451LoadIncreaseResults

        ''' <summary>
        ''' These flags are settable, unlike the read-only IsLEFVisible on the EC2 result.
        ''' </summary>
        Property IsLEFVisible() As Boolean

        Property IsDIN10529 As Boolean

        Property IsConstructiveDIN4149 As Boolean

        ReadOnly Property IsDynConstructiveSOLRITO As Boolean

        ReadOnly Property minRohDIN4149 As Double

        ReadOnly Property vorhRohDIN4149 As Double

        ''' <summary>
        ''' Every member from here through UaSOLRITO is settable, not read-only.
        ''' </summary>
        Property PreFactorVRdmax As Double
        Property DynUCritValue1 As Double
        Property DynUCritValue2 As Double
        Property Ka As Double
        Property DynUaValue1 As Double
        Property DynUaValue2 As Double
        Property BaseDyn As BaseDynType
        Property BetaDynRed As Double
        Property UaSOLRITO As Double


        ''' <summary>
        ''' This value is read-only, so whether it follows later writes to BaseDyn or BetaDynRed
        ''' depends on the implementation.
        ''' </summary>
        ReadOnly Property VRdsydyn As Double

        ReadOnly Property maxVEddynBetaDynFactor As Double

    End Interface
End Namespace
