Option Explicit On
Option Strict On

Imports SOLRITO.Contracts

''' <summary>
''' This adds only two overrides to DesignCodeMethodBase. Get_erfls_Dyn always returns True, and
''' BladeColumnRequest does nothing.
''' </summary>
Public Class BELCalculation
    Inherits DesignCodeMethodBase

#Region "Declarations"
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets a value indicating whether [ERFLSDyn].
    ''' </summary>
    ''' <value><c>true</c> if [ERFLSDyn]; otherwise, <c>false</c>.</value>
    Protected Overrides Function Get_erfls_Dyn() As Boolean
        Return True
    End Function
#End Region

#Region "Methods"

    ''' <summary>
    ''' Bestimmung von alpha_KD am Stützenrand
    ''' </summary>
    Public Overrides Sub BladeColumnRequest()

    End Sub


#End Region

#Region "Construction"
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)

    End Sub

#End Region

End Class
