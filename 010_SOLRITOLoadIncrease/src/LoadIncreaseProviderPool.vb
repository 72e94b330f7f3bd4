Imports SOLRITO.Contracts
Imports SellaVia.Common

''' <summary>
''' Names where a provider applies: unit cases ("ALL" for every one), design codes and the inner
''' perimeter options of the load, each as a comma-separated list.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=False)>
Public Class LoadIncreaseProviderAttribute
    Inherits Attribute

    Private ReadOnly m_unitCases As String()
    Private ReadOnly m_designCodes As String()
    Private ReadOnly m_innerOptions As String()

    Public Sub New(ByVal unitCases As String, ByVal designCodes As String, ByVal innerOptions As String)
        m_unitCases = Split(unitCases)
        m_designCodes = Split(designCodes)
        m_innerOptions = Split(innerOptions)
    End Sub

    Public Function Fits(ByVal unitCase As String, ByVal designCode As String, ByVal innerOption As String) As Boolean
        Return (m_unitCases.Contains("ALL") OrElse m_unitCases.Contains(unitCase)) AndAlso m_designCodes.Contains(designCode) AndAlso m_innerOptions.Contains(innerOption)
    End Function

    Private Shared Function Split(ByVal list As String) As String()
        Return list.Split(","c).Select(Function(s) s.Trim()).ToArray()
    End Function

End Class

''' <summary>
''' The providers of this assembly, chosen by their LoadIncreaseProvider attribute. Each provider is
''' made once, when it is first asked for, and kept.
''' </summary>
Public Class LoadIncreaseProviderPool

    Private ReadOnly m_applicationService As IApplicationService
    Private ReadOnly m_providers As New Dictionary(Of Type, LoadIncreaseBase)

    Public Sub New(ByVal applicationService As IApplicationService)
        m_applicationService = applicationService
    End Sub

    ''' <summary>The provider that fits; Nothing when none does.</summary>
    Public Function GetLoadIncreaseProvider(ByVal unitCase As String, ByVal designCode As String, ByVal innerOption As String) As LoadIncreaseBase
        For Each type As Type In GetType(LoadIncreaseProviderPool).Assembly.GetTypes()
            If type.IsAbstract Then Continue For
            Dim attribute = CType(System.Attribute.GetCustomAttribute(type, GetType(LoadIncreaseProviderAttribute)), LoadIncreaseProviderAttribute)
            If attribute Is Nothing OrElse Not attribute.Fits(unitCase, designCode, innerOption) Then Continue For

            Dim provider As LoadIncreaseBase = Nothing
            If Not m_providers.TryGetValue(type, provider) Then
                provider = CType(Activator.CreateInstance(type, m_applicationService), LoadIncreaseBase)
                m_providers.Add(type, provider)
            End If
            Return provider
        Next
        Return Nothing
    End Function

End Class

''' <summary>Registers the load increase service with the program's services.</summary>
Public Class LoadIncreaseServiceFactory
    Implements IServiceFactory

    Public Function CreateService() As SellaVia.Common.IService Implements IServiceFactory.CreateService
        Return New LoadIncreaseService
    End Function

End Class
