Option Explicit On
Option Strict On
Option Infer Off


Imports SOLRITO.Project
Imports System.Threading.CancellationToken
Imports SOLRITO.Perimeter.Contracs
Imports SOLRITO.Contracts
Imports SOLRITO.DependencyRules.Contracts
Imports ASFrame.Extensions
Imports SellaVia.Common
Imports System.Resources
Imports SellaVia.Math
Imports SOLRITO.Calculation.Kernel.EnumDictionary
Imports SellaVia.Measurement


''' <summary>
''' Klasse, die die Berechnung nach Handrechnung 162 durchführt um eine konventionelle Stütze zu berechnen.
''' </summary>
''' <remarks></remarks>
Public Class SIA162Calculation
    Inherits DesignCodeMethodBase

    ''' <summary>
    ''' This calculation always answers True here.
    ''' </summary>
    Protected Overrides Function Get_erfls_Dyn() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' A blade column request does nothing in this calculation.
    ''' </summary>
    Public Overrides Sub BladeColumnRequest()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="serviceContainer"></param>
    ''' <remarks></remarks>
    Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        ' All state and services come from the shared base class.
        MyBase.New(serviceContainer, calculationKernelService)
    End Sub


End Class
