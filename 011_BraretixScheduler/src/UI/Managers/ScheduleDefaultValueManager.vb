' Keeps a Schedule's type and default value in step with the type and value combo boxes of every
' registered ScheduleDefaultValueAgent. The application's "SelectedDataObject" notification
' supplies the Schedule, and setting it moves the subscription to that schedule's PropertyChanged
' and calls LoadTypeData to rebuild each agent's controls. Edits come back through
' ComboBoxTypeSelectedIndexChanged and through the agents' ValueManager events, are written into
' the Schedule, and are copied to every other agent. The Manual flag is set for the length of each
' of these updates, so the combo and schedule events they cause return early instead of feeding
' back in a loop.
#Region "Imports"

Imports System.ComponentModel
Imports RALNEZO.Shared.v1

Imports Braretix.Scheduler.Model.App.Object
Imports Braretix.Scheduler.Model.Attributes
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events

Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Forms
Imports Braretix.Scheduler.UI.Items


#End Region


Namespace UI.Managers
    Public Class ScheduleDefaultValueManager
        Implements IDisposable
        Implements IControlManager


#Region "Properties"
        Protected Property Logger As NLog.Logger
        ''' <summary>
        ''' Filled only through AddNewAgent, which also subscribes to each agent's events; Dispose
        ''' detaches and disposes each agent and then empties the list.
        ''' </summary>
        Private m_ScheduleDefaultValuAgents As List(Of ScheduleDefaultValueAgent)

        Private m_Disposed As Boolean
        Private m_Manual As Boolean

        Private m_Application As SchedulerApplication
        Private m_Schedule As Schedule
        Private m_Focused As Boolean

        Private m_Linker As LinkerCollection
        Private m_DataInPage As DataInPage

        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)

        Public Property DataInPage As DataInPage Implements IControlManager.DataInPage
            Get
                Return Me.m_DataInPage
            End Get
            Set(value As DataInPage)
                Me.m_DataInPage = value
            End Set
        End Property

        ''' <summary>
        ''' Created lazily against the current Application on first read.
        ''' </summary>
        Public ReadOnly Property Linkers As LinkerCollection
            Get
                If (Me.m_Linker Is Nothing) Then
                    Me.m_Linker = New LinkerCollection(Me.Application)
                End If
                Return Me.m_Linker
            End Get
        End Property

        Public ReadOnly Property ScheduleDefaultValuAgents As List(Of ScheduleDefaultValueAgent)
            Get
                Return Me.m_ScheduleDefaultValuAgents
            End Get
        End Property

        Public Property Focused As Boolean Implements IControlManager.Focused
            Get
                Return Me.m_Focused
            End Get
            Set(value As Boolean)
                OnPropertyChanging(Me.m_Focused, value, NameOf(Focused))
            End Set
        End Property

        Public Property Application As SchedulerApplication
            Get
                Return Me.m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                OnPropertyChanging(Me.m_Application, value, NameOf(Application))
            End Set
        End Property

        Public Overloads Property Disposed As Boolean
            Get
                Return Me.m_Disposed
            End Get
            Set(value As Boolean)
                OnPropertyChanging(Me.m_Disposed, value, NameOf(Disposed))
            End Set
        End Property

        Public Overloads Property Manual As Boolean
            Get
                Return Me.m_Manual
            End Get
            Set(value As Boolean)
                OnPropertyChanging(Me.m_Manual, value, NameOf(Manual))
            End Set
        End Property

        Public Property Schedule As Schedule
            Get
                Return Me.m_Schedule
            End Get
            Set(value As Schedule)
                OnPropertyChanging(Me.m_Schedule, value, NameOf(Schedule))
            End Set
        End Property

#End Region


#Region "Constructors"
        ''' <summary>
        ''' Manual is held True while Application is set and the application's handler is attached,
        ''' so nothing that fires during construction reacts as if a user had made an edit.
        ''' </summary>
        Public Sub New(owner As ScheduleManager)

            Me.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.UI)
            Me.m_ScheduleDefaultValuAgents = New List(Of ScheduleDefaultValueAgent)
            Me.m_Disposed = False
            Me.m_Manual = False
            Me.m_Schedule = Nothing

            Manual = True
            Application = owner.Application
            AddHandlers()
            Manual = False
        End Sub

#End Region


#Region "Handlers and Events"

        Private Sub AddHandlers()
            AddHandler Me.m_Application.PropertyChanged, New SchedulerApplication.PropertyChangedEventHandler(AddressOf ApplicationPropertyChanged)
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler Me.m_Application.PropertyChanged, New SchedulerApplication.PropertyChangedEventHandler(AddressOf ApplicationPropertyChanged)
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' Returns without doing anything when there is no Schedule or the Schedule has no Type.
        ''' Otherwise it keeps Manual set while it rewrites the combos, so the SelectedIndexChanged
        ''' and DefaultValue events this causes are ignored by the other handlers.
        ''' </summary>
        Private Sub LoadTypeData()
            If Me.Schedule Is Nothing OrElse Me.Schedule.Type Is Nothing Then Return
            Manual = True

            Dim scheduleTypeUI As ScheduleType = Tool.Convert.GetScheduleTypeByType(Me.Schedule.Type)

            ' TypeValue may stay Null or must equal the type derived from Schedule.Type; any other
            ' stored value is replaced by the derived one.
            If Me.Schedule.TypeValue <> scheduleTypeUI AndAlso Me.Schedule.TypeValue <> ScheduleType.Null Then
                Me.Schedule.TypeValue = scheduleTypeUI
            End If

            ' Each type combo is rebuilt with exactly two choices, Null at numeric value 0 and the
            ' derived type at its own value, so the user can only switch between "no default" and
            ' the schedule's real type.
            For Each agent As ScheduleDefaultValueAgent In ScheduleDefaultValuAgents
                agent.ScheduleDefaultValue.ComboBoxType.Items.Clear()
                agent.ScheduleDefaultValue.ComboBoxType.Items.Add(New EnumEditorItem(0, ScheduleType.Null.ToString, 0, ScheduleType.Null.ToString))
                agent.ScheduleDefaultValue.ComboBoxType.Items.Add(New EnumEditorItem(scheduleTypeUI, scheduleTypeUI.ToString, scheduleTypeUI, Tool.[Enum].GetEnumDisplayName(scheduleTypeUI)))
                Tool.[Enum].SetDefaultItemByNumericValue(agent.ScheduleDefaultValue.ComboBoxType, Me.Schedule.TypeValue)
                agent.ScheduleDefaultValue.ComboBoxValue.Enabled = Me.Schedule.TypeValue <> ScheduleType.Null
                VerifyDefaultItem(agent.ScheduleDefaultValue.ComboBoxValue, Me.Schedule.DefaultValue)
                agent.ScheduleDefaultValue.CheckBox1.Checked = (Me.Schedule.TypeValue = ScheduleType.Null)
            Next

            ' With a Null type the default value is left untouched and "" is reported; otherwise
            ' the stored value is converted through its string form to Schedule.Type and written
            ' back before the change is announced.
            Dim finalvalue As Object = ""
            If Me.Schedule.TypeValue <> ScheduleType.Null Then
                finalvalue = Tool.Convert.ToValue(CStr(Me.Schedule.DefaultValue), Me.Schedule.Type)
                Me.Schedule.DefaultValue = finalvalue
            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, finalvalue, finalvalue, "DefaultValueChanged"))

            Manual = False
        End Sub

        ''' <summary>
        ''' Makes sure the value combo holds a current item and records it in Tag. It reuses the Tag
        ''' when its runtime type name matches Schedule.Type.Name, otherwise it takes the first
        ''' entry, and only for an empty combo does it build an item from value.
        ''' </summary>
        Private Sub VerifyDefaultItem(combo As ComboBox, value As Object)
            Dim item As EnumEditorItem = Nothing
            If combo.Tag IsNot Nothing AndAlso Me.Schedule.Type.Name.Equals(combo.Tag.GetType.Name) Then
                item = DirectCast(combo.Tag, EnumEditorItem)
            End If

            If item Is Nothing Then
                If combo.Items.Count > 0 Then
                    item = DirectCast(combo.Items(0), EnumEditorItem)
                Else
                    ' A Nothing or empty value is caught by the IsNullOrEmpty test before
                    ' value.GetType is reached. A value whose type name differs from
                    ' Schedule.Type.Name, for example a String held for an Int32 schedule, is
                    ' replaced by the type's default.
                    If String.IsNullOrEmpty(CStr(value)) OrElse Me.Schedule.Type Is Nothing OrElse
                       Not Me.Schedule.Type.Name.Equals(value.GetType.Name) Then
                        value = Tool.Convert.GetDefaultValueByType(Me.Schedule.TypeCode, Me.Schedule.Type)
                    End If

                    item = New EnumEditorItem(0, value.ToString, value.ToString)
                End If
            End If

            ' Layout of the parent is suspended while the item is added so that the container does
            ' not re-layout for each change.
            Win.Controls.LayoutLogic.SuspendLayout(combo.Parent)

            If Not combo.Items.Contains(item) Then
                combo.Items.Add(item)
            End If

            combo.Tag = item
            Win.Controls.LayoutLogic.ResumeLayout(combo.Parent)
        End Sub


        ''' <summary>
        ''' On the first explicit call, detaches from the application, from each agent and from the
        ''' current Schedule, disposes the agents and empties the list; Disposed is set on every
        ''' call.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)

            If Not Me.Disposed Then
                If (disposing) Then
                    RemoveHandlers()

                    For Each agent As ScheduleDefaultValueAgent In Me.ScheduleDefaultValuAgents
                        RemoveHandler agent.ValueManager.PropertyChanged, AddressOf ScheduleDefaultValueChanged
                        RemoveHandler agent.ScheduleDefaultValue.ComboBoxType.SelectedIndexChanged, AddressOf ComboBoxTypeSelectedIndexChanged
                        Tool.RunTime.Dispose(agent)
                    Next

                    If Me.Schedule IsNot Nothing Then
                        RemoveHandler Me.Schedule.PropertyChanged, AddressOf ScheduleDefaultValueChanged
                    End If

                    Me.ScheduleDefaultValuAgents.Clear()
                End If
            End If

            Me.Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Sub Initialize()

        End Sub

        Private Sub InitializeLinkers()
            Tool.Generic.InitializeLinkers(Me, GetType(Schedule), NameOf(Schedule), Me.Linkers, String.Empty)
        End Sub

        ''' <summary>
        ''' Fixed answers for IControlManager: owns no control, reports no error and has no
        ''' selection.
        ''' </summary>
        Public Function IsControlOwner(ctrl As Control) As Boolean Implements IControlManager.IsControlOwner
            Return False
        End Function

        ''' <summary>
        ''' Ignored while Manual is set, which covers the SelectedIndexChanged events raised when
        ''' LoadTypeData or this handler re-selects items itself.
        ''' </summary>
        Private Sub ComboBoxTypeSelectedIndexChanged(sender As Object, e As EventArgs)
            If Me.Manual Then Return
            Dim combo As ComboBox = TryCast(sender, ComboBox)
            If (Me.Schedule IsNot Nothing AndAlso combo IsNot Nothing AndAlso combo.SelectedItem IsNot Nothing) Then
                Manual = True
                ' The selected item's Index is the numeric ScheduleType, so picking the 0 entry
                ' built by LoadTypeData sets the type to Null.
                Me.Schedule.TypeValue = CType(DirectCast(combo.SelectedItem, EnumEditorItem).Index, ScheduleType)
                For Each agent As ScheduleDefaultValueAgent In Me.ScheduleDefaultValuAgents
                    Tool.[Enum].SetDefaultItemByNumericValue(agent.ScheduleDefaultValue.ComboBoxType, Me.Schedule.TypeValue)
                    ' The value selection is cleared before VerifyDefaultItem restores a valid
                    ' item, and the value combo stays disabled while the type is Null.
                    Tool.[Enum].SetDefaultItemByName(agent.ScheduleDefaultValue.ComboBoxValue, "")
                    VerifyDefaultItem(agent.ScheduleDefaultValue.ComboBoxValue, Me.Schedule.DefaultValue)
                    agent.ScheduleDefaultValue.ComboBoxValue.Enabled = Me.Schedule.TypeValue <> ScheduleType.Null
                    Application.DoEvents()
                Next

                Manual = False
            End If
        End Sub

        Public Function GetItemsStatus() As ItemStats Implements IControlManager.GetItemsStatus
            Return ItemStats.NoError
        End Function


        ''' <summary>
        ''' "SelectedDataObject" only switches the Schedule, because the Schedule setter already
        ''' reloads the controls; any of the other listed names reloads them for the current
        ''' Schedule.
        ''' </summary>
        Private Sub ApplicationPropertyChanged(sender As Object, e As PropertyChangedArgs)
            Select Case e.PropertyName
                Case "SelectedDataObject"
                    If TypeOf e.NewPropertyValue Is Schedule Then
                        Me.Schedule = CType(e.NewPropertyValue, Schedule)
                    End If
                    Exit Sub
                Case "EventAgentKey", "ModifyEnum", "Type", "ControlType"
                    UpdateDefaultValue()
            End Select
        End Sub

        ''' <summary>
        ''' Shared by the current Schedule and every agent's ValueManager. "DefaultValue" pushes the
        ''' schedule's value out to the combos, "DefaultValueChanged" writes an agent's value into
        ''' the schedule and forwards the event, and "NewNumericValue" adds a typed number to the
        ''' other agents' combos.
        ''' </summary>
        Private Sub ScheduleDefaultValueChanged(sender As Object, e As PropertyChangedArgs)
            Select Case e.PropertyName
                Case "DefaultValue"
                    ScheduleDefaultValueChanged(e)
                    Exit Sub
                Case "DefaultValueChanged"
                    If Me.Schedule Is Nothing Then Exit Sub
                    ComboBoxDefaultValueChanged(e)
                    RaiseEvent PropertyChanged(Me, e)
                    Exit Sub
                Case "NewNumericValue"
                    UpdateComboBox(e)
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, e.NewPropertyValue, e.NewPropertyValue, "DefaultValueChanged"))
                    Exit Sub
            End Select
        End Sub

        ''' <summary>
        ''' Values that are not numeric are dropped. A numeric one is added as a Single, and the
        ''' item's index is the combo's current item count: 12.5 typed while a combo holds 3 items
        ''' becomes item 3 with the text "12.5".
        ''' </summary>
        Private Sub UpdateComboBox(e As PropertyChangedArgs)
            If Not IsNumeric(e.NewPropertyValue) Then Exit Sub

            Dim value As Single = System.Convert.ToSingle(e.NewPropertyValue)

            For Each agent As ScheduleDefaultValueAgent In Me.ScheduleDefaultValuAgents
                ' The combo named as Owner is the one the value was typed into, so it is skipped
                ' and does not get a duplicate entry.
                If agent.ScheduleDefaultValue.ComboBoxValue IsNot e.Owner Then
                    agent.ScheduleDefaultValue.ComboBoxValue.Items.Add(New EnumEditorItem(agent.ScheduleDefaultValue.ComboBoxValue.Items.Count, value.ToString, agent.ScheduleDefaultValue.ComboBoxValue.Items.Count, value.ToString))
                    Tool.[Enum].SetDefaultItemByName(agent.ScheduleDefaultValue.ComboBoxValue, value.ToString)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Manual stays set while the value is written to the schedule, so any DefaultValue
        ''' notification the schedule raises in response is ignored by ScheduleDefaultValueChanged.
        ''' Exceptions are logged, and Manual is cleared after the Try block either way.
        ''' </summary>
        Private Sub ComboBoxDefaultValueChanged(e As PropertyChangedArgs)
            If Me.Manual Then Exit Sub
            Me.Manual = True

            Try
                Me.Schedule.DefaultValue = e.NewPropertyValue

                For Each agent As ScheduleDefaultValueAgent In Me.ScheduleDefaultValuAgents
                    Tool.[Enum].SetDefaultItemByName(agent.ScheduleDefaultValue.ComboBoxValue, Me.Schedule.DefaultValue.ToString)
                Next
            Catch expt As Exception
                Logger.Error("", expt)
            End Try

            Me.Manual = False
        End Sub

        ''' <summary>
        ''' Only combos whose text differs from the schedule's value are re-selected, so combos that
        ''' already show it raise no further events.
        ''' </summary>
        Private Sub ScheduleDefaultValueChanged(e As PropertyChangedArgs)
            If Me.Manual Then Exit Sub
            Me.Manual = True

            Try
                For Each agent As ScheduleDefaultValueAgent In Me.ScheduleDefaultValuAgents
                    If Not agent.ScheduleDefaultValue.ComboBoxValue.Text.Equals(Me.Schedule.DefaultValue.ToString) Then
                        Tool.[Enum].SetDefaultItemByObject(agent.ScheduleDefaultValue.ComboBoxValue, Me.Schedule.DefaultValue, Me.Schedule.TypeCode)
                    End If
                Next

            Catch expt As Exception
                Logger.Error("", expt)
            End Try

            Me.Manual = False
        End Sub


        ''' <summary>
        ''' Returns False and raises nothing when RunTime.OnPropertyChanging rejects the change.
        ''' Otherwise it raises PropertyChanged with the new value first and the previous value
        ''' second, and SchedulePropertiesManager_PropertyChanged relies on that order to unhook the
        ''' previous Schedule.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
            If Not RunTime.OnPropertyChanging(Me, reference, value, name) Then Return False
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
            Return True
        End Function

        Private Sub SchedulePropertiesManager_PropertyChanged(sender As Object, e As PropertyChangedArgs) Handles Me.PropertyChanged
            If e.PropertyName = NameOf(Application) Then
            ElseIf e.PropertyName = NameOf(Schedule) Then
                ' The previous schedule is unhooked before the new one is hooked, so at most one
                ' schedule at a time drives ScheduleDefaultValueChanged through this manager.
                If e.OldPropertyValue IsNot Nothing Then RemoveHandler DirectCast(e.OldPropertyValue, Schedule).PropertyChanged, AddressOf ScheduleDefaultValueChanged
                If e.NewPropertyValue IsNot Nothing Then AddHandler DirectCast(e.NewPropertyValue, Schedule).PropertyChanged, AddressOf ScheduleDefaultValueChanged
                LoadTypeData()
            End If
        End Sub

        Public Function SelectedItemsCount() As Integer Implements IControlManager.SelectedItemsCount
            Return 0
        End Function

        Private Sub UpdateDefaultValue()
            LoadTypeData()
        End Sub

        Public Sub AddNewAgent(value As ScheduleDefaultValueAgent)
            ' An agent that is already in the list is ignored, so its handlers are never attached
            ' twice and each event is handled once.
            If Me.ScheduleDefaultValuAgents.Contains(value) Then Exit Sub
            Me.ScheduleDefaultValuAgents.Add(value)
            AddHandler value.ValueManager.PropertyChanged, AddressOf ScheduleDefaultValueChanged
            AddHandler value.ScheduleDefaultValue.ComboBoxType.SelectedIndexChanged, AddressOf ComboBoxTypeSelectedIndexChanged
        End Sub

#End Region

    End Class
End Namespace
