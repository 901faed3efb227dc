' Customizes the property editors shown for nLight profile resources in a dynamic configuration
' UI. It adds a "Select profile..." link beside the profile-name editor and a refresh button
' beside the in-sync-status editor. Each resource whose editor is customized goes into a shared
' set that drives two things: subscriptions to its mode changes, which refresh the tree selection,
' and the duplicate-name error text set when the container evaluates child errors. Both editor
' actions need the device online. Profile selection reads the device's profiles, shows a dialog,
' confirms duplicate names and writes the chosen profile into the resource.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Win
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.Misc
Imports Infragistics.Win

Namespace UIPlatforms.IP.NLight
    Public Class NLightProfileDynamicUICustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Holds the resources whose ModeProperty.ValueChanged is subscribed. The HashSet keeps a
        ''' resource from being subscribed twice when several of its editors are customized. It is
        ''' also the list walked when child errors are evaluated.
        ''' </summary>
        Private m_RegisteredResources As New HashSet(Of NLightProfileResource)

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
            ' This subscription is the counterpart of the RemoveHandler in Dispose. Both must use
            ' the same AddressOf target for the removal to match.
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End Sub

        Public Overrides Sub Dispose()
            If Not IsDisposed Then
                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

                ' ToList takes a copy because UnregisterResourceHandlers removes from the set, and
                ' removing from a HashSet while enumerating it would throw.
                For Each resource In m_RegisteredResources.ToList
                    UnregisterResourceHandlers(resource)
                Next
            End If

            ' The base Dispose is called on every call, even when this instance was already
            ' disposed.
            MyBase.Dispose()
        End Sub

        Private Sub OnEvaluateChildErrors(ByVal sender As Object, ByVal e As EventArgs)
            For Each resource In m_RegisteredResources
                Dim editor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resource.ProfileName)
                If editor IsNot Nothing Then
                    ' The error is cleared first so that a name which is no longer a duplicate
                    ' loses its earlier message. Resources whose profile-name editor is not found
                    ' are left untouched.
                    editor.CustomError = String.Empty

                    If resource.IsIdentifierAlreadyUsed Then
                        editor.CustomError = "Profile name already assigned to another profile."
                    End If
                End If
            Next
        End Sub

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns True only for the ProfileName and InSyncStatusProperty of an nLight profile
        ''' resource, and only when the container is not a
        ''' BacnetIPMultiplePropertyContainerConfiguration. All other properties get False.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            If TypeOf prop.Owner IsNot NLightProfileResource Then
                Return False
            End If

            Dim resource As NLightProfileResource = CType(prop.Owner, NLightProfileResource)
            ' Select Case True with Is compares by reference, so only those exact property
            ' instances match.
            Select Case True
                Case prop Is resource.ProfileName
                    Return TypeOf DynamicUIControl IsNot BacnetIPMultiplePropertyContainerConfiguration

                Case prop Is resource.InSyncStatusProperty
                    Return TypeOf DynamicUIControl IsNot BacnetIPMultiplePropertyContainerConfiguration

                Case Else
                    Return False
            End Select
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' When the notification returns False, nothing is customized and the resource is not
            ' registered either.
            If NotifyPropertyEditorCustomizing(prop, editor) = False Then
                Exit Sub
            End If

            Dim resource As NLightProfileResource = TryCast(prop.Owner, NLightProfileResource)
            If resource IsNot Nothing Then
                ' Registration happens before the property check, for any property of the resource
                ' that reaches this point. A repeated call for the same resource does nothing.
                RegisterResourceHandlers(resource)

                Select Case True
                    Case prop Is resource.ProfileName
                        CustomizeProfileNameEditor(prop, editor)
                    Case prop Is resource.InSyncStatusProperty
                        CustomizeInSyncStatusEditor(prop, editor)
                End Select
            End If
        End Sub

        Public Sub CustomizeProfileNameEditor(prop As ObjectProperty, editor As PropertyEditor)
            Dim resource As NLightProfileResource = CType(prop.Owner, NLightProfileResource)

            Dim lnk = New LinkLabel()
            lnk.AutoSize = True
            lnk.Cursor = Cursors.Hand
            lnk.Text = "Select profile..."
            lnk.Font = New Font("Tahoma", 8)
            lnk.LinkColor = Color.CornflowerBlue

            ' The lambda captures the resource read above, so the link always acts on the resource
            ' that owned the editor when it was customized.
            AddHandler lnk.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                      ShowProfileSelector(resource)
                                  End Sub

            editor.ExtraControls.Add(lnk)
        End Sub

        Public Sub CustomizeInSyncStatusEditor(prop As ObjectProperty, editor As PropertyEditor)
            Dim resource As NLightProfileResource = CType(prop.Owner, NLightProfileResource)

            Dim btn As New UltraButton

            btn.ShowFocusRect = False
            btn.ButtonStyle = UIElementButtonStyle.Popup
            ' Uses the button's current height for both sides, which gives a square button.
            btn.Size = New Size(btn.Height, btn.Height)
            btn.Appearance.Image = GplApplication.GetResourceImage("RepeatHS")
            AddHandler btn.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                      RefreshSyncStatus(resource)
                                  End Sub

            editor.ExtraControls.Add(btn)
        End Sub

        Private Sub RegisterResourceHandlers(resource As NLightProfileResource)
            If Not m_RegisteredResources.Contains(resource) Then
                m_RegisteredResources.Add(resource)

                AddHandler resource.ModeProperty.ValueChanged, AddressOf OnModeChanged
            End If
        End Sub

        Private Sub UnregisterResourceHandlers(resource As NLightProfileResource)
            If m_RegisteredResources.Contains(resource) Then
                m_RegisteredResources.Remove(resource)

                RemoveHandler resource.ModeProperty.ValueChanged, AddressOf OnModeChanged
            End If
        End Sub

        Private Sub OnModeChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            ' Reacts only when the root event's property is the ModeProperty of its own owning
            ' resource and the value really changed. Other events raised through the handler are
            ' ignored.
            If TypeOf e.RootEvent.Property.Owner Is NLightProfileResource _
                AndAlso e.RootEvent.Property Is DirectCast(e.RootEvent.Property.Owner, NLightProfileResource).ModeProperty _
                AndAlso e.RootEvent.ValueChanged Then
                DynamicUIControl.TreeManager.RefreshSelection()
            End If
        End Sub

        Private Sub RefreshSyncStatus(resource As NLightProfileResource)
            ' Assumes the tree manager is an IPResourceConfigurationManager; any other type makes
            ' the CType throw InvalidCastException.
            Dim project = CType(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project
            If Not project.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The Finally block restores the default cursor, including after a failed
            ' synchronization.
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim synchronizer = New Configuration.Synchronization.IP.NLight.NLightConfigurationSynchronizer(CType(project.DevicePlatform, IPPlatform), project)
                ' The synchronizer takes a list, so the single resource is wrapped in a
                ' one-element list.
                synchronizer.SynchronizeNLightProfileResourceConfigurations({resource}.ToList())
            Catch ex As Exception
                ' Errors are shown and logged but not rethrown, so a click never lets an exception
                ' escape into the UI event loop.
                MessageBox.Show("An error occured while reading from the device. The error was:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorManager.LogErrorBackgroundOnly(ex)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        Private Sub ShowProfileSelector(resource As NLightProfileResource)
            Dim project = CType(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project
            If Not project.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim availableProfiles = New NLightProfileInfoCollection
            Try
                ' A failed read is reported and logged, and ends the selection.
                availableProfiles.ReadFromDevice(project.DevicePlatform.Device)
            Catch ex As Exception
                OnNLightResourceUpdateError(ex)
                Exit Sub
            End Try

            ' An empty collection only produces a warning, and no dialog is opened.
            If availableProfiles.Count = 0 Then
                MessageBox.Show("No nLight profiles available.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Using dlg = New NLightProfileImportSelectionForm()
                dlg.Objects = availableProfiles.Cast(Of Object)().ToList()

                ' Finds the device profile whose name exactly equals the resource's current
                ' profile name (ordinal, case-sensitive). The result is Nothing when there is no
                ' match.
                Dim selectedInfo As NLightProfileInfo = availableProfiles.FirstOrDefault(Function(info As NLightProfileInfo) String.Equals(resource.ProfileName.Value, info.Name))
                ' In Auto mode the matching profile is both preselected and used as the filter. If
                ' nothing matches, the dialog opens with no filter and no preselection. In any
                ' other mode, the current name becomes the filter text and nothing is preselected.
                If resource.ModeProperty.Value = NLightResourceConfigurationMode.Auto Then
                    If selectedInfo IsNot Nothing Then
                        dlg.InitialFilter = selectedInfo.Name
                        dlg.SelectedObjects.Clear()
                        dlg.SelectedObjects.Add(selectedInfo)
                    End If
                Else
                    dlg.InitialFilter = resource.ProfileName.Value
                End If
                dlg.Owner = DynamicUIControl.FindForm

                ' Cancelling the dialog, or closing it without OK, leaves the resource unchanged.
                If dlg.ShowDialog(dlg.Owner) <> DialogResult.OK Then
                    Exit Sub
                End If

                If dlg.SelectedObjects.Count = 0 Then
                    Exit Sub
                End If

                ' Only the first selected object is applied, even if the dialog returned several.
                selectedInfo = CType(dlg.SelectedObjects(0), NLightProfileInfo)
                UpdateNLightResourceFromSelectedInfo(resource, selectedInfo)
            End Using
        End Sub

        Private Function AskForProfileSelectionConfirmation(resource As NLightProfileResource, selectedInfo As NLightProfileInfo) As Boolean
            ' Because of AndAlso, the question is asked only when the name is already used. Only a
            ' No answer returns False; a Yes, or an unused name, returns True.
            If resource.IsIdentifierAlreadyUsed(selectedInfo.Name) AndAlso MessageBox.Show("The selected profile is already assigned to another resource." & vbCrLf & vbCrLf & "Continue anyway?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                Return False
            End If

            Return True
        End Function

        Private Sub UpdateNLightResourceFromSelectedInfo(resource As NLightProfileResource, info As NLightProfileInfo)
            If AskForProfileSelectionConfirmation(resource, info) = False Then
                Exit Sub
            End If

            Try
                NLightResourceHelper.UpdateNLightProfileResourceFromProfileInfo(resource, info)
            Catch ex As InvalidConfigurationException
                ' An InvalidConfigurationException also marks the resource NotInSync before
                ' reporting. Any other exception is only reported, and the sync status is left as
                ' it was.
                resource.SetInSyncStatus(NLightConfigurationInSyncStatus.NotInSync)
                OnNLightResourceUpdateError(ex)
            Catch ex As Exception
                OnNLightResourceUpdateError(ex)
            End Try
        End Sub

        Private Sub OnNLightResourceUpdateError(ex As Exception)
            ' The same device-read message is used for failed profile reads and for failed
            ' resource updates. The exception text is appended, and the error is logged as well.
            MessageBox.Show("An error occured while reading from the device. The error was:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ErrorManager.LogErrorBackgroundOnly(ex)
        End Sub

    End Class
End Namespace
