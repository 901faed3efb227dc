' Adds a plus button and a "Configure..." link next to the editor of an IP alarm's notification
' class property. The plus button creates the first free notification class resource, adds it to
' the project and points the alarm at that resource's index. The link selects that resource in the
' object tree, or its resource group if no such resource exists. Each customized editor is stored
' in a dictionary together with its alarm and controls. The value-changed handler uses that entry
' to toggle the link, and the editor's Disposed event or Dispose uses it to unhook handlers.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.Misc
Imports Braretix.Gpl.UI

''' <summary>
''' Handles the extra IP controls for alarm notification class link.
''' </summary>
Public Class IPDynamicUIAlarmNotificationLinkCustomizationHandler
    Inherits DynamicUICustomizationHandler

    ''' <summary>
    ''' Ties one customized editor to the alarm it edits and the two controls added beside it; the
    ''' value-changed handler reads the link back from here.
    ''' </summary>
    Private Class EditorCustomizationInfo

        Public Property Alarm As BacnetIPAlarm
        Public Property AddButton As UltraButton
        Public Property ConfigureLink As LinkLabel

    End Class

    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

    Public Overrides Sub Dispose()
        ' The IsDisposed guard makes a second call do nothing; handlers are removed before the
        ' dictionary is cleared because the loop needs its entries.
        If Not IsDisposed Then
            ' Unhook event handlers etc.
            For Each kvp In CustomizedEditorInfos
                UnregisterEditorCustomizationHandlers(kvp.Key, kvp.Value)
            Next

            CustomizedEditorInfos.Clear()

            MyBase.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Resolved on each access through the tree manager, which must be a DisplayableResourceManager
    ''' or the cast throws; used to find, create and look up notification class resources.
    ''' </summary>
    Private ReadOnly Property ResourceManager As ResourceManager
        Get
            Return DirectCast(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager
        End Get
    End Property

    ' One font shared by every "Configure..." link.
    Private Shared ReadOnly s_LinkFont As New Font("Tahoma", 8)

    ''' <summary>
    ''' Keyed by editor; entries are added by CustomizePropertyEditor and removed when that editor
    ''' is disposed or when this handler is disposed.
    ''' </summary>
    Private m_CustomizedEditorInfos As New Dictionary(Of PropertyEditor, EditorCustomizationInfo)
    Private ReadOnly Property CustomizedEditorInfos As Dictionary(Of PropertyEditor, EditorCustomizationInfo)
        Get
            Return m_CustomizedEditorInfos
        End Get
    End Property

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        Dim alarmData = TryCast(prop.Owner, BacnetIPAlarm)

        If alarmData Is Nothing Then
            Return False
        End If

        ' Reference comparison: only the alarm's own NotificationClass property qualifies, not any
        ' other property of the same alarm.
        Return prop Is alarmData.NotificationClass
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        ' See if customizing this property editor is required.
        If NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim alarmData = TryCast(prop.Owner, BacnetIPAlarm)

            If alarmData IsNot Nothing Then
                ' Add button for adding the notification class (extra control)
                Dim addBtn As New UltraButton()
                addBtn.ShowFocusRect = False
                addBtn.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Flat
                addBtn.Appearance.Image = GplApplication.GetApplicationImage("Plus")
                ' Square button whose sides are the button's default height less 2 pixels, e.g. a
                ' height of 23 gives 21 by 21.
                addBtn.Size = New Size(addBtn.Height - 2, addBtn.Height - 2)
                ' The lambda captures this alarm and editor, so each button acts on the row it was
                ' created for.
                AddHandler addBtn.Click, Sub(ByVal clickSender As Object, ByVal clickEvent As System.EventArgs)
                                             Me.AddAlarmNotificationClass(alarmData, editor)
                                         End Sub
                editor.ExtraControls.Add(addBtn)

                ' Link for configuring the notification class (extra control)
                Dim configLink As New LinkLabel()
                configLink.AutoSize = True
                configLink.Cursor = Cursors.Hand
                configLink.Text = "Configure..."
                configLink.Font = s_LinkFont
                configLink.LinkColor = Color.CornflowerBlue
                ' A negative value means no notification class is linked, so Configure starts
                ' disabled; 0 is a valid resource index and enables it.
                configLink.Enabled = alarmData.NotificationClass.Value >= 0
                AddHandler configLink.Click, Sub(ByVal clickSender As Object, ByVal clickEvent As EventArgs)
                                                 Me.ConfigureAlarmNotificationClass(alarmData)
                                             End Sub
                editor.ExtraControls.Add(configLink)

                ' Setup customization info and event handlers
                Dim info As New EditorCustomizationInfo() With {.Alarm = alarmData,
                                                                .AddButton = addBtn,
                                                                .ConfigureLink = configLink}

                ' Dictionary.Add throws if the same editor is customized twice; the entry must
                ' exist before the ValueChanged handler can find this link.
                CustomizedEditorInfos.Add(editor, info)
                RegisterEditorCustomizationHandlers(editor, info)
            End If
        End If
    End Sub

    Private Sub RegisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
        AddHandler customizationInfo.Alarm.NotificationClass.ValueChanged, AddressOf OnAlarmNotificationClassChanged
        AddHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(ByVal editor As PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
        RemoveHandler customizationInfo.Alarm.NotificationClass.ValueChanged, AddressOf OnAlarmNotificationClassChanged
        RemoveHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
    End Sub

    ''' <summary>
    ''' One handler serves every customized editor, so it matches the changed property against each
    ''' editor's bound property and stops at the first match, applying the same &gt;= 0 rule as the
    ''' initial link state.
    ''' </summary>
    Private Sub OnAlarmNotificationClassChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Search for the editor matching the property
        For Each editor In CustomizedEditorInfos.Keys
            ' Enable or disable the action link based upon the new value
            If editor.BoundProperty Is e.RootEvent.Property Then
                CustomizedEditorInfos(editor).ConfigureLink.Enabled = (e.RootEvent.NewValue >= 0)
                Exit Sub
            End If
        Next    ' editor
    End Sub

    ''' <summary>
    ''' Sender is the disposed editor; if it was never tracked or was already removed, nothing
    ''' happens.
    ''' </summary>
    Private Sub OnCustomizedEditorsDisposed(ByVal sender As Object, ByVal e As EventArgs)
        Dim editorInfo As EditorCustomizationInfo = Nothing

        ' Find the customization info related to the raised event and unregister event handlers
        CustomizedEditorInfos.TryGetValue(sender, editorInfo)

        If editorInfo IsNot Nothing Then
            UnregisterEditorCustomizationHandlers(sender, editorInfo)
            CustomizedEditorInfos.Remove(sender)    ' The editor is disposing, no longer managed
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the resource is created and added before the editor refreshes its value
    ''' source, and only then is the property set, so the editor already lists the new index.
    ''' Setting the value raises ValueChanged, which enables the Configure link. E.g. if index 3 is
    ''' the first free one, a resource numbered 3 is created and NotificationClass becomes 3.
    ''' </summary>
    Private Sub AddAlarmNotificationClass(ByVal alarm As BacnetIPAlarm, ByVal editor As PropertyEditor)
        ' Find next unused resource
        Dim newNumber As Integer = ResourceManager.GetFirstResourceIndex(GetType(BacnetIPNotificationClassResource), True)

        ' Create new resource
        Dim newResource = ResourceManager.Project.DevicePlatform.CreateResource(GetType(BacnetIPNotificationClassResource), newNumber)

        ' Add to project
        ResourceManager.AddResourceInfo(newResource)

        ' Update valuesource for the property editor.
        editor.RefreshValue()

        ' Link newly created resource object
        alarm.NotificationClass.Value = newNumber
    End Sub

    ''' <summary>
    ''' Looks up the resource whose index equals the property value; if found its tree node is
    ''' selected, otherwise the notification class group node is selected so a resource can be
    ''' created there.
    ''' </summary>
    Private Sub ConfigureAlarmNotificationClass(ByVal alarm As BacnetIPAlarm)
        ' Select the resource in the UI
        Dim resource = DirectCast(ResourceManager.GetResourceInfo(GetType(BacnetIPNotificationClassResource), alarm.NotificationClass.Value), BacnetIPNotificationClassResource)

        If resource IsNot Nothing Then
            DynamicUIControl.TreeManager.RequestSelection({DynamicUIControl.TreeManager.FindObject(Of DisplayableResource)(Function(obj) obj.Resource Is resource)})
        Else
            ' There exists no such resource, we open the notification group for resource group "creating"
            DynamicUIControl.TreeManager.RequestSelection({DynamicUIControl.TreeManager.FindObject(Of IPDisplayableResourceGroup)(Function(obj) obj.ResourceType Is GetType(BacnetIPNotificationClassResource))})
        End If
    End Sub

End Class
