Imports SellaVia.Math

''' <summary>
''' ETACalculation variant with α fixed to 1 and a plain design-code setter.
''' </summary>
<Serializable()>
Public Class ETASWECalculation
    Inherits ETACalculation

    ''' <summary>
    ''' Formel 471
    ''' </summary>
    ''' <param name="serviceContainer"></param>
    ''' <param name="calculationKernelService"></param>
    Public Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer:=serviceContainer, calculationKernelService:=calculationKernelService)

        ' Set after the base constructor, so any α set there is replaced.
        m_Alfa = 1
    End Sub

    ''' <summary>
    ''' Die Bemessungsnorm für die Ankerbolzen
    ''' </summary>
    ''' <value>
    ''' Set
    ''' Get
    ''' </value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Property DesignCode() As String
        Get
            Return m_DesignCode
        End Get
        Set(ByVal value As String)
            ' Only stores the code; nothing is recalculated here.
            If m_DesignCode <> value Then
                m_DesignCode = value
            End If
        End Set
    End Property

End Class
