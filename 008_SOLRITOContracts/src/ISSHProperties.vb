' Describes steel shear head properties in three levels. ISSHProperties holds a name, Linear
' dimensions, a Pointload Rd, opening flags for each side and a type. ISSHProperties_HSP adds
' profile data and VRds values keyed by Integer, and ISSHProperties_DURA adds u0.
Imports SellaVia.Measurement

''' <summary>
''' IComparable(Of ISSHProperties) lets List.Sort order these heads without a separate comparer.
''' </summary>
Public Interface ISSHProperties
    Inherits IComparable(Of ISSHProperties)

    Property Name() As String

    Property A() As Linear

    Property E() As Linear

    Property h() As Linear

    ''' <summary>
    ''' D1 and D2 are read-only, unlike most other dimensions here, so callers cannot set them
    ''' through this contract.
    ''' </summary>
    ReadOnly Property D1() As Linear

    ReadOnly Property D2() As Linear

    Property bUNP() As Linear

    Property X() As Linear

    Property B() As Linear

    Property Rd() As Pointload

    Property minCol() As Linear

    Property PF() As Double

    Property Opening_Top() As Boolean

    Property Opening_Bottom() As Boolean

    Property Opening_Left() As Boolean

    Property Opening_Right() As Boolean

    Property Type() As EnumDictionary.ESteelShearHeadType


End Interface

Public Interface ISSHProperties_HSP
    Inherits ISSHProperties

    ReadOnly Property VRds() As Dictionary(Of Integer, Double)

    ReadOnly Property ProfilType() As EnumDictionary.ESteelShearHeadProfileType

    ReadOnly Property ProfilName As String

    ReadOnly Property b_UNP() As Linear

    ReadOnly Property h_UNP() As Linear

    ReadOnly Property L_UNP() As Linear

    ReadOnly Property t_w() As Linear

    ReadOnly Property h_HT() As Linear

    ReadOnly Property t_HT() As Linear

End Interface

Public Interface ISSHProperties_DURA
    Inherits ISSHProperties_HSP

    ReadOnly Property u0() As Linear

End Interface
