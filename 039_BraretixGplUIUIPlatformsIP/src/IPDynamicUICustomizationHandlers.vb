' Five customization handlers plug into a property-container dynamic UI. Each one claims certain
' properties in CanCustomizePropertyEditor and acts in CustomizePropertyEditor only after the base
' NotifyPropertyEditorCustomizing returns True. The multi-state alarm handler adds a link beside
' the Enabled editor that opens a dialog and copies the edited states to the other selected
' containers. The Modbus handler requests a UI rebuild when an access type changes, and the trend
' log handler adds a checkbox. The SmartVue and alarm-validation handlers record model objects and
' set CustomError on editors when the control raises EvaluateChildErrors. Handlers that subscribe
' to model or control events track those subscriptions so Dispose can remove them.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ScenePoints
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.Scene
Imports Braretix.Gpl.UI.UIPlatforms.IP.Configuration.Scene
Imports Braretix.Gpl.UI.UIPlatforms.IP.Configuration.Scene.ScenePointFilters
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Types
Imports Braretix.Shared.Win.Utils

#End Region

#Region "IPDynamicUIAlarmFaultConfigLinkCustomizationHandler"

''' <summary>
''' Adds a "Configure values..." link beside the Enabled editor of a BacnetIPMultiStateAlarm, keeps
''' the link's enabled state equal to Enabled, and opens the fault and alarm state dialog when the
''' link is clicked.
''' </summary>
Public Class IPDynamicUIAlarmFaultConfigLinkCustomizationHandler : Inherits DynamicUICustomizationHandler

#Region "EditorCustomizationInfo (internal use)"

    ''' <summary>
    ''' Pairs an alarm with its link so that OnAlarmEnabledChanged can find the link to toggle, and
    ''' so that unregistering knows which alarm's event to detach from.
    ''' </summary>
    Private Class EditorCustomizationInfo
        Public Property Alarm As BacnetIPMultiStateAlarm
        Public Property ConfigureLink As LinkLabel
    End Class

#End Region

#Region "States"

    ''' <summary>
    ''' One entry per customized editor, each with its ValueChanged and Disposed handlers attached.
    ''' An entry leaves either when its editor is disposed or when this handler is disposed.
    ''' </summary>
    Private m_CustomizedEditorInfos As New Dictionary(Of PropertyEditor, EditorCustomizationInfo)

    ' One font shared by every "Configure values..." link.
    Private Shared ReadOnly s_LinkFont As New Drawing.Font("Tahoma", 8)

#End Region

#Region "Construction"

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly Property CustomizedEditorInfos As Dictionary(Of PropertyEditor, EditorCustomizationInfo)
        Get
            Return m_CustomizedEditorInfos
        End Get
    End Property

#End Region

#Region "Overriden implementation"

    Public Overloads Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Detaches every editor's handlers before clearing the map. The IsDisposed guard makes a
    ''' second call do nothing, including the base Dispose.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Not Me.IsDisposed Then
            For Each infoEntry In Me.CustomizedEditorInfos
                Me.UnregisterEditorCustomizationHandlers(infoEntry.Key, infoEntry.Value)
            Next
            Me.CustomizedEditorInfos.Clear()
            MyBase.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Claims only the Enabled property of a multi-state alarm, compared by reference, so other
    ''' properties on the same alarm are left alone.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As Network.Win.PropertyEditor) As Boolean
        Dim multistateAlarm = TryCast(prop.Owner, BacnetIPMultiStateAlarm)
        If multistateAlarm Is Nothing Then
            Return False
        Else
            Return prop Is multistateAlarm.Enabled
        End If
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As Network.Win.PropertyEditor)

        If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim multistateAlarm = TryCast(prop.Owner, BacnetIPMultiStateAlarm)
            If multistateAlarm IsNot Nothing Then
                Dim linkLabel As New LinkLabel
                linkLabel.AutoSize = True
                linkLabel.Cursor = Cursors.Hand
                linkLabel.Text = "Configure values..."
                linkLabel.Font = s_LinkFont
                linkLabel.LinkColor = Drawing.Color.CornflowerBlue
                ' The link starts out matching the current Enabled value. Later changes arrive
                ' through OnAlarmEnabledChanged.
                linkLabel.Enabled = multistateAlarm.Enabled.Value

                ' The lambda captures this call's alarm, so each link opens the dialog for its own
                ' alarm.
                AddHandler linkLabel.Click,
                    Sub(clickSender As Object, clickEvent As EventArgs)
                        ShowAlarmFaultAndAlarmConfiguration(multistateAlarm)
                    End Sub

                editor.ExtraControls.Add(linkLabel)
                Dim customizationInfo As New EditorCustomizationInfo With {.Alarm = multistateAlarm, .ConfigureLink = linkLabel}
                ' Dictionary.Add throws ArgumentException if the same editor is customized a
                ' second time while it is still tracked.
                Me.CustomizedEditorInfos.Add(editor, customizationInfo)
                ' Handlers are attached only after the entry exists, so
                ' OnCustomizedEditorsDisposed can always find it.
                Me.RegisterEditorCustomizationHandlers(editor, customizationInfo)
            End If
        End If

    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Each call adds one delegate to the alarm's ValueChanged. If two editors share one alarm, the
    ''' handler runs twice, and each unregister call removes one delegate.
    ''' </summary>
    Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
        AddHandler customizationInfo.Alarm.Enabled.ValueChanged, AddressOf OnAlarmEnabledChanged
        AddHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As EditorCustomizationInfo)
        RemoveHandler customizationInfo.Alarm.Enabled.ValueChanged, AddressOf OnAlarmEnabledChanged
        RemoveHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    ''' <summary>
    ''' Finds the editor whose BoundProperty is the property that raised the root event and sets its
    ''' link from the new value through CBool. It stops at the first match and changes nothing if no
    ''' editor matches.
    ''' </summary>
    Private Sub OnAlarmEnabledChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs)

        For Each editor In Me.CustomizedEditorInfos.Keys
            If ReferenceEquals(editor.BoundProperty, e.RootEvent.Property) Then
                Me.CustomizedEditorInfos.Item(editor).ConfigureLink.Enabled = CBool(e.RootEvent.NewValue)
                Exit For
            End If
        Next

    End Sub

    Private Sub OnCustomizedEditorsDisposed(sender As Object, e As EventArgs)
        'Unable to call UnregisterEditorCustomizationHandlers in there
        'because the editor events have not been completely disposed.
        Dim customizationInfo As EditorCustomizationInfo = Nothing
        ' TryGetValue leaves customizationInfo as Nothing for an editor that is no longer tracked,
        ' so a repeat or late Disposed notification does nothing. Removing here is allowed because
        ' the map is not being enumerated.
        Me.CustomizedEditorInfos.TryGetValue(DirectCast(sender, PropertyEditor), customizationInfo)
        If customizationInfo IsNot Nothing Then
            Me.UnregisterEditorCustomizationHandlers(DirectCast(sender, PropertyEditor), customizationInfo)
            Me.CustomizedEditorInfos.Remove(DirectCast(sender, PropertyEditor))
        End If
    End Sub

    ''' <summary>
    ''' Multiple-selection replication is suspended while the dialog and the copy run, and the
    ''' Finally block resumes it even if either throws. Only an OK result copies the states and
    ''' reports the targets that could not take them, along with the alarm's state names. Using
    ''' disposes the form in every case.
    ''' </summary>
    Private Sub ShowAlarmFaultAndAlarmConfiguration(alarm As BacnetIPAlarm)
        If TypeOf (alarm) Is BacnetIPMultiStateAlarm Then
            Me.DynamicUIControl.TreeManager.SuspendMultipleSelectionReplicatePropertyChange()
            Try
                Using form As New BacnetIPMultiStateFaultAndAlarmConfiguration
                    form.AlarmObject = DirectCast(alarm, BacnetIPMultiStateAlarm)
                    If form.ShowDialog = DialogResult.OK Then
                        Dim invalidTargets As Dictionary(Of IObjectPropertyContainer, Exception) = Me.ReplicateFaultAndAlarmStatesChanged(DirectCast(alarm, BacnetIPMultiStateAlarm))
                        Me.DynamicUIControl.TreeManager.SetWarningMessage(DirectCast(alarm, BacnetIPMultiStateAlarm).AlarmStateNames, invalidTargets)
                    End If
                End Using
            Finally
                Me.DynamicUIControl.TreeManager.ResumeMultipleSelectionReplicatePropertyChange()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the edited alarm's fault and alarm states to every container of a multiple-selection
    ''' configuration whose resource has the same enum states. Any other UI returns an empty
    ''' dictionary. The enum string for the source is built once and compared with each target.
    ''' </summary>
    Private Function ReplicateFaultAndAlarmStatesChanged(alarm As BacnetIPMultiStateAlarm) As Dictionary(Of IObjectPropertyContainer, Exception)

        Dim invalidTargets As New Dictionary(Of IObjectPropertyContainer, Exception)
        If TypeOf (Me.DynamicUIControl) Is BacnetIPMultiplePropertyContainerConfiguration Then
            Dim enumDefinition As String = Me.GetEnumString(alarm.Resource)
            ' PropertyContainers is DirectCast to a List, and each container to
            ' IBacnetIPAlarmProvider, so a container of another type throws InvalidCastException
            ' instead of being skipped.
            For Each container In DirectCast(DirectCast(Me.DynamicUIControl, BacnetIPMultiplePropertyContainerConfiguration).PropertyContainers, List(Of IObjectPropertyContainer))
                Dim mirror = DirectCast(container, IBacnetIPAlarmProvider)
                If Me.CanSetFaultAndAlarmStates(mirror, enumDefinition) Then
                    Me.CopyFaultAndAlarmStates(alarm, DirectCast(mirror.AlarmProperty.Value, BacnetIPMultiStateAlarm))
                Else
                    ' A failing container is keyed by itself through Item, so a duplicate
                    ' container overwrites its earlier entry instead of throwing.
                    invalidTargets.Item(container) = New Exception("The resouce doesn't support fault states and alarm states properties")
                End If

            Next
        End If
        Return invalidTargets
    End Function

    ''' <summary>
    ''' Verify if the source alarm can set the fault and the alarm states on the resource mirror. This method verifies the enum string of both objects.
    ''' If the enum strings are equivalent then we return true.
    ''' </summary>
    ''' <param name="value">IBacnetIPAlarmProvider object container</param>
    ''' <param name="enumdefinition">The set of enum definition that the value need to set</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CanSetFaultAndAlarmStates(value As IBacnetIPAlarmProvider, enumdefinition As String) As Boolean
        ' The provider must also be a ResourceUsageInfo, because of the DirectCast. The match is
        ' case-insensitive but keeps order: "Off;On" matches "off;on" but not "On;Off".
        If value IsNot Nothing AndAlso TypeOf (value.AlarmProperty.Value) Is BacnetIPMultiStateAlarm AndAlso
            String.Equals(enumdefinition, Me.GetEnumString(DirectCast(value, ResourceUsageInfo)), StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Set the fault and the alarm state property from the alarm from to alarm to.
    ''' </summary>
    ''' <param name="alarmFrom"></param>
    ''' <param name="alarmTo"></param>
    ''' <remarks></remarks>
    Private Sub CopyFaultAndAlarmStates(alarmFrom As BacnetIPMultiStateAlarm, alarmTo As BacnetIPMultiStateAlarm)
        ' When the target is the source, clearing the target would also empty the source before
        ' ToArray copies it, which would wipe the states, so this case is skipped. ToArray takes a
        ' snapshot before AddRange runs.
        If alarmFrom IsNot alarmTo Then

            alarmTo.FaultStates.Value.Clear()
            alarmTo.FaultStates.Value.AddRange(alarmFrom.FaultStates.Value.ToArray)

            alarmTo.AlarmStates.Value.Clear()
            alarmTo.AlarmStates.Value.AddRange(alarmFrom.AlarmStates.Value.ToArray)

        End If

    End Sub

    ''' <summary>
    ''' Joins the state names from the resource format with ";". For example, states Low, Normal and
    ''' High give "Low;Normal;High". Two resources are treated as compatible only when these strings
    ''' match.
    ''' </summary>
    Private Function GetEnumString(resource As ResourceUsageInfo) As String
        Return String.Join(";", EnumStatesHelper.GetStatesFromFormat(resource.ResourceFormat, resource.Project).ToArray)
    End Function

#End Region

End Class

#End Region

#Region "IPDynamicUIModbusPointCustomizationHandler"

''' <summary>
''' Watches the AccessType of each IPModbusPoint whose editor it is offered and asks the dynamic UI
''' to rebuild asynchronously when that value changes. It adds no controls.
''' </summary>
Public Class IPDynamicUIModbusPointCustomizationHandler : Inherits DynamicUICustomizationHandler

#Region "States"

    ''' <summary>
    ''' Keeps one ValueChanged subscription per point even when the same point's editor is
    ''' customized again, for example after each rebuild.
    ''' </summary>
    Private m_RegisteredComponents As New HashSet(Of IPModbusPoint)

#End Region

#Region "Construction"

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

#End Region

#Region "Overriden implementation"

    Public Overloads Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The set is copied with ToList because UnregisterComponentHandlers removes items, and
    ''' changing a HashSet during For Each throws. Unlike the alarm link handler, MyBase.Dispose
    ''' runs even when the handler is already disposed.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Not Me.IsDisposed Then
            For Each component In m_RegisteredComponents.ToList
                Me.UnregisterComponentHandlers(component)
            Next
        End If

        MyBase.Dispose()
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As Network.Win.PropertyEditor) As Boolean
        ' The property must be the owner's AccessType object, compared by reference, not just a
        ' property with a similar name.
        Return (TypeOf prop.Owner Is IPModbusPoint) AndAlso (DirectCast(prop.Owner, IPModbusPoint).AccessType Is prop)
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As Network.Win.PropertyEditor)
        If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim point = TryCast(prop.Owner, IPModbusPoint)
            If point IsNot Nothing Then
                Me.RegisterComponentHandlers(point)
            End If
        End If
    End Sub

#End Region

#Region "Private methods"

    Private Sub RegisterComponentHandlers(point As IPModbusPoint)
        ' The Contains check keeps AddHandler from running twice for one point, so a change
        ' triggers only one rebuild.
        If Not m_RegisteredComponents.Contains(point) Then
            Me.m_RegisteredComponents.Add(point)
            AddHandler point.AccessType.ValueChanged, AddressOf OnAccessTypeChanged
        End If
    End Sub

    Private Sub UnregisterComponentHandlers(point As IPModbusPoint)
        If m_RegisteredComponents.Contains(point) Then
            Me.m_RegisteredComponents.Remove(point)
            RemoveHandler point.AccessType.ValueChanged, AddressOf OnAccessTypeChanged
        End If
    End Sub

    Private Sub OnAccessTypeChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs)
        ' Requests a rebuild only when the root event comes from a Modbus point's AccessType and
        ' reports an actual value change, so events that report no change are ignored.
        If TypeOf e.RootEvent.Property.Owner Is IPModbusPoint AndAlso e.RootEvent.Property Is DirectCast(e.RootEvent.Property.Owner, IPModbusPoint).AccessType AndAlso e.RootEvent.ValueChanged Then
            Me.DynamicUIControl.BuildUIAsync()
        End If
    End Sub

#End Region

End Class

#End Region

#Region "IPDynamicUISmartVueModuleCustomizationHandler"

''' <summary>
''' Records the SmartVue module resources whose MacAddress editor is shown for a single container,
''' and on EvaluateChildErrors marks that editor when the address is already in use.
''' </summary>
Public Class IPDynamicUISmartVueModuleCustomizationHandler : Inherits DynamicUICustomizationHandler

#Region "States"

    ''' <summary>
    ''' Resources are added as their MacAddress editors are customized and removed only in Dispose.
    ''' </summary>
    Private m_RegisteredResources As New HashSet(Of IPSmartVueModuleResource)

#End Region

#Region "Construction"

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
        ' Subscribed here and detached in Dispose, so the handler must be disposed to stop
        ' receiving error evaluations.
        AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

#End Region

#Region "Overriden implementation"

    Public Overloads Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Dispose()
        If Not Me.IsDisposed Then
            RemoveHandler Me.DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
            ' ToList provides a copy because UnregisterResource removes items from the set being
            ' walked.
            For Each resource In m_RegisteredResources.ToList
                Me.UnregisterResource(resource)
            Next
        End If

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' We evaluate if the mac address of the comsensor is already used in the project.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
        ' CustomError is cleared first, so an earlier message disappears once the address is no
        ' longer in use. Resources whose editor cannot be found are skipped. The message reads
        ' like "The MAC address is already used by another ComSensor.", using the property's
        ' DisplayName.
        For Each resource In m_RegisteredResources
            Dim editor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resource.MacAddress)
            If editor IsNot Nothing Then
                editor.CustomError = String.Empty
                If resource.IsMacAddressAlreadyInUse Then
                    editor.CustomError = String.Format("The {0} is already used by another ComSensor.", resource.MacAddress.DisplayName)
                End If
            End If
        Next
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As Network.Win.PropertyEditor) As Boolean
        If TypeOf (prop.Owner) IsNot IPSmartVueModuleResource Then Return False

        Dim resource As IPSmartVueModuleResource = DirectCast(prop.Owner, IPSmartVueModuleResource)
        If ReferenceEquals(prop, resource.MacAddress) Then
            ' In a multiple-selection configuration even the MacAddress editor is refused, so the
            ' in-use check runs only when a single container is being edited.
            Return Not TypeOf (Me.DynamicUIControl) Is BacnetIPMultiplePropertyContainerConfiguration
        End If
        Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As Network.Win.PropertyEditor)
        If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim resource = TryCast(prop.Owner, IPSmartVueModuleResource)
            If resource IsNot Nothing Then
                Me.RegisterResource(resource)
            End If
        End If
    End Sub

#End Region

#Region "Private methods"

    Private Sub RegisterResource(resource As IPSmartVueModuleResource)
        ' A resource is added at most once, no matter how many times its editor is customized.
        If Not m_RegisteredResources.Contains(resource) Then
            Me.m_RegisteredResources.Add(resource)
        End If
    End Sub

    Private Sub UnregisterResource(resource As IPSmartVueModuleResource)
        If m_RegisteredResources.Contains(resource) Then
            Me.m_RegisteredResources.Remove(resource)
        End If
    End Sub

#End Region

End Class

#End Region

#Region "Trendlog description customization handler"

''' <summary>
''' Adds a "Synchronize with owner" checkbox beside a trend log's ObjectDescription editor and
''' writes each click into DescriptionSynchronizeWithOwner.
''' </summary>
Public Class IPDynamicUITrendLogDescriptionCustomizationHandler : Inherits DynamicUICustomizationHandler

#Region "Construction"

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly Property ResourceManager As ResourceManager
        Get
            ' Reaches the project's resource manager through the tree manager. The DirectCast
            ' throws if the tree manager is not a DisplayableResourceManager.
            Return DirectCast(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager
        End Get
    End Property

#End Region

#Region "DynamicUICustomizationHandler implementation"

    Public Overloads Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As PropertyEditor) As Boolean
        Dim resource As BacnetIPTrendLogResource = TryCast(prop.Owner, BacnetIPTrendLogResource)
        If resource Is Nothing Then
            Return False
        Else
            Return prop Is resource.ObjectDescription
        End If
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As PropertyEditor)
        If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim resource As BacnetIPTrendLogResource = TryCast(prop.Owner, BacnetIPTrendLogResource)
            If resource IsNot Nothing Then
                Dim synchronizationCheckbox As New CheckBox
                synchronizationCheckbox.Text = "Synchronize with owner"
                synchronizationCheckbox.AutoSize = True
                ' The handler is attached to Click, not CheckedChanged. Setting Checked in code
                ' does not raise Click, so the initial assignment below does not write back to the
                ' resource.
                AddHandler synchronizationCheckbox.Click,
                    Sub(clickSender As Object, clickEvent As EventArgs)
                        ' With the CheckBox default of AutoCheck, the checked state has already
                        ' toggled when Click fires, so the handler reads the new state.
                        ChangeSynchronizationState(resource, synchronizationCheckbox)
                    End Sub
                synchronizationCheckbox.Checked = resource.DescriptionSynchronizeWithOwner.Value
                editor.ExtraControls.Add(synchronizationCheckbox)
            End If
        End If
    End Sub


#End Region

#Region "Private methods"

    Private Sub ChangeSynchronizationState(resource As BacnetIPTrendLogResource, descriptionCheckbox As CheckBox)
        resource.DescriptionSynchronizeWithOwner.Value = descriptionCheckbox.Checked
    End Sub

#End Region

End Class

#End Region

#Region "Alarm Validations handler"

''' <summary>
''' Uses CanCustomizePropertyEditor only to record analog alarms whose HighLimit editor is offered,
''' and always declines. On EvaluateChildErrors it checks the high and low limits of each recorded
''' alarm.
''' </summary>
Public Class IPDynamicUIAlarmPropertiesValidationCustomizationHandler : Inherits DynamicUICustomizationHandler

#Region "States"

    ''' <summary>
    ''' The list grows as editors are offered and is never cleared, so alarms from earlier UI builds
    ''' stay in it. Those alarms are skipped whenever their editors cannot be found.
    ''' </summary>
    Dim m_RegisteredAnalogAlarms As New List(Of BacnetIPAnalogAlarm)

#End Region

#Region "Construction"

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
        AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

#End Region

#Region "DynamicUICustomizationHandler implementation"

    Public Overloads Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Dispose()
        If Not Me.IsDisposed Then
            ' Only the control subscription needs removing, because no model events are
            ' subscribed. MyBase.Dispose runs only on the first call.
            RemoveHandler Me.DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
            MyBase.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' We register every HighLimit properties that require the LowLimit property
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <param name="editor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CanCustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As PropertyEditor) As Boolean

        ' Matches the property by the exact name "HighLimit". The Contains check keeps each alarm
        ' in the list once.
        If prop.Name.Equals("HighLimit") AndAlso TypeOf (prop.Owner) Is BacnetIPAnalogAlarm AndAlso Not m_RegisteredAnalogAlarms.Contains(DirectCast(prop.Owner, BacnetIPAnalogAlarm)) Then
            m_RegisteredAnalogAlarms.Add(DirectCast(prop.Owner, BacnetIPAnalogAlarm))
        End If
        Return False

    End Function

    ''' <summary>
    ''' Left empty because CanCustomizePropertyEditor never returns True.
    ''' </summary>
    Public Overrides Sub CustomizePropertyEditor(prop As [Shared].Properties.ObjectProperty, editor As PropertyEditor)
    End Sub

    ''' <summary>
    ''' We validate that the fields are correct.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)

        ' An alarm is checked only when both limit editors are currently shown. Both errors are
        ' cleared first so fixed values lose their messages, and a disabled alarm keeps both
        ' cleared.
        For Each analogAlarm In m_RegisteredAnalogAlarms
            Dim highLimitEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, analogAlarm.HighLimit)
            Dim lowLimitEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, analogAlarm.LowLimit)

            If highLimitEditor IsNot Nothing AndAlso lowLimitEditor IsNot Nothing Then
                highLimitEditor.CustomError = String.Empty
                lowLimitEditor.CustomError = String.Empty
                If DirectCast(analogAlarm, BacnetIPAlarm).Enabled.Value Then
                    ' Select Case True runs the first enabled case: both limits, then high only,
                    ' then low only. With neither limit enabled, no error is set.
                    Select Case True
                        Case analogAlarm.LimitEnable.Value.HighLimit.Value AndAlso analogAlarm.LimitEnable.Value.LowLimit.Value
                            'High and Low Limit enabled. Check if they are valid
                            If Single.IsNaN(analogAlarm.HighLimit.Value) OrElse Single.IsNaN(analogAlarm.LowLimit.Value) Then
                                If Single.IsNaN(analogAlarm.HighLimit.Value) Then highLimitEditor.CustomError = "Limit must be number."
                                If Single.IsNaN(analogAlarm.LowLimit.Value) Then lowLimitEditor.CustomError = "Limit must be number."
                            Else
                                ' For example, high 10 and low 20 put the message on both editors,
                                ' while high 10 and low 10 pass, because only a strictly smaller
                                ' high limit fails.
                                If analogAlarm.HighLimit.Value < analogAlarm.LowLimit.Value Then
                                    highLimitEditor.CustomError = "Low limit must not be greater than high limit."
                                    lowLimitEditor.CustomError = "Low limit must not be greater than high limit."
                                End If
                            End If
                        Case analogAlarm.LimitEnable.Value.HighLimit.Value
                            'Only high limit is enabled. Check if it is set
                            If Single.IsNaN(analogAlarm.HighLimit.Value) Then highLimitEditor.CustomError = "Limit must be a number."
                        Case analogAlarm.LimitEnable.Value.LowLimit.Value
                            'Only low limit is enabled. Check if it is set
                            If Single.IsNaN(analogAlarm.LowLimit.Value) Then lowLimitEditor.CustomError = "Limit must be a number."
                    End Select
                End If
            End If
        Next
    End Sub

#End Region

End Class

#End Region
