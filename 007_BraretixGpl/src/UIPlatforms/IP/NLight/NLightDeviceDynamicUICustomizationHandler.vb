' Adds nLight-specific controls and validation to the property editors of a dynamic property UI.
' When asked to customize an editor, the handler takes only the unique-identifier and
' in-sync-status properties of an NLightDeviceResource. It attaches a link label or a refresh
' button to that editor and records the resource, so that mode changes and the container's
' child-error evaluation reach it. The link label opens a device picker filled from a list read
' from the online device, and the chosen device is written back through NLightResourceHelper after
' confirmation. The button resynchronizes just that resource, and Dispose detaches every handler
' recorded in the shared set.
Imports Braretix.Gpl.Configuration.Synchronization.IP.NLight
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime
Imports System.ComponentModel

Namespace UIPlatforms.IP.NLight

    ''' <summary>
    ''' Enhances the GUI of resources related to the nLight devices.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NLightDeviceDynamicUICustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Resources whose ModeProperty.ValueChanged is hooked by this handler. The set keeps each
        ''' resource at most once, and both error evaluation and Dispose iterate it.
        ''' </summary>
        Private m_RegisteredResources As New HashSet(Of NLightDeviceResource)

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
            ' Subscribed for the handler's whole lifetime and removed again in Dispose.
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End Sub

        Public Overrides Sub Dispose()
            If Not IsDisposed Then
                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
                ' ToList takes a copy because UnregisterResourceHandlers removes from the set
                ' inside the loop; enumerating the HashSet itself while it is modified would
                ' throw.
                For Each resource In m_RegisteredResources.ToList()
                    UnregisterResourceHandlers(resource)
                Next
            End If
            MyBase.Dispose()
        End Sub

        Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
            ' Validate identifier
            For Each resource In m_RegisteredResources
                ' Resources whose identifier editor is not currently displayed are skipped without
                ' touching any error.
                Dim editor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resource.UniqueIdentifier)
                If editor Is Nothing Then
                    Continue For
                End If

                ' The error is cleared first, so an identifier that was a duplicate loses its
                ' message once it becomes unique.
                editor.CustomError = String.Empty
                If resource.IsIdentifierAlreadyUsed() Then
                    editor.CustomError = "Identifier already assigned to another device."
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only two properties are claimed, and only when the container is not a
        ''' BacnetIPMultiplePropertyContainerConfiguration, so editing several resources together
        ''' gets no extra controls.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As PropertyEditor) As Boolean
            If TypeOf prop.Owner IsNot NLightDeviceResource Then
                Return False
            End If

            Dim resource As NLightDeviceResource = prop.Owner
            ' Select Case True tests each Case as a Boolean and takes the first that holds; here
            ' the property is matched by reference identity against the resource's own property
            ' objects.
            Select Case True
                Case prop Is resource.UniqueIdentifier
                    ' Hide UI if not single resource.
                    Return TypeOf DynamicUIControl IsNot BacnetIPMultiplePropertyContainerConfiguration

                Case prop Is resource.InSyncStatusProperty
                    ' Hide UI if not single resource.
                    Return TypeOf DynamicUIControl IsNot BacnetIPMultiplePropertyContainerConfiguration

                Case Else
                    Return False

            End Select
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As PropertyEditor)
            ' A False result from NotifyPropertyEditorCustomizing stops the customization before
            ' any handler is hooked.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then Return
            Dim resource = TryCast(prop.Owner, NLightDeviceResource)
            If resource Is Nothing Then Return

            ' Hook if not hooked yet.
            RegisterResourceHandlers(resource)

            ' Registration above runs for any nLight property passed in, even one that neither
            ' case matches; it does nothing for a resource that is already registered.
            Select Case True

                Case prop Is resource.UniqueIdentifier
                    ' Show UI
                    CustomizeUniqueIdentifierEditor(prop, editor)

                Case prop Is resource.InSyncStatusProperty
                    ' Show UI
                    CustomizeInSyncStatusEditor(prop, editor)

            End Select
        End Sub

        ''' <summary>
        ''' The label text follows the current mode and is updated later by RefreshSelectDeviceText
        ''' when the mode changes; a click opens the device selector for this resource.
        ''' </summary>
        Public Sub CustomizeUniqueIdentifierEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As PropertyEditor)
            Dim resource = DirectCast(prop.Owner, NLightDeviceResource)

            Dim label = New LinkLabel()
            label.AutoSize = True
            label.Cursor = Cursors.Hand
            label.Text = GetResourceModeSelectDeviceText(resource.ModeProperty.Value)
            label.Font = New Font("Tahoma", 8.0!)
            label.LinkColor = Color.CornflowerBlue

            ' The lambda captures resource, so each label stays bound to the resource it was
            ' created for.
            AddHandler label.Click, Sub(clickSender, clickEvent)
                                        ShowDeviceSelector(resource)
                                    End Sub

            ' Customize editor.
            editor.ExtraControls.Add(label)
        End Sub

        Public Sub CustomizeInSyncStatusEditor(prop As Braretix.Shared.Properties.ObjectProperty, editor As PropertyEditor)
            Dim resource = DirectCast(prop.Owner, NLightDeviceResource)

            Dim btn = New Infragistics.Win.Misc.UltraButton()
            btn.ShowFocusRect = False
            btn.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
            ' Setting the width to the button's current height makes the button square.
            btn.Size = New Size(btn.Height, btn.Height)
            btn.Appearance.Image = GplApplication.GetResourceImage("RepeatHS")

            AddHandler btn.Click, Sub(clickSender, clickEvent)
                                      RefreshDeviceStatus(resource)
                                  End Sub

            ' Customize editor.
            editor.ExtraControls.Add(btn)
        End Sub

        ''' <summary>
        ''' Relabels the LinkLabel added by CustomizeUniqueIdentifierEditor. It does nothing if the
        ''' identifier editor is not displayed or carries no such label.
        ''' </summary>
        Public Sub RefreshSelectDeviceText(resource As NLightDeviceResource)
            Dim editor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resource.UniqueIdentifier)

            If editor Is Nothing Then
                Return
            End If

            ' The exact type is compared, so a control derived from LinkLabel would not be
            ' matched.
            Dim label As LinkLabel = editor.ExtraControls _
                .FirstOrDefault(Function(c) c.GetType() Is GetType(LinkLabel))
            If label IsNot Nothing Then
                label.Text = GetResourceModeSelectDeviceText(resource.ModeProperty.Value)
            End If
        End Sub

        ''' <summary>
        ''' For example, Manual gives "Select identifier...", Auto gives "Import device...", and any
        ''' other mode gives "Select device...".
        ''' </summary>
        Public Function GetResourceModeSelectDeviceText(mode As NLightResourceConfigurationMode) As String
            ' Change the text on the customized editor.
            Select Case mode
                Case NLightResourceConfigurationMode.Manual
                    Return "Select identifier..."
                Case NLightResourceConfigurationMode.Auto
                    Return "Import device..."
                Case Else
                    Return "Select device..."
            End Select
        End Function

        Private Sub RegisterResourceHandlers(resource As NLightDeviceResource)
            ' Without this guard a second subscription would be added, and OnModeChanged would run
            ' twice for each change.
            If m_RegisteredResources.Contains(resource) Then Return
            m_RegisteredResources.Add(resource)

            AddHandler resource.ModeProperty.ValueChanged, AddressOf OnModeChanged
        End Sub

        Private Sub UnregisterResourceHandlers(resource As NLightDeviceResource)
            ' The guard keeps RemoveHandler from running for a resource that was never registered
            ' here.
            If Not m_RegisteredResources.Contains(resource) Then Return
            m_RegisteredResources.Remove(resource)

            RemoveHandler resource.ModeProperty.ValueChanged, AddressOf OnModeChanged
        End Sub

        Private Sub OnModeChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            ' Handle ModeProperty change, show identifier.
            Dim resource = TryCast(e.RootEvent.Property.Owner, NLightDeviceResource)
            If resource Is Nothing Then Return
            ' Reacts only when the root event's property is the mode property itself and its value
            ' actually changed. In that case the link text is refreshed and the tree selection is
            ' reloaded so the editors reflect the new mode.
            If e.RootEvent.Property Is resource.ModeProperty AndAlso e.RootEvent.ValueChanged Then
                RefreshSelectDeviceText(resource)
                DynamicUIControl.TreeManager.RefreshSelection()
            End If
        End Sub

        Private Sub RefreshDeviceStatus(resource As NLightDeviceResource)
            ' The tree manager must be an IPResourceConfigurationManager for this project lookup
            ' to succeed.
            Dim project = DirectCast(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project
            ' When the device is offline the user gets a message and nothing is read.
            If Not project.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' The wait cursor is restored in Finally whether the synchronization succeeds or
            ' throws.
            Cursor.Current = Cursors.WaitCursor
            Try
                ' Read device info from the device
                Dim synchronizer As New NLightConfigurationSynchronizer(project.DevicePlatform, project)
                ' The synchronizer takes a list, so the single resource is wrapped in a
                ' one-element list.
                synchronizer.SynchronizeNLightDeviceResourceConfigurations(New NLightDeviceResource() {resource}.ToList())
            Catch ex As Exception
                ' Failures are shown to the user and logged, not rethrown to the click handler.
                MessageBox.Show("An error occured while reading from the device. The error was:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorManager.LogErrorBackgroundOnly(ex)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        Private Sub ShowDeviceSelector(resource As NLightDeviceResource)
            Dim project = DirectCast(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project
            If Not project.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' A read failure goes through OnNLightDeviceResourceUpdateError, which reports and
            ' logs it the same way as update failures.
            Dim deviceInfoList = New NLightDeviceInfoCollection()
            ' A failed read is reported and logged, and ends the selection.
            Try
                deviceInfoList.ReadFromDevice(project.DevicePlatform.Device)
            Catch ex As Exception
                ' Case for the devices having a bad Manifest.
                OnNLightDeviceResourceUpdateError(ex)
                Return
            End Try

            ' An empty device list ends with a warning, and the selection dialog is never shown.
            If deviceInfoList.Count = 0 Then
                MessageBox.Show("No nLight devices available.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Using selectionForm = New NLightDeviceImportSelectionForm()
                selectionForm.Objects = deviceInfoList.Cast(Of Object).ToList()

                ' Finds the device whose identifier equals the resource's current identifier; only
                ' Auto mode uses it for pre-selection.
                Dim deviceInfo As NLightDeviceInfo = deviceInfoList.FirstOrDefault(Function(d) String.Equals(resource.UniqueIdentifier.Value, d.Identifier))
                ' In Auto mode the filter is the matched device's model, or the resource's own
                ' model when there is no match, and a matched device is pre-selected. Every other
                ' mode filters by the current identifier text.
                If resource.ModeProperty.Value = NLightResourceConfigurationMode.Auto Then
                    If deviceInfo Is Nothing Then
                        selectionForm.InitialFilter = resource.Model.Value
                    Else
                        selectionForm.InitialFilter = deviceInfo.Model
                        selectionForm.SelectedObjects.Clear()
                        selectionForm.SelectedObjects.Add(deviceInfo)
                    End If
                Else
                    selectionForm.InitialFilter = resource.UniqueIdentifier.Value
                End If

                selectionForm.Owner = DynamicUIControl.FindForm()

                ' Cancelling or closing the dialog leaves the resource unchanged.
                If selectionForm.ShowDialog(selectionForm.Owner) <> DialogResult.OK Then
                    ' Cancel change
                    Return
                End If

                If Not selectionForm.SelectedObjects.Any() Then
                    Return
                End If

                ' If several objects are selected, only the first one is applied.
                deviceInfo = selectionForm.SelectedObjects.First()

                UpdateNLightDeviceResourceFromSelectedDeviceInfo(resource, deviceInfo)
            End Using
        End Sub

        ''' <summary>
        ''' Returns False when the user declines either prompt. The duplicate-identifier prompt
        ''' appears in every mode. The overwrite prompt appears only in Auto mode, and a set model
        ''' takes precedence over existing points, so at most one overwrite message is shown.
        ''' </summary>
        Private Function AskForDeviceSelectionConfirmation(resource As NLightDeviceResource, selectedDevice As NLightDeviceInfo) As Boolean
            If resource.IsIdentifierAlreadyUsed(selectedDevice.Identifier) Then
                Dim res = MessageBox.Show("The selected device is already assigned to another resource." & vbCrLf & vbCrLf &
                                              "Continue anyway?", ApplicationInformation.ApplicationName,
                                          MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If res = DialogResult.No Then
                    Return False
                End If
            End If

            ' Ask for confirmation only if we override a device that has a description
            If resource.ModeProperty.Value = NLightResourceConfigurationMode.Auto Then

                Dim message = String.Empty
                If Not String.IsNullOrEmpty(resource.Model.Value) Then
                    message = "The selected device model seems to be already configured." &
                              "  Selecting a device while in Auto configuration mode will load its configuration from the device." &
                              Environment.NewLine & Environment.NewLine &
                              "Do you want to continue?"
                ElseIf resource.GetObjects().Count > 0 Then
                    message = "The selected device already has points configured." &
                              "  Selecting a device while in Auto configuration mode will load its configuration from the device." &
                              Environment.NewLine & Environment.NewLine &
                              "Do you want to continue?"
                End If

                ' An empty message means there is nothing to overwrite, so no prompt is shown.
                If Not String.IsNullOrEmpty(message) AndAlso
                        MessageBox.Show(message, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Return False
                End If
            End If

            Return True
        End Function

        Private Sub UpdateNLightDeviceResourceFromSelectedDeviceInfo(resource As NLightDeviceResource, deviceInfo As NLightDeviceInfo)
            If Not AskForDeviceSelectionConfirmation(resource, deviceInfo) Then
                Return
            End If

            Try
                NLightResourceHelper.UpdateNLightDeviceResourceFromDeviceInfo(resource, deviceInfo, GetXmlReadOptionsApplicableToDeviceSelection(resource))
            Catch exInvalidConfig As InvalidConfigurationException
                ' An invalid configuration also marks the resource NotInSync before it is
                ' reported; any other exception is only reported and logged.
                resource.SetInSyncStatus(NLightConfigurationInSyncStatus.NotInSync)
                OnNLightDeviceResourceUpdateError(exInvalidConfig)
            Catch ex As Exception
                OnNLightDeviceResourceUpdateError(ex)
            End Try
        End Sub

        Private Function GetXmlReadOptionsApplicableToDeviceSelection(resource As NLightDeviceResource) As NLightDeviceXmlReadOptions
            ' Allow model change only in auto mode, because when user selects a device
            ' in manual mode they are in control of changing the mode to auto.
            Dim readOptions = New NLightDeviceXmlReadOptions()
            If resource.ModeProperty.Value = NLightResourceConfigurationMode.Auto Then
                readOptions.AllowModelChanges = True
            End If
            Return readOptions
        End Function

        ''' <summary>
        ''' Shared by device-list read failures and resource update failures. It shows the message
        ''' and then logs the exception in the background.
        ''' </summary>
        Private Sub OnNLightDeviceResourceUpdateError(ex As Exception)
            MessageBox.Show("An error occured while reading from the device. The error was:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ErrorManager.LogErrorBackgroundOnly(ex)
        End Sub
    End Class
End Namespace
