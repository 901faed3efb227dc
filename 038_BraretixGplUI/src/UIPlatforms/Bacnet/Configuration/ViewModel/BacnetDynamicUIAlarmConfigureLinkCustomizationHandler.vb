' Adds controls to the property editors of BACnet alarm view models. The NotificationClass editor
' gets a plus button that creates a new notification class resource, and a "Configure..." link
' that selects that class in the object tree. The Enabled editor of a multi-state alarm gets a
' link that opens the fault and alarm state dialog and copies the result to the other resources in
' a multiple selection. Each customized editor is kept in a dictionary with its link. Value
' changes on the bound property switch the link on or off, and disposing either the editor or this
' handler unhooks the events.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Infragistics.Win
Imports Infragistics.Win.Misc

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
''' <summary>
''' Handler that only adds extra controls beside existing editors and never replaces an editor.
''' </summary>
Public Class BacnetDynamicUIAlarmConfigureLinkCustomizationHandler
    Inherits DynamicUICustomizationHandler
#Region " Private class EditorCustomizationInfo "
    ''' <summary>
    ''' Per-editor state: the owning alarm, the property the editor shows, and the link whose
    ''' Enabled flag OnAlarmPropertyValueChanged updates.
    ''' </summary>
    Private Class EditorCustomizationInfo
        Public Property Alarm As BacnetAlarmViewModel
        Public Property [Property] As ObjectProperty
        Public Property ConfigureLink As LinkLabel
    End Class
#End Region

#Region " Public Methods "
    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)


    End Sub
#End Region

#Region " Private Methods "
    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reached through the tree manager, which must be a DisplayableResourceManager; any other
    ''' manager type makes the DirectCast throw InvalidCastException.
    ''' </summary>
    Private ReadOnly Property ResourceManager As ResourceManager
        Get
            Return DirectCast(DynamicUIControl.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager
        End Get
    End Property

    Private ReadOnly Property CustomizedEditorInfos As Dictionary(Of PropertyEditor, EditorCustomizationInfo)
        Get
            Return m_CustomizedEditorInfos
        End Get
    End Property

    ''' <summary>
    ''' Keyed by editor instance. Customizing the same editor twice makes Dictionary.Add throw, and
    ''' entries leave only through OnCustomizedEditorsDisposed or Dispose.
    ''' </summary>
    Private ReadOnly m_CustomizedEditorInfos As New Dictionary(Of PropertyEditor, EditorCustomizationInfo)


    ''' <summary>
    ''' Event handlers are removed before the dictionary is cleared, because the property and editor
    ''' events would otherwise keep calling into this disposed handler. The IsDisposed guard makes
    ''' repeated calls do nothing.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Not IsDisposed Then
            For Each pair In CustomizedEditorInfos
                UnregisterEditorCustomizationHandlers(pair.Key, pair.Value)
            Next
            CustomizedEditorInfos.Clear()

            MyBase.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Properties are matched by reference against the alarm's own members. NotificationClass is
    ''' accepted for any alarm, but Enabled only when the owner is a multi-state alarm.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        If TypeOf prop.Owner Is BacnetAlarmViewModel Then
            Dim Alarm As BacnetAlarmViewModel = DirectCast(prop.Owner, BacnetAlarmViewModel)
            If prop Is Alarm.NotificationClass OrElse (prop Is Alarm.Enabled AndAlso TypeOf prop.Owner Is BacnetMultiStateAlarmViewModel) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        ' Nothing is added unless the base notification returns True.
        If NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim Alarm As BacnetAlarmViewModel = DirectCast(prop.Owner, BacnetAlarmViewModel)
            If prop Is Alarm.NotificationClass Then
                Dim addNotificationButton As New UltraButton()
                addNotificationButton.ShowFocusRect = False
                addNotificationButton.ButtonStyle = CType(4, UIElementButtonStyle)
                addNotificationButton.Appearance.Image = GplApplication.GetApplicationImage("Plus")
                ' Makes the button square from its own default height less 2 pixels; a default
                ' height of 23 gives a 21 by 21 button.
                addNotificationButton.Size = New Size(addNotificationButton.Height - 2, addNotificationButton.Height - 2)

                AddHandler addNotificationButton.Click, Sub(clickSender, clickEvent) AddAlarmNotificationClass(Alarm, editor)
                editor.ExtraControls.Add(addNotificationButton)
            End If

            Dim link As New LinkLabel
            link.AutoSize = True
            link.Cursor = Cursors.Hand
            link.Text = "Configure..."
            link.Font = New Font("Tahoma", 8)
            link.LinkColor = Color.CornflowerBlue
            ' A Boolean value enables the link only when True, and an Integer value only when it
            ' is 0 or more; a NotificationClass of -1 leaves it disabled, and any other value type
            ' always disables it.
            link.Enabled = ((TypeOf prop.Value Is Boolean AndAlso CBool(prop.Value)) OrElse (TypeOf prop.Value Is Integer AndAlso prop.Value >= 0))
            If prop Is Alarm.NotificationClass Then
                AddHandler link.Click, Sub(clickSender, clickEvent) ConfigureAlarmNotificationClass(Alarm)
            ElseIf prop Is Alarm.Enabled Then
                ' The cast holds only for multi-state alarms, which are the only owners whose
                ' Enabled property CanCustomizePropertyEditor admits.
                AddHandler link.Click, Sub(clickSender, clickEvent) ShowAlarmFaultAndAlarmConfiguration(DirectCast(Alarm, BacnetMultiStateAlarmViewModel))
            End If
            editor.ExtraControls.Add(link)

            ' The entry is stored before the handlers are registered, so
            ' OnCustomizedEditorsDisposed can always find it.
            Dim customizationInfo = New EditorCustomizationInfo With {.Alarm = Alarm, .ConfigureLink = link, .[Property] = prop}
            CustomizedEditorInfos.Add(editor, customizationInfo)
            RegisterEditorCustomizationHandlers(editor, customizationInfo)
        End If
    End Sub

    ''' <summary>
    ''' Replication of property changes across a multiple selection is suspended while the dialog
    ''' runs. The Finally block resumes it even if the dialog throws, and copying to the other
    ''' selected resources is done explicitly after OK.
    ''' </summary>
    Private Sub ShowAlarmFaultAndAlarmConfiguration(ByVal alarm As BacnetMultiStateAlarmViewModel)


        DynamicUIControl.TreeManager.SuspendMultipleSelectionReplicatePropertyChange()
        Try

            Using dialog As New BacnetMultiStateFaultAndAlarmConfiguration
                dialog.AlarmObject = alarm
                If dialog.ShowDialog = DialogResult.OK Then
                    Dim errors = ReplicateFaultAndAlarmStatesChanged(alarm)
                    ' Per-resource failures are shown as a warning on the AlarmStateNames
                    ' property; an empty dictionary is still passed.
                    DynamicUIControl.TreeManager.SetWarningMessage(DirectCast(alarm.AlarmStateNames, ObjectProperty), errors)
                End If
            End Using

        Finally
            DynamicUIControl.TreeManager.ResumeMultipleSelectionReplicatePropertyChange()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty dictionary when the control is not a multiple-selection editor. Otherwise
    ''' each selected container either gets the states copied or an exception recorded against it,
    ''' so one failure does not stop the rest.
    ''' </summary>
    Private Function ReplicateFaultAndAlarmStatesChanged(ByVal alarm As BacnetMultiStateAlarmViewModel) As Dictionary(Of IObjectPropertyContainer, Exception)
        Dim exceptions As New Dictionary(Of IObjectPropertyContainer, Exception)

        Dim multipleEditor As BacnetMultiplePropertyContainerConfiguration = TryCast(DynamicUIControl, BacnetMultiplePropertyContainerConfiguration)
        If multipleEditor IsNot Nothing Then

            ' The source alarm's enumeration text is the key every other selected resource must
            ' match.
            Dim enumdefinition = Me.GetEnumString(DirectCast(alarm, BacnetAlarmViewModel).Resource)

            For Each selectedResource In multipleEditor.PropertyContainers
                Dim alarmProvider = TryCast(selectedResource, IBacnetAlarmProvider)
                If Me.CanCopyFaultAndAlarmStates(alarmProvider, enumdefinition) Then
                    CopyFaultAndAlarmStates(alarm, DirectCast(alarmProvider.AlarmProperty.Value, BacnetMultiStateAlarmViewModel))
                Else
                    exceptions(selectedResource) = New Exception("The resouce doesn't support fault states and alarm states properties")
                End If
            Next
        End If

        Return exceptions
    End Function

    Private Function CanCopyFaultAndAlarmStates(ByVal value As IBacnetAlarmProvider, ByVal enumdefinition As String) As Boolean
        ' Because AndAlso short-circuits, a container that is not an IBacnetAlarmProvider fails at
        ' the null check. The enumeration comparison ignores case, so "On;Off" matches "on;off".
        ' The provider is also assumed to be a BacnetResourceViewModel.
        If value IsNot Nothing AndAlso value.AlarmEnabled AndAlso TypeOf value.AlarmProperty.Value Is BacnetMultiStateAlarmViewModel AndAlso String.Equals(enumdefinition, GetEnumString(DirectCast(value, BacnetResourceViewModel).ModelResource), StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

    Private Sub CopyFaultAndAlarmStates(ByVal alarmFrom As BacnetMultiStateAlarmViewModel, ByVal alarmTo As BacnetMultiStateAlarmViewModel)
        ' The source alarm also appears among the selected containers and passes the check; the
        ' reference test skips copying it onto itself.
        If alarmFrom IsNot alarmTo Then
            alarmTo.FaultStateNames.FastSetValue(alarmFrom.FaultStateNames.Value)
            alarmTo.AlarmStateNames.FastSetValue(alarmFrom.AlarmStateNames.Value)

        End If
    End Sub


    ''' <summary>
    ''' Joins the member texts with semicolons, so members Low and High give "Low;High". A resource
    ''' that is not an enumeration resource, or has no enumeration, leaves the list empty.
    ''' </summary>
    Private Function GetEnumString(ByVal resource As AdvancedConfigurableResource) As String
        Dim values As New List(Of String)
        Dim enumerationResource = TryCast(resource, IEnumerationResource)
        If enumerationResource IsNot Nothing Then
            If enumerationResource.Enumeration IsNot Nothing Then
                ' Members is cast to PowerList, so another collection type would throw here.
                For Each member As IEnumerationMember In DirectCast(enumerationResource.Enumeration.Members, PowerList(Of IEnumerationMember))
                    values.Add(member.TextValue)
                Next

            End If
        End If

        Return String.Join(";", values.ToArray)
    End Function


    ''' <summary>
    ''' Registration and removal must use the same AddressOf targets, or RemoveHandler leaves the
    ''' subscription in place.
    ''' </summary>
    Private Sub RegisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
        AddHandler customizationInfo.Property.ValueChanged, AddressOf OnAlarmPropertyValueChanged
        AddHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
        RemoveHandler customizationInfo.Property.ValueChanged, AddressOf OnAlarmPropertyValueChanged
        RemoveHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    ''' <summary>
    ''' Finds the editor bound to the property that raised the root event and applies the same
    ''' enabling rule as CustomizePropertyEditor. Only the first matching editor is updated.
    ''' </summary>
    Private Sub OnAlarmPropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        For Each editor In CustomizedEditorInfos.Keys
            If editor.BoundProperty Is e.RootEvent.Property Then
                CustomizedEditorInfos(editor).ConfigureLink.Enabled = ((TypeOf e.NewValue Is Boolean AndAlso CBool(e.RootEvent.NewValue)) OrElse (TypeOf e.NewValue Is Integer AndAlso e.RootEvent.NewValue >= 0))
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing for an editor that is not tracked; otherwise it unhooks and forgets the
    ''' disposed editor so the dictionary does not keep it alive.
    ''' </summary>
    Private Sub OnCustomizedEditorsDisposed(ByVal sender As Object, ByVal e As EventArgs)
        Dim customizationInfo As EditorCustomizationInfo = Nothing
        Me.CustomizedEditorInfos.TryGetValue(DirectCast(sender, PropertyEditor), customizationInfo)
        If customizationInfo IsNot Nothing Then
            Me.UnregisterEditorCustomizationHandlers(DirectCast(sender, PropertyEditor), customizationInfo)
            Me.CustomizedEditorInfos.Remove(DirectCast(sender, PropertyEditor))
        End If
    End Sub

    ''' <summary>
    ''' Creates and registers a notification class at the index from GetFirstResourceIndex and
    ''' refreshes the editor before assigning the value. The property is one-based, so index 2 is
    ''' stored as 3.
    ''' </summary>
    Private Sub AddAlarmNotificationClass(ByVal alarm As BacnetAlarmViewModel, ByVal editor As PropertyEditor)
        Dim resourceIndex As Integer = ResourceManager.GetFirstResourceIndex(GetType(BacnetNotificationClassResource), True)
        Dim usage As ResourceUsageInfo = ResourceManager.Project.DevicePlatform.CreateResource(GetType(BacnetNotificationClassResource), resourceIndex)
        ResourceManager.AddResourceInfo(usage)

        editor.RefreshValue()
        alarm.NotificationClass.Value = resourceIndex + 1
    End Sub

    Private Sub ConfigureAlarmNotificationClass(ByVal alarm As BacnetAlarmViewModel)
        ' Converts the one-based property back to a resource index, so a value of 3 looks up index
        ' 2. When no resource exists there, the notification class group node is selected instead.
        Dim notificationclass As BacnetNotificationClassResource = DirectCast(ResourceManager.GetResourceInfo(GetType(BacnetNotificationClassResource), alarm.NotificationClass.Value - 1), BacnetNotificationClassResource)

        Dim manager = DynamicUIControl.TreeManager
        If notificationclass IsNot Nothing Then
            manager.RequestSelection(New IDisplayableObject() {manager.FindObject(Of DisplayableResource)(Function(obj) obj.Resource Is notificationclass)})
        Else
            manager.RequestSelection(New IDisplayableObject() {manager.FindObject(Of BacnetDisplayableResourceGroup)(Function(obj) obj.ResourceType Is (GetType(BacnetNotificationClassResource)))})
        End If
    End Sub
#End Region

End Class
End Namespace
