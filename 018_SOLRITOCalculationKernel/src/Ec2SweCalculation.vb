' Extends Ec2FraCalculation with a settable integer SafetyClass that starts at 3. Its Calculation
' override only calls the base, and nothing shown reads SafetyClass.
Imports System.Math

Public Class Ec2SweCalculation : Inherits Ec2FraCalculation

#Region "Private Fields"
    Private _SafetyClass As Integer
#End Region

#Region "Public Constructor"
    Public Sub New(serviceContainer As Contracts.IApplicationService, calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        _SafetyClass = 3
    End Sub
#End Region

#Region "Public Properties"
    Public Property SafetyClass As Integer
        Get
            Return _SafetyClass
        End Get
        Set
            _SafetyClass = Value
        End Set
    End Property
#End Region

#Region "Public Methods"
    Protected Overrides Sub Calculation()
        MyBase.Calculation()
    End Sub
#End Region

End Class 'End Class
