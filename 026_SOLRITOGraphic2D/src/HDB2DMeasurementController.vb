' Holds the linear unit used by the 2D graphic, shared through a singleton guarded by a mutex, and
' raises a property-changed event when that unit changes. The constructor starts from the
' application's main linear unit and subscribes to the application measure-unit service, so later
' changes to its main linear unit are copied into LinearUnit. The edit controller reads LinearUnit
' each time it initialises an edit.
Imports System.ComponentModel
Imports HdbZ.Results
Imports HdbZ.Geometry
Imports SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SOLRITO.Project

Public Class HDB2DMeasurementController : Inherits AbstractPropertyChangedController
    Implements IGraphic2DMeasurementController

#Region "Fields"
    ''' <summary>
    ''' Resolved by the field initializer before the constructor body runs; if it is Nothing, the
    ''' unit stays at Linear.m and no handler is attached.
    ''' </summary>
    Private _AppMeasureUnit As AppMeasureUnit = ASFrame.Extensions.ServiceContainerExtensions.GetService(Of AppMeasureUnit)(ApplicationServices.GetInstance())

    Private Shared loc2DMeasurementController As HDB2DMeasurementController

    Private m_linearUnit As MeasurementUnit(Of Linear) = Linear.m

    Private Shared ReadOnly m_linearUnitArgs As PropertyChangedEventArgs =
        ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DMeasurementController)(Function(o) o.LinearUnit)

    Private m_default As Boolean = True

    Private Shared locMutex As New System.Threading.Mutex
#End Region

#Region "Singleton"
    Public Shared Function GetInstance() As HDB2DMeasurementController
        ' Guards the lazy creation so that concurrent first calls produce a single shared
        ' instance.
        locMutex.WaitOne()

        Try
            If loc2DMeasurementController Is Nothing Then
                loc2DMeasurementController = New HDB2DMeasurementController
            End If
        Finally
            locMutex.ReleaseMutex()
        End Try

        Return loc2DMeasurementController
    End Function

#End Region

#Region "Constructors"

    Public Sub New()

        If _AppMeasureUnit IsNot Nothing Then

            AddHandler _AppMeasureUnit.PropertyChanged, AddressOf AppMeasureUnit_PropertyChanged

            ' Comparing String.Empty with itself selects the first case, so m_default becomes True
            ' and the unit is taken from the service's main linear unit.
            Select Case String.Empty
                Case Is = String.Empty

                    m_default = True
                    m_linearUnit = _AppMeasureUnit.MainLinearUnit

                Case Else

                    m_default = False

                    For Each unit In Linear.GetUnits()
                        If (CType(unit, MeasurementUnit)).Symbol.Equals(String.Empty) Then
                            m_linearUnit = unit
                            Exit Sub
                        End If
                    Next

                    m_linearUnit = _AppMeasureUnit.MainLinearUnit

            End Select

        End If

    End Sub

#End Region

#Region "Properties"

    Public Property LinearUnit As MeasurementUnit(Of Linear) Implements IGraphic2DMeasurementController.LinearUnit
        Get
            Return m_linearUnit
        End Get
        Set(ByVal value As MeasurementUnit(Of Linear))

            ' Reference comparison: the event fires only when a different unit object is assigned.
            If Not Object.ReferenceEquals(m_linearUnit, value) Then
                m_linearUnit = value
                firePropertyChangedEvent(m_linearUnitArgs)
            End If

        End Set
    End Property


#End Region

#Region "Private Functions"

    Private Sub AppMeasureUnit_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        ' Only MainLinearUnit changes are mirrored; going through the property setter makes
        ' listeners receive the LinearUnit event.
        If e.PropertyName = "MainLinearUnit" Then
            LinearUnit = _AppMeasureUnit.MainLinearUnit

        End If
    End Sub

#End Region

End Class
