''' <summary>
''' Error IDs of a SIA 262:2013 result that the results of the info area explain: the inner
''' anchorage spacings sint,x and sint,y beyond ax and ay (SIA2622013Calculation: 1301, 1302, both
''' 1303), and a collapse reinforcement spread too narrow for the shear force (2020).
''' </summary>
Public Enum ErrorCodes
    sintxaxy126 = 1301
    sintxay126 = 1302
    sintxyaxy126 = 1303
    Median = 2020
End Enum

''' <summary>
''' Error IDs of a calculation with lattice girders. The first three are the IDs the kernels use
''' for the same faults (VEd above VRd,max: 10; ls above its maximum: 1020; reinforcement ratio
''' too high: 1100); the lattice girder faults follow from 3000 on.
''' </summary>
Public NotInheritable Class ErrorCodeCatalog
    Public Const ShearForcesExceedUpperLimitForVrdMax As Integer = 10
    Public Const DistanceBeetweenReinforcmentLinesGreaterThanDMax As Integer = 1020
    Public Const RhoGreaterThanMaxRho As Integer = 1100
    Public Const NoSuitableLGArrangementFound As Integer = 3000
    Public Const RhoMinMomentsBelow995 As Integer = 3001
    Public Const AdditionalShearReinforcementCanNotBeArrangedBondCanNotBeGuaranteed As Integer = 3002
    Public Const AdditionalShearReinforcementCanNotBeArrangedBond As Integer = 3003
    Public Const HdBLargerThenMaxplate As Integer = 3004

    Private Sub New()
    End Sub
End Class
