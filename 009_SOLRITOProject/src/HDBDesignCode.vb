Imports SellaVia.Common

''' <summary>
''' The design code service: the codes of this program in the order of their attribute, and the
''' one chosen (Code). SetCodeAsString chooses by ID; an unknown ID leaves the choice.
''' </summary>
Public Class HDBDesignCode
    Implements Contracts.IDesignCodeService

    Private ReadOnly m_codes As List(Of IDesignCode)
    Private m_code As DesignCode

    ''' <summary>
    ''' Every non-abstract class in this assembly that derives from DesignCode is created once
    ''' through its parameterless constructor and kept in the order of its attribute. A class
    ''' without the attribute sorts as Integer.MaxValue, after every marked one; for example, Order
    ''' 1 comes first, then Order 2, then the unmarked class.
    ''' </summary>
    Public Sub New()
        m_codes = GetType(DesignCode).Assembly.GetTypes().
            Where(Function(t) t.IsSubclassOf(GetType(DesignCode)) AndAlso Not t.IsAbstract).
            OrderBy(Function(t) If(DirectCast(Attribute.GetCustomAttribute(t, GetType(SOLRITODesignCodeAttribute)), SOLRITODesignCodeAttribute)?.Order, Integer.MaxValue)).
            Select(Function(t) DirectCast(Activator.CreateInstance(t), IDesignCode)).ToList()
        ' The first choice is the first enabled code in that order, or Nothing when none is
        ' enabled.
        m_code = m_codes.OfType(Of DesignCode)().FirstOrDefault(Function(c) c.Enabled)
    End Sub

    Public ReadOnly Property Code As Object Implements SellaVia.Common.IDesignCodeService.Code
        Get
            Return m_code
        End Get
    End Property

    Public ReadOnly Property AvailableCodes As IList(Of IDesignCode) Implements SellaVia.Common.IDesignCodeService.AvailableCodes
        Get
            ' A read-only wrapper over the list, so callers cannot add or remove codes.
            Return m_codes.AsReadOnly()
        End Get
    End Property

    Default Public ReadOnly Property Item(designCode As String) As Contracts.IHDBDesignCode Implements Contracts.IDesignCodeService.Item
        Get
            ' Returns the first code whose ID equals the argument, or Nothing for an unknown ID.
            Return m_codes.OfType(Of Contracts.IHDBDesignCode)().FirstOrDefault(Function(c) c.ID = designCode)
        End Get
    End Property

    Public Sub SetCodeAsString(designCode As String) Implements SellaVia.Common.IDesignCodeService.SetCodeAsString
        ' Any listed code can be chosen here, whether it is enabled or not.
        Dim found As DesignCode = TryCast(Item(designCode), DesignCode)
        If found IsNot Nothing Then m_code = found
    End Sub

    Private Sub OnApplicationServiceLoadFinished(sender As Contracts.IApplicationService) Implements Contracts.IService.OnApplicationServiceLoadFinished
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
