' Wraps a kernel ETAD result for the application side. The constructor wraps the static results,
' and the seismic results when the kernel has them, in ETACalculationResult objects. It copies the
' bond-proof flag and list, then reduces both error codes to one ErrorID. The properties only
' return what the constructor stored.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation

Public Class ETADCalculationResult
    Implements SOLRITO.Contracts.Calculation.IETADResult(Of EnumDictionary.PerimeterType, EnumDictionary.QdynBasis)

    Private m_StaticResults As ETACalculationResult = Nothing
    ''' <summary>
    ''' Stays Nothing when the kernel has no seismic results, so SeismicResults can return Nothing
    ''' and callers must check for it.
    ''' </summary>
    Private m_SeismicResults As ETACalculationResult = Nothing

    Private m_BoundProofIsSuccess As Boolean

    Private m_BoundProofList As IList(Of IBondProofValues)

    Private m_ErrorID As Integer

    Public Sub New(serviceContainer As IApplicationService,
                   kernel As IETADResult(Of EnumDictionary.PerimeterType, EnumDictionary.QdynBasis))
        ' The kernel must not be Nothing, because its members are read here without a check.
        m_StaticResults = New ETACalculationResult(serviceContainer, kernel.StaticResults)
        If kernel.SeismicResults IsNot Nothing Then
            m_SeismicResults = New ETACalculationResult(serviceContainer, kernel.SeismicResults)
        End If

        m_BoundProofIsSuccess = kernel.BoundProofIsSuccess
        ' The list object from the kernel is stored as it is, not copied, so changes to that list
        ' also show through BoundProofList.
        m_BoundProofList = kernel.BoundProofList

        m_ErrorID = 0
        ' Static errors take precedence: static 5 and seismic 7 give 5; static 0 and seismic 7
        ' give 7; both 0 leave 0.
        If m_StaticResults.ErrorID <> 0 Then
            m_ErrorID = m_StaticResults.ErrorID
        End If

        If m_ErrorID = 0 AndAlso m_SeismicResults IsNot Nothing AndAlso m_SeismicResults.ErrorID <> 0 Then
            m_ErrorID = m_SeismicResults.ErrorID
        End If

    End Sub

    Public ReadOnly Property SeismicResults As IETAResult(Of EnumDictionary.PerimeterType, EnumDictionary.QdynBasis) Implements IETADResult(Of EnumDictionary.PerimeterType, EnumDictionary.QdynBasis).SeismicResults
        Get
            Return m_SeismicResults
        End Get
    End Property

    Public ReadOnly Property StaticResults As IETAResult(Of EnumDictionary.PerimeterType, EnumDictionary.QdynBasis) Implements IETADResult(Of EnumDictionary.PerimeterType, EnumDictionary.QdynBasis).StaticResults
        Get
            Return m_StaticResults
        End Get
    End Property

    ''' <summary>
    ''' Error ID of the calculation
    ''' </summary>
    Public ReadOnly Property ErrorID As Integer Implements ICalculationErrorResult.ErrorID
        Get
            Return m_ErrorID
        End Get
    End Property


    Public ReadOnly Property BoundProofIsSuccess As Boolean Implements IBondProofResults.BoundProofIsSuccess
        Get
            Return m_BoundProofIsSuccess
        End Get
    End Property

    Public ReadOnly Property BoundProofList As IList(Of IBondProofValues) Implements IBondProofResults.BoundProofList
        Get
            Return m_BoundProofList
        End Get
    End Property
End Class
