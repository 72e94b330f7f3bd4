' Combines a kernel's left and right results, wrapping each side in its own
' EC2CalculationResultHDBSValues at construction. Both interface views return these same two
' objects.
Imports SOLRITO.Contracts

Public Class EC2CalculationResultHDBS
    Inherits CalculationResultBase
    Implements IEC2ResultHDBS

    Private m_left As EC2CalculationResultHDBSValues
    Private m_right As EC2CalculationResultHDBSValues

    Public Sub New(ByVal serviceContainer As IApplicationService,
                   ByVal kernel As IEC2ResultHDBS)
        MyBase.New(serviceContainer)

        ' The combined error is the larger of the two side IDs, so left 0 and right 3 give 3.
        m_ErrorID = Math.Max(kernel.Left.ErrorID, kernel.Right.ErrorID)

        m_left = New EC2CalculationResultHDBSValues(serviceContainer, kernel.Left)
        m_right = New EC2CalculationResultHDBSValues(serviceContainer, kernel.Right)
    End Sub

    Public ReadOnly Property Left As IEC2ResultHDBSValues Implements IEC2ResultHDBS.Left
        Get
            Return m_left
        End Get
    End Property

    Public ReadOnly Property Right As IEC2ResultHDBSValues Implements IEC2ResultHDBS.Right
        Get
            Return m_right
        End Get
    End Property

    ''' <summary>
    ''' Explicit implementation, so callers holding only IResultHDBS get the same left object, typed
    ''' as IResultHDBSValues.
    ''' </summary>
    Private ReadOnly Property IResultHDBS_Left As IResultHDBSValues Implements IResultHDBS.Left
        Get
            Return m_left
        End Get
    End Property

    Private ReadOnly Property IResultHDBS_Right As IResultHDBSValues Implements IResultHDBS.Right
        Get
            Return m_right
        End Get
    End Property
End Class
