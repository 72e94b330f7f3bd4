' Lets a 2D graphic view edit one linear dimension of the current position at a time, through a
' singleton guarded by a mutex. The constructor attaches the instance to the view controller, and
' that controller's 'IModel' notifications store the position. Init then picks the target object
' and property for an editor ID, reads the current value in the measurement controller's linear
' unit and formats it. SetValue parses the edited text and writes it back in that same unit.
' Caption, value, unit symbol, error flag and message are kept in fields that the view reads back
' through the getters.
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Public Class HDB2DEditController : Implements SellaVia.ViewGraphic.IEditController, SellaVia.Common.IView


#Region " Fields "

    ''' <summary>
    ''' Lazily created shared instance returned by GetInstance.
    ''' </summary>
    Private Shared locEditController As HDB2DEditController
    ''' <summary>
    ''' Serializes the check-and-create step in GetInstance across threads.
    ''' </summary>
    Private Shared locMutex As New System.Threading.Mutex

    Private _Caption As String = String.Empty
    Private _Value As String = String.Empty
    Private _HasError As Boolean = False
    Private _Message As String = String.Empty
    Private _UnitSymbol As String = String.Empty
    ''' <summary>
    ''' Source of the model; the constructor attaches this controller to it so that it receives
    ''' ModelPropertyChanged.
    ''' </summary>
    Private _ViewController As SOLRITO.Contracts.IViewController
    ''' <summary>
    ''' Current position, assigned only when the view controller reports 'IModel'; Init dereferences
    ''' it, so that notification must arrive before the first Init.
    ''' </summary>
    Private _locPosition As SOLRITO.Project.HDBPosition
    ''' <summary>
    ''' Supplies the number format string for each unit when Init renders a value.
    ''' </summary>
    Private _locAppMeasureUnit As AppMeasureUnit

    ''' <summary>
    ''' Target of the current edit, set by Init: the unit that values are expressed in, the property
    ''' to read and write, and the object that owns it. SetValue writes only while the property info
    ''' is not Nothing.
    ''' </summary>
    Private _CurrentUnit As SellaVia.Measurement.MeasurementUnit
    Private _CurrentMeasurementUnitPropertyInfo As System.Reflection.PropertyInfo = Nothing
    Private _CurrentUnitObject As Object = Nothing

#End Region

#Region "Singleton"

    Friend Shared Function GetInstance() As HDB2DEditController

        ' Blocks until the mutex is free; the Finally releases it even if construction throws, so
        ' later callers are not left waiting.
        locMutex.WaitOne()

        Try
            If locEditController Is Nothing Then
                locEditController = New HDB2DEditController
            End If
        Finally
            locMutex.ReleaseMutex()
        End Try

        Return locEditController
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        ' Resolves the view controller and registers this instance as a view, then resolves the
        ' measurement unit service from the same container.
        _ViewController = ApplicationServices.GetInstance().GetService(GetType(SOLRITO.Contracts.IViewController))
        _ViewController.Attach(Me)
        _locAppMeasureUnit = ASFrame.Extensions.ServiceContainerExtensions.GetService(Of AppMeasureUnit)(ApplicationServices.GetInstance())
    End Sub


#End Region

#Region "Methods"
    Public Function GetCaption() As String Implements SellaVia.ViewGraphic.IEditController.GetCaption
        Return _Caption
    End Function

    Public Function GetValue() As String Implements SellaVia.ViewGraphic.IEditController.GetValue
        Return _Value
    End Function

    Public ReadOnly Property HasError As Boolean Implements SellaVia.ViewGraphic.IEditController.HasError
        Get
            Return _HasError
        End Get
    End Property

    Public ReadOnly Property Message As String Implements SellaVia.ViewGraphic.IEditController.Message
        Get
            Return _Message
        End Get
    End Property

    Public Function SetValue(ByVal value As String) As Boolean Implements SellaVia.ViewGraphic.IEditController.SetValue
        Dim sValue As Double
        ' TryParse uses the current culture; on failure nothing is written and the error state is
        ' set instead.
        If (Double.TryParse(value, sValue)) Then
            If _CurrentMeasurementUnitPropertyInfo IsNot Nothing Then
                ' A measurement-property target is written through its unit-indexed Value; any
                ' other property is set by reflection with the unit passed as the index argument,
                ' matching how Init reads it.
                If GetType(IMeasurementProperty(Of SellaVia.Measurement.Linear)).IsAssignableFrom(_CurrentMeasurementUnitPropertyInfo.PropertyType) Then
                    Dim prop As IMeasurementProperty(Of SellaVia.Measurement.Linear) = CType(_CurrentMeasurementUnitPropertyInfo.GetValue(_CurrentUnitObject, Nothing), IMeasurementProperty(Of SellaVia.Measurement.Linear))
                    prop.Value(_CurrentUnit) = sValue
                Else
                    Dim args As Object() = {_CurrentUnit}
                    _CurrentMeasurementUnitPropertyInfo.SetValue(_CurrentUnitObject, sValue, args)
                End If
            End If
            _Message = String.Empty
            _HasError = False
            ' Clearing the property info means a second SetValue without a new Init only resets
            ' the error state and returns True, writing nothing.
            _CurrentMeasurementUnitPropertyInfo = Nothing

            Return True
        Else
            ' A parse failure keeps the current target, so a corrected text can be submitted again
            ' without calling Init.
            _Message = "Falsches Zahlenformat"
            _HasError = True

            Return False
        End If
    End Function

    Public Function GetUnitSymbol() As String Implements SellaVia.ViewGraphic.IEditController.GetUnitSymbol
        Return _UnitSymbol
    End Function

    Public Sub Init(ID As String, Tag As Object) Implements SellaVia.ViewGraphic.IEditController.Init

        ' Each Init starts from the measurement controller's current linear unit and clears the
        ' previous target, so an ID not matched below leaves the value empty and no property to
        ' write.
        _CurrentUnit = HDB2DMeasurementController.GetInstance().LinearUnit
        _CurrentUnitObject = Nothing
        _CurrentMeasurementUnitPropertyInfo = Nothing
        _Value = String.Empty
        _UnitSymbol = _CurrentUnit.Symbol

        ' Maps the editor ID to the owning object and a property name; GetProperty returns Nothing
        ' when the name is absent, which again leaves nothing to edit.
        Select Case ID
            Case "b"
                _Caption = "b ="
                _CurrentUnitObject = _locPosition.Geometry.Column
                ' For unit case CRF4 the a and b properties are swapped: for example, ID 'b' edits
                ' the column's 'a' property and ID 'a' edits 'b'.
                If _locPosition.Common.UnitCase = EUnitCase.CRF4 Then
                    _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("a")
                Else
                    _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("b")
                End If
            Case "a"
                _Caption = "a ="
                _CurrentUnitObject = _locPosition.Geometry.Column
                If _locPosition.Common.UnitCase = EUnitCase.CRF4 Then
                    _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("b")
                Else
                    _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("a")
                End If
            Case "c"
                _Caption = "c ="
                _CurrentUnitObject = _locPosition.Geometry.Column
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("c")
            Case "e"
                _Caption = "e ="
                _CurrentUnitObject = _locPosition.Geometry.Column
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("e")
            Case "d"
                _Caption = "d ="
                _CurrentUnitObject = _locPosition.Geometry.Column
                ' ID 'd' reads and writes the column's 'a' property.
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("a")
            Case "dmX"
                _Caption = "dm ="
                ' Here the slab is read through the IBasePosition view of the position, while Lx
                ' and Ly below use the position's own Geometry.
                _CurrentUnitObject = CType(_locPosition, IBasePosition).Geometry.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("dm")
            Case "dmY"
                _Caption = "dmY ="
                _CurrentUnitObject = CType(_locPosition, IBasePosition).Geometry.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("DmY")
            Case "T"
                _Caption = "t ="
                _CurrentUnitObject = _locPosition.GeometryS.Support
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("T")
            Case "beff"
                _Caption = "Beff ="
                _CurrentUnitObject = _locPosition.GeometryS.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("Beff")
            Case "h"
                _Caption = "h ="
                _CurrentUnitObject = CType(_locPosition, IBasePosition).Geometry.Slab
                ' The slab property is 'h' or 'H' depending on which slab interface the object
                ' implements; if it implements neither, no property is set.
                If GetType(ISlab).IsAssignableFrom(_CurrentUnitObject.GetType) Then
                    _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("h")
                ElseIf GetType(Contracts.HDBS.ISlab).IsAssignableFrom(_CurrentUnitObject.GetType) Then
                    _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("H")
                End If
            Case "co"
                _Caption = "co ="
                _CurrentUnitObject = CType(_locPosition, IBasePosition).Geometry.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("Co")
            Case "cu"
                _Caption = "cu ="
                _CurrentUnitObject = CType(_locPosition, IBasePosition).Geometry.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("Cu")
            Case "Lx"
                _Caption = "Lx ="
                _CurrentUnitObject = _locPosition.Geometry.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("SingleFoundationLX")
            Case "Ly"
                _Caption = "Ly ="
                _CurrentUnitObject = _locPosition.Geometry.Slab
                _CurrentMeasurementUnitPropertyInfo = _CurrentUnitObject.GetType().GetProperty("SingleFoundationLY")

        End Select

        ' Reads the current value the same two ways that SetValue writes it and formats it with
        ' the unit's format string; CDbl converts the reflected value, so that property must
        ' return something numeric.
        If _CurrentMeasurementUnitPropertyInfo IsNot Nothing Then
            If GetType(IMeasurementProperty(Of SellaVia.Measurement.Linear)).IsAssignableFrom(_CurrentMeasurementUnitPropertyInfo.PropertyType) Then
                Dim format As String = _locAppMeasureUnit.Format(_CurrentUnit)
                Dim prop As IMeasurementProperty(Of SellaVia.Measurement.Linear) = CType(_CurrentMeasurementUnitPropertyInfo.GetValue(_CurrentUnitObject, Nothing), IMeasurementProperty(Of SellaVia.Measurement.Linear))
                _Value = prop.Value(_CurrentUnit).ToString(format)
                _UnitSymbol = _CurrentUnit.Symbol
            Else
                Dim args As Object() = {_CurrentUnit}
                Dim format As String = _locAppMeasureUnit.Format(_CurrentUnit)
                _Value = CDbl(_CurrentMeasurementUnitPropertyInfo.GetValue(_CurrentUnitObject, args)).ToString(format)
                _UnitSymbol = _CurrentUnit.Symbol
            End If
        End If

    End Sub

    Public Sub ModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements SellaVia.Common.IView.ModelPropertyChanged
        Select Case e.PropertyName
            ' Only the 'IModel' change is handled; CType requires the model to be an HDBPosition
            ' and throws for any other type.
            Case "IModel"
                _locPosition = CType(_ViewController.Model, HDBPosition)
        End Select
    End Sub


#End Region

End Class
