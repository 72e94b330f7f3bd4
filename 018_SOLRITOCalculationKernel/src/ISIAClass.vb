' Exposes read-only SIA values: a0, b0 and delta, a second set aA0, bA0 and deltaA, plus ke_From
' and u_Type.
Option Explicit On 
Imports SOLRITO
Imports SOLRITO.Contracts
Public Interface ISIAClass
    ReadOnly Property a0 As Double
    ReadOnly Property b0 As Double
    ReadOnly Property delta As Double
    'ISIA class Interface Ausmitte A geometry set
    ReadOnly Property deltaA As Double
    ReadOnly Property aA0 As Double
    ReadOnly Property bA0 As Double
    ''' <summary>
    ''' The two enum properties use different EnumDictionary namespaces, kernel here and Contracts
    ''' for u_Type, so each needs its fully qualified name.
    ''' </summary>
    ReadOnly Property ke_From As SOLRITO.Calculation.Kernel.EnumDictionary.eLEF_InputCalculation

    ReadOnly Property u_Type As SOLRITO.Contracts.EnumDictionary.eU_TYP_SIA
End Interface
