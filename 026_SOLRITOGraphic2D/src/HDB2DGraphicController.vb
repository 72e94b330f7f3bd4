' Holds six boolean visibility switches for the 2D graphic and notifies listeners when one
' changes. Each switch starts from the 'GraphicOptions' setting with the same name. A setter
' raises the inherited property-changed event only when the value actually differs, passing an
' event-args object that is built once for each property and shared by every instance.
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SellaVia.Common

Public Class HDB2DGraphicController : Inherits AbstractPropertyChangedController : Implements IHDB2DGraphicController
    ''' <summary>
    ''' Initial values are read when the instance is constructed, and CType converts the stored
    ''' setting to Boolean.
    ''' </summary>
    Private m_planVisibility As Boolean = CType(SellaVia.Setting.GetValue("GraphicOptions", "PlanVisibility", True), Boolean)
    Private m_planMotionCorridorsVisibility As Boolean = CType(SellaVia.Setting.GetValue("GraphicOptions", "PlanMotionCorridorsVisibility", True), Boolean)
    Private m_planLayingAreasVisibility As Boolean = CType(SellaVia.Setting.GetValue("GraphicOptions", "PlanLayingAreasVisibility", True), Boolean)
    Private m_cutVisibility As Boolean = CType(SellaVia.Setting.GetValue("GraphicOptions", "CutVisibility", True), Boolean)
    ''' <summary>
    ''' Perimeter and reinforcement grid pass False as the default argument; the other four switches
    ''' pass True.
    ''' </summary>
    Private m_perimeterVisibility As Boolean = CType(SellaVia.Setting.GetValue("GraphicOptions", "PerimeterVisibility", False), Boolean)
    Private m_reinforcementGridVisibility As Boolean = CType(SellaVia.Setting.GetValue("GraphicOptions", "ReinforcementGridVisibility", False), Boolean)


    ''' <summary>
    ''' Built once per class and handed to firePropertyChangedEvent by the matching setter, so no
    ''' new args object is created for each change.
    ''' </summary>
    Private Shared ReadOnly m_planVisibilityArgs As PropertyChangedEventArgs = ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DGraphicController)(Function(o) o.PlanVisibility)
    Private Shared ReadOnly m_planMotionCorridorsVisibilityArgs As PropertyChangedEventArgs = ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DGraphicController)(Function(o) o.PlanMotionCorridorsVisibility)
    Private Shared ReadOnly m_planLayingAreasVisibilityArgs As PropertyChangedEventArgs = ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DGraphicController)(Function(o) o.PlanLayingAreasVisibility)
    Private Shared ReadOnly m_cutVisibilityArgs As PropertyChangedEventArgs = ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DGraphicController)(Function(o) o.CutVisibility)
    Private Shared ReadOnly m_perimeterVisibilityArgs As PropertyChangedEventArgs = ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DGraphicController)(Function(o) o.PerimeterVisibility)
    Private Shared ReadOnly m_reinforcementGridVisibilityArgs As PropertyChangedEventArgs = ASFrame.Extensions.EventExtensions.CreatePropertyChangedArgs(Of HDB2DGraphicController)(Function(o) o.ReinforcementGridVisibility)


#Region "Constructors"

    ''' <summary>
    ''' All state comes from the field initializers above.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "IPropertyChangedController Members"

    Public Property PlanVisibility As Boolean Implements IHDB2DGraphicController.PlanVisibility
        Get
            Return m_planVisibility
        End Get
        Set(ByVal value As Boolean)
            ' Comparing first means that assigning the current value raises no event.
            If m_planVisibility <> value Then
                m_planVisibility = value
                firePropertyChangedEvent(m_planVisibilityArgs)
            End If
        End Set
    End Property

    Public Property PlanMotionCorridorsVisibility As Boolean Implements IHDB2DGraphicController.PlanMotionCorridorsVisibility
        Get
            Return m_planMotionCorridorsVisibility
        End Get
        Set(ByVal value As Boolean)
            If m_planMotionCorridorsVisibility <> value Then
                m_planMotionCorridorsVisibility = value
                firePropertyChangedEvent(m_planMotionCorridorsVisibilityArgs)
            End If
        End Set
    End Property

    Public Property CutVisibility As Boolean Implements IHDB2DGraphicController.CutVisibility
        Get
            Return m_cutVisibility
        End Get
        Set(ByVal value As Boolean)
            ' Same change-only rule as the plan switch: setting False while the field is already
            ' False does nothing.
            If m_cutVisibility <> value Then
                m_cutVisibility = value
                firePropertyChangedEvent(m_cutVisibilityArgs)
            End If
        End Set
    End Property

    Public Property ReinforcementGridVisibility As Boolean Implements IHDB2DGraphicController.ReinforcementGridVisibility
        Get
            Return m_reinforcementGridVisibility
        End Get
        Set(ByVal value As Boolean)
            If m_reinforcementGridVisibility <> value Then
                m_reinforcementGridVisibility = value
                firePropertyChangedEvent(m_reinforcementGridVisibilityArgs)
            End If
        End Set
    End Property

    Public Property PerimeterVisibility As Boolean Implements IHDB2DGraphicController.PerimeterVisibility
        Get
            Return m_perimeterVisibility
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change updates the field and notifies listeners.
            If m_perimeterVisibility <> value Then
                m_perimeterVisibility = value
                firePropertyChangedEvent(m_perimeterVisibilityArgs)
            End If
        End Set
    End Property

    Public Property PlanLayingAreasVisibility As Boolean Implements IHDB2DGraphicController.PlanLayingAreasVisibility
        Get
            Return m_planLayingAreasVisibility
        End Get
        Set(ByVal value As Boolean)
            ' Same rule for laying areas; setting True while the field is already True raises
            ' nothing.
            If m_planLayingAreasVisibility <> value Then
                m_planLayingAreasVisibility = value
                firePropertyChangedEvent(m_planLayingAreasVisibilityArgs)
            End If
        End Set
    End Property

#End Region


End Class
