' Ties the editing model, the structure data tree and the views together. Selection events from
' the structure data put a clone of the selected position into Model, and Model's property changes
' are passed on to attached views through PropertyChanged. Before the selection moves, the edited
' Model is compared with a buffered copy; if they differ, PositionChangeDialogRequested is raised
' and the subscriber's answer sets Handled on the selection event.
' OnApplicationServiceLoadFinished takes the services and subscribes to the data events, so it has
' to run before Clear or position selection uses the design code service. IsDataWritingBack is
' True while the controller itself pushes data into Model or runs the calculation.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports ASFrame.Extensions
Imports Common = SellaVia.Common
Imports Data = SellaVia.Data
Imports Services = SellaVia.Services
Imports UserInfo = SellaVia.UserInfo

<Contracts.Service()>
Public Class ViewController : Implements Contracts.IViewController, Contracts.IDataElementService, Services.IDataElementService, ISerializable

    ''' <summary>
    ''' Starts with a position named "1", as Clear does. Its design code is filled in later by
    ''' OnApplicationServiceLoadFinished, once that service exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim pModel As New HDBPosition()
        pModel.Text = "1"
        Model = pModel
        ' This HdbData is the tree exposed as Root. Its events are subscribed only in
        ' OnApplicationServiceLoadFinished.
        m_dataControler = New HdbData()
    End Sub

    ''' <summary>
    ''' 持有所有绑定的视图列表
    ''' </summary>
    Public ReadOnly Property AttachViews As List(Of Common.IView)
        Get
            Return m_AttachViews
        End Get
    End Property

    Public ReadOnly Property Name As String Implements Common.IController.Name
        <DebuggerStepThrough()>
        Get
            Return Me.GetType().Name
        End Get
    End Property

    Public Property WorkPlace As String Implements Common.IWorkPlace.WorkPlace
        <DebuggerStepThrough()>
        Get
            Return m_workPlace
        End Get
        Set(ByVal value As String)
            m_workPlace = value
            ' The event fires on every assignment, even when the value has not changed.
            fireWorkPlaceChanged()
        End Set
    End Property

    Public Property Enabled As Boolean Implements Common.IController.Enabled
        <DebuggerStepThrough()>
        Get
            Return m_enabled
        End Get
        Set(ByVal value As Boolean)
            m_enabled = value
        End Set
    End Property

    Public Property Model As Common.IModel Implements Common.IController.Model
        <DebuggerStepThrough()>
        Get
            Return m_model
        End Get
        Set(ByVal value As Common.IModel)
            ' Assigning the same reference again does nothing: no handler is rewired and no
            ' "IModel" notification is raised.
            If Not m_model Is value Then
                If Not m_model Is Nothing Then
                    ' Unhooking the old model keeps its later changes from still reaching the
                    ' views. Any model must implement INotifyPropertyChanged, or DirectCast
                    ' throws.
                    RemoveHandler DirectCast(m_model, INotifyPropertyChanged).PropertyChanged, AddressOf ModelPropertyChanged
                End If
                m_model = value
                If Not m_model Is Nothing Then
                    AddHandler DirectCast(m_model, INotifyPropertyChanged).PropertyChanged, AddressOf ModelPropertyChanged
                    ' Views are told to reload only when a non-null model arrives. Setting
                    ' Nothing, as Dispose does, raises no notification.
                    firePropertyChanged(Me, New PropertyChangedEventArgs("IModel"))
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property IsDataWritingBack As Boolean Implements Contracts.IViewController.IsDataWritingBack
        <DebuggerStepThrough()>
        Get
            Return m_isDataWritingBack
        End Get
    End Property

    ''' <summary>Nothing in the program copies position data through the controller yet, so this stays False.</summary>
    Public ReadOnly Property IsDataCopying As Boolean Implements Contracts.IViewController.IsDataCopying
        Get
            Return m_isDataCopying
        End Get
    End Property

    ''' <summary>
    ''' 元素树根节点，数据结构树
    ''' </summary>
    Private m_isDataCopying As Boolean

    Public ReadOnly Property Root As Data.StructureData Implements Contracts.IDataElementService.Root, Services.IDataElementService.Root
        Get
            Return m_dataControler
        End Get
    End Property

#Region "IDisposable"
    ''' <summary>
    ''' 清理
    ''' </summary>
    ''' <param name="disposing">不需要托管调用，也不需要非托管调用</param>
    ''' <remarks>controller持有model，还持有view(可能会非托管的)，所以需要清理。</remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeated calls do nothing after the first, because disposedValue is set at the end.
        If Not disposedValue Then
            If disposing Then

                '清理所有持有的对象
                Model = Nothing

                '反订阅事件
                If (Not m_calculationService Is Nothing) AndAlso (Not System.Reflection.Assembly.GetEntryAssembly Is Nothing) Then
                    ' The guard matches the one used when subscribing, so the handler is removed
                    ' under the same condition under which it was added.
                    RemoveHandler m_calculationService.Calculated, AddressOf CalculationService_Calculated
                    m_calculationService = Nothing
                End If
            End If
        End If
        disposedValue = True
    End Sub

    ''' <summary>
    ''' Clean up and closing operations
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        ' The controller cannot be serialized: any serializer that reaches this member gets an
        ' InvalidOperationException.
        Throw New InvalidOperationException()
    End Sub

    ''' <summary>
    ''' 初始化服务，主要获得服务。采取的方法是，由ApplicationServiceImp通知调用OnApplicationServiceLoadFinished
    ''' </summary>
    ''' <param name="sender">持有全局对象服务体</param>
    Private Sub OnApplicationServiceLoadFinished(sender As Contracts.IApplicationService) Implements Contracts.IService.OnApplicationServiceLoadFinished
        '获取计算服务
        m_calculationService = sender.GetService(Of Contracts.ICalculationService)()
        m_designCodeService = sender.GetService(Of Contracts.IDesignCodeService)()
        m_IPlusService = sender.GetService(Of Contracts.IPlusService)()

        ' The first position was made before the design code service was at hand: it gets the
        ' code chosen now and its default concrete, as Clear gives them to a new position.
        Dim dc As DesignCode = DirectCast(m_designCodeService, Common.IDesignCodeService).Code
        If TypeOf Model Is HDBPosition AndAlso dc IsNot Nothing Then
            DirectCast(Model, HDBPosition).Common.DesignCode = dc.ID
            If dc.DefaultConcrete IsNot Nothing Then DirectCast(Model, HDBPosition).Geometry.Slab.Concrete = dc.DefaultConcrete.Name
        End If

        '设备数据控制器，以及订阅事件
        m_dataControler.Changed = False
        AddHandler m_dataControler.SelectedElementChanging, AddressOf DataSelectedElementChanging
        AddHandler m_dataControler.SelectedElementChanged, AddressOf DataSelectedElementChanged
        AddHandler m_dataControler.SelectedElementTypeChanged, AddressOf OnDataSelectedElementTypeChanged

        If (Not m_calculationService Is Nothing) AndAlso (Not System.Reflection.Assembly.GetEntryAssembly Is Nothing) Then
            AddHandler m_calculationService.Calculated, AddressOf CalculationService_Calculated
        End If
    End Sub

    ''' <summary>
    ''' 刷新当前所绑定模型的所有属性事件，以便更新视图和数据。
    ''' </summary>
    Public Sub Refresh() Implements Contracts.IViewController.Refresh
        ' While "IModel" is broadcast, IsDataWritingBack reads True, so listeners can tell this
        ' reload from a user edit.
        m_isDataWritingBack = True

        '刷新所有属性事件，以便更新视图和数据。
        firePropertyChanged(Me, New PropertyChangedEventArgs("IModel"))
        m_isDataWritingBack = False
        firePropertyChanged(Me, New PropertyChangedEventArgs("IsDataWritingBack"))

        ' The template for new positions is seeded only once, from a clone of the current Model.
        ' Later calls leave an existing template in place.
        If Data.StructureComponent.SpecificationForNewPosition Is Nothing Then
            Data.StructureComponent.SpecificationForNewPosition = DirectCast(DirectCast(Model, Data.DataElement).Clone, Data.StructurePosition)
        End If

    End Sub

    ''' <summary>
    ''' The view receives the controller's property changes until it is detached; a view attached
    ''' twice is held once. Views are told apart by reference: a view that is a DependencyObject
    ''' (the validation service) cannot be compared by Equals under Mono.
    ''' </summary>
    Public Sub Attach(ByVal view As Common.IView) Implements Common.IController.Attach
        If m_AttachViews.Exists(Function(v) v Is view) Then Return
        ' Each attached view receives every PropertyChanged the controller raises, including the
        ' model changes forwarded by ModelPropertyChanged.
        AddHandler PropertyChanged, AddressOf view.ModelPropertyChanged
        m_AttachViews.Add(view)
    End Sub

    Public Sub Detach(ByVal view As Common.IView) Implements Common.IController.Detach
        If m_AttachViews.Exists(Function(v) v Is view) Then
            RemoveHandler PropertyChanged, AddressOf view.ModelPropertyChanged
            m_AttachViews.RemoveAll(Function(v) v Is view)
        Else
            ' Removing a handler that was never added is a no-op in VB, so detaching a view that
            ' is not attached does nothing.
            RemoveHandler PropertyChanged, AddressOf view.ModelPropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' 启动计算
    ''' </summary>
    Public Sub StartCalculation() Implements Contracts.IViewController.StartCalculation
        ' Runs the calculation only when the controller is enabled, a calculation service exists,
        ' and the last Add did not ask to skip calculation. IsDataWritingBack is True while the
        ' service runs.
        If m_enabled AndAlso m_doCalculate AndAlso Not m_calculationService Is Nothing Then
            m_isDataWritingBack = True
            m_calculationService.Start()
            m_isDataWritingBack = False
        End If
        ' The flag is reset on every call, so Add(..., doCalculate:=False) suppresses only the
        ' next StartCalculation and no later one.
        m_doCalculate = True
    End Sub

    ''' <summary>
    ''' 设置模型
    ''' </summary>
    ''' <param name="model">模型</param>
    ''' <param name="setWritingBack">标记写回</param>
    Public Sub SetModel(ByVal model As Common.IModel, ByVal setWritingBack As Boolean) Implements Contracts.IViewController.SetModel
        ' With setWritingBack, the "IModel" notification raised by the Model setter is seen with
        ' IsDataWritingBack True.
        If setWritingBack Then
            m_isDataWritingBack = True
            Me.Model = model
            m_isDataWritingBack = False
        Else
            Me.Model = model
        End If
    End Sub

    ''' <summary>
    ''' 清除
    ''' </summary>
    Public Sub Clear() Implements Contracts.IViewController.Clear

        '创建一个修正过的新位置
        Dim pNewPostion As New HDBPosition
        pNewPostion.Text = "1"

        '将设计规范的ID号保存到新位置的规范号中

        m_dataControler.Changed = False

        '清除其他所有值
        Dim dc As DesignCode = DirectCast(m_designCodeService, Common.IDesignCodeService).Code
        ' The fresh position takes the currently chosen design code and its default concrete, like
        ' the first position does in OnApplicationServiceLoadFinished.
        pNewPostion.Common.DesignCode = dc.ID

        If dc.DefaultConcrete IsNot Nothing Then
            pNewPostion.Geometry.Slab.Concrete = dc.DefaultConcrete.Name
        End If

        m_isDataWritingBack = True
        Model = pNewPostion
        m_isDataWritingBack = False
        ' This notification ignores Enabled and is named after the runtime class, for example
        ' "ViewController.Clear".
        firePropertyChanged("Clear")
    End Sub

    ''' <summary>
    ''' 当数据选中元素改变时被调用,通过比较使用数据元素的位置名字改变视图上的位置名
    ''' </summary>
    ''' <param name="sender">事件的引发者</param>
    ''' <param name="e">事件参数</param>
    ''' <remarks>因为所选的位置已保存在数据结构之内，所以位置信息 可以这里进行更新。</remarks>
    Public Sub DataSelectedElementChanged(ByVal sender As Object, ByVal e As EventArgs)
        '屏蔽计算服务
        m_isDataWritingBack = True

        Dim pData As Data.StructureData = TryCast(sender, Data.StructureData)
        If Not pData Is Nothing Then
            If TypeOf pData.SelectedElement Is Data.StructureComponent Then
                '构件，更新
                firePropertyChanged(Me, New PropertyChangedEventArgs("StructureComponent"))
                '添加代码保存构件更新之前的位置
                m_orginalPositionBuffer = Nothing
            ElseIf TypeOf pData.SelectedElement Is HDBPosition Then
                ' Model gets a Clone of the selected position, and the buffer gets a further
                ' Clone of that once it is calculated (the calculation writes its rails and load
                ' increase into it). The buffer is what DataSelectedElementChanging compares Model
                ' against before the selection moves.
                Dim pNewPosition As HDBPosition = DirectCast(pData.SelectedElement.Clone, HDBPosition)
                '将设计规范ID赋值到所选element，以保存设计规范号
                DirectCast(m_designCodeService, Common.IDesignCodeService).SetCodeAsString(pNewPosition.Common.DesignCode)

                Model = pNewPosition
                ' A position that is still being created is not calculated here.
                If Not pData.IsCreatingNewPosition Then
                    StartCalculation()
                End If
                m_orginalPositionBuffer = DirectCast(DirectCast(pNewPosition, Data.DataElement).Clone, HDBPosition)  '修改前的位置到原始buffer
            End If
        End If

        '取消前面的屏蔽
        m_isDataWritingBack = False
    End Sub


    ''' <summary>
    ''' 选中位置改变之前，检查视图上位置是否有修改，如果有修改，则今天检查
    ''' </summary>
    Public Sub DataSelectedElementChanging(sender As Object, e As EventArgs)
        Dim currentVauleEventArgs As Data.HandledEventArgs = TryCast(e, Data.HandledEventArgs)
        If Not currentVauleEventArgs Is Nothing AndAlso Not Model Is Nothing Then

            ' A missing buffer counts as a match, so there is nothing to confirm when no baseline
            ' was recorded, for example after a component is selected.
            Dim pIsMatchedPosition As Boolean = m_orginalPositionBuffer Is Nothing OrElse m_orginalPositionBuffer.Equals(TryCast(Model, Contracts.IPosition))
            If Not pIsMatchedPosition Then

                '变更位置前，去除事件绑定
                RemoveHandler m_dataControler.SelectedElementChanging, AddressOf DataSelectedElementChanging
                ' Detaching both handlers means that any selection change made while the dialog is
                ' handled does not re-enter these handlers.
                RemoveHandler m_dataControler.SelectedElementChanged, AddressOf DataSelectedElementChanged

                pIsMatchedPosition = doPositionChange(m_orginalPositionBuffer, TryCast(Model, Contracts.IPosition))

                '变更位置后，绑定事件
                AddHandler m_dataControler.SelectedElementChanging, AddressOf DataSelectedElementChanging
                AddHandler m_dataControler.SelectedElementChanged, AddressOf DataSelectedElementChanged

            End If
            ' Handled becomes True only when the edited Model differs from the buffer and
            ' doPositionChange returns False. That happens when the subscriber answers NO, or when
            ' Model is not a position.
            currentVauleEventArgs.Handled = Not pIsMatchedPosition
        End If
    End Sub


    ''' <summary>
    ''' 添加元素到当前的数据结构中
    ''' </summary>
    ''' <param name="element"></param>
    ''' <remarks>目前使用这个方法，但是放在这里是否更好呢。</remarks>
    Public Sub Add(ByVal element As Data.StructureElement) Implements Contracts.IDataElementService.Add
        Add(element, True)
    End Sub

    Public Sub Add(ByVal element As Data.StructureElement, ByVal doSelect As Boolean) Implements Contracts.IDataElementService.Add
        ' The buffer takes whatever AddElement returns. An element that is not a position leaves
        ' it Nothing, which turns off the change check.
        m_orginalPositionBuffer = TryCast(Root.AddElement(element, doSelect), Contracts.IPosition)
    End Sub

    Public Sub Add(ByVal element As Data.StructureElement, ByVal doSelect As Boolean, ByVal doCalculate As Boolean) Implements Contracts.IDataElementService.Add
        ' Stored before adding, so the StartCalculation reached during this add skips the
        ' calculation and resets the flag.
        m_doCalculate = doCalculate
        Add(element, doSelect)
    End Sub

    ''' <summary>
    ''' 覆盖数据元素，即使用新元素替换旧元素。
    ''' </summary>
    ''' <param name="oldElement">完全匹配的元素，否则不能替换</param>
    ''' <param name="newElement"></param>
    Public Sub ReplaceDataElement(ByVal oldElement As Data.StructureElement, ByVal newElement As Data.StructureElement) Implements Contracts.IDataElementService.ReplaceDataElement
        ' Like Add, the returned element becomes the new comparison baseline, or Nothing if it is
        ' not a position.
        m_orginalPositionBuffer = TryCast(Root.ReplaceElement(oldElement, newElement, True), Contracts.IPosition)
    End Sub

    ''' <summary>
    ''' 包含元素，并不是所有的元素都能被包含，是有一定的限制的。
    ''' </summary>
    ''' <param name="element"></param>
    Public Function Contains(ByVal element As Data.DataElement) As Boolean Implements Contracts.IDataElementService.Contains
        Return Not GetCurrentComponentElement(element) Is Nothing
    End Function

    ''' <summary>
    ''' 获取现有包含的位置
    ''' </summary>
    ''' <param name="element"></param>
    ''' <returns>包含位置时，返回所匹配的位置，否则，无</returns>
    Public Function GetCurrentComponentElement(element As Data.DataElement) As Data.StructureElement Implements Contracts.IDataElementService.GetCurrentComponentElement
        ' Matching is done by Text within the current component only. A Nothing element gives
        ' Nothing, so Contains returns False.
        Return If(element Is Nothing, Nothing, Root.CurrentComponentContains(element.Text))
    End Function

    ''' <summary>
    ''' 复制数据元素
    ''' </summary>
    Public Sub CopyDataElement() Implements Contracts.IDataElementService.CopyDataElement

        ' This is the Model object itself, not a copy: the renaming below changes Model, and that
        ' same object is then added and selected.
        Dim pNewElement As Data.StructureElement = DirectCast(Model, Data.StructureElement)
        Dim pCurrentComponent As Data.StructureComponent = Root.CurrentComponent

        If Not pCurrentComponent Is Nothing Then
            ' Strips every "(digits)" group and trims the result, for example "Pos 3 (2)" becomes
            ' "Pos 3".
            Dim posText As String = Regex.Replace(pNewElement.Text, "(\((?<num>\d*)\))?", "").Trim
            Dim MaxNumber As Integer = GetMaxCopyNumber(posText)
            MaxNumber += 1
            ' GetMaxCopyNumber returns -1 when no position matches, giving 0 here, and then the
            ' text is left unchanged. If "Pos 3" and "Pos 3 (2)" exist, the maximum is 2 and the
            ' copy becomes "Pos 3 (3)".
            If MaxNumber > 0 Then
                DirectCast(Model, HDBPosition).Text = String.Format("{0} ({1})", posText, MaxNumber)
            End If
        End If
        Add(pNewElement)
    End Sub

    Private Function GetMaxCopyNumber(ByVal text As String) As Integer
        Dim pEscapedText As String = String.Empty
        ' Each character in m_RegExMetaChar gets a backslash, so a name such as "A.1" becomes
        ' "A\.1" and matches only literally.
        For Each ch As Char In text
            If m_RegExMetaChar.Contains(ch) Then
                pEscapedText &= "\"
            End If
            pEscapedText &= ch
        Next
        text = pEscapedText
        ' \A ties the name to the start of the position text, and \z ties the optional "(n)"
        ' and the trailing spaces to the very end of the position text.
        Dim pPattern As String = String.Format("\A{0} *(\((?<num>\d*)\))? *\z", text)
        ' The result is -1 when nothing matches, 0 when only the plain name or an empty "()"
        ' matches, and otherwise the largest number found. Digits too long for an Integer fail
        ' TryParse and count as 0.
        Dim pMaxNumer As Integer = -1
        Dim pMatch As Match
        Root.CurrentComponent.List.OfType(Of HDBPosition)().Where(
            Function(item As HDBPosition) As Boolean
                pMatch = Regex.Match(item.Text, pPattern)
                If pMatch.Success Then
                    pMaxNumer = Math.Max(pMaxNumer, 0)
                    Dim pNumber As Integer
                    If Integer.TryParse(pMatch.Groups("num").Value, pNumber) Then
                        pMaxNumer = Math.Max(pMaxNumer, pNumber)
                    End If
                End If
                Return pMatch.Success
            End Function).Count()
        Return pMaxNumer
    End Function

    ''' <summary>
    ''' 数据结构中所选元素类型改变时被隐发
    ''' </summary>
    Private Sub OnDataSelectedElementTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Any other selection, including Nothing, sets the work place to "Position".
        If TypeOf m_dataControler.SelectedElement Is Data.StructureProject Then
            WorkPlace = "Project"
        ElseIf TypeOf m_dataControler.SelectedElement Is Data.StructureComponent Then
            WorkPlace = "Component"
        Else
            WorkPlace = "Position"
        End If
    End Sub

    Private Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements Common.IController.ModelPropertyChanged
        ' Model changes are passed on with the model as sender, and only while Enabled is True.
        firePropertyChanged(sender, e)
    End Sub

    '触发一个属性改变事件
    Protected Sub firePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType.Name, propertyName)))
    End Sub

    '触发一个内部的属性改变
    Protected Sub firePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        If Me.Enabled Then
            RaiseEvent PropertyChanged(sender, e)
        End If
    End Sub

    '触发工作区域改变事件
    Protected Sub fireWorkPlaceChanged()
        RaiseEvent WorkPlaceChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 根据位置名字改变判断是否改变视图上的位置。因为视图的属性已修改完毕
    ''' </summary>
    ''' <param name="orginal">原始的位置。可以为空</param>
    ''' <param name="current">选择改变的位置。可以为空</param>
    Public Function doPositionChange(ByVal orginal As Contracts.IPosition, ByVal current As Contracts.IPosition) As Boolean
        '判断所选控件是否需要改变位置
        If Not current Is Nothing Then
            Dim e As Contracts.PositionChangeEventArgs = getPositionChangeResult(current.Name)
            ' With no current position the result is False, so the caller marks the event as
            ' handled without asking.
            Return e.Result <> Contracts.EPositionChangeEventResult.NO
        End If
        Return False
    End Function

    Private Function getPositionChangeResult(ByVal positionName As String) As Contracts.PositionChangeEventArgs
        Dim pArgs As New Contracts.PositionChangeEventArgs
        ' A fresh args object is handed to the subscribers, and whatever Result they set is
        ' returned. The position name is not placed in the args.
        RaiseEvent PositionChangeDialogRequested(Me, pArgs)
        Return pArgs
    End Function

    '有工作台目前是用户信息没有被创建，需要由计算服务来建立
    Private Sub CalculationService_Calculated(ByVal sender As Object, ByVal e As EventArgs)
        Dim po As Data.StructurePosition = Me.Model
        ' No user is attached while HdbData.StartProgramMode is set or when there is no model.
        If Not (po Is Nothing Or HdbData.StartProgramMode) Then
            ' Each finished calculation gives the position a new user object. Its plus-tools flag
            ' follows the plus service, when one exists.
            po.User = m_UserFactory.CreateNewUser
            If m_IPlusService IsNot Nothing Then
                po.User.HasPlusTools = m_IPlusService.Enabled
            End If
        End If
    End Sub

    Private m_model As Common.IModel = Nothing
    Private m_workPlace As String = String.Empty
    Private m_dataControler As Data.StructureData = Nothing
    Private m_enabled As Boolean = True '默认值
    Private m_isDataWritingBack As Boolean = False

    ''' <summary>默认true，但单独添加元素时，设置为False，这时仅调用计算服务，不能越过数据双向绑定计算。</summary>
    Private m_doCalculate As Boolean = True

    Private m_calculationService As Contracts.ICalculationService = Nothing
    Private m_designCodeService As Contracts.IDesignCodeService = Nothing
    Private m_IPlusService As Contracts.IPlusService = Nothing


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>实现工作台改变事件</summary>
    ''' <remarks>工作区域的改变不会触发这个事件</remarks>
    Public Event WorkPlaceChanged As Common.IWorkPlace.WorkPlaceChangedEventHandler Implements Common.IWorkPlace.WorkPlaceChanged
    Public Event PositionChangeDialogRequested As EventHandler(Of Contracts.PositionChangeEventArgs) Implements Contracts.IViewController.PositionChangeDialogRequested

    ''' <summary>
    ''' The list exists so duplicates are rejected and views are known for detaching. The events
    ''' themselves go through the PropertyChanged handlers.
    ''' </summary>
    Private m_AttachViews As New List(Of Common.IView)

    ''' <summary>
    ''' Provides the user object attached to the position after each calculation.
    ''' </summary>
    Private m_UserFactory As New UserInfo.UserFactory

    ''' <summary>
    ''' 修改前的位置
    ''' </summary>
    Private m_orginalPositionBuffer As Contracts.IPosition = Nothing

    ''' <summary>
    ''' 指正则表达式的元字符
    ''' </summary>
    Private m_RegExMetaChar As New List(Of Char) From {"["c, "]"c, "("c, ")"c, "{"c, "}"c, "|"c, "?"c, "+"c, "-"c, "*"c, "^"c, "$"c, "\"c, "."c}

    ''' <summary>
    ''' 用来检测过度调用 Dispose
    ''' </summary>
    Private disposedValue As Boolean = False ' 偵測多餘的呼叫
End Class
