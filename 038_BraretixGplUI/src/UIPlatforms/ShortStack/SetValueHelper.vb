' Writes values to device resources in three ways: a value typed into a form, an override, or an
' automatic value. It also decides which of these actions a resource allows. Set and override
' share one private routine. It validates every resource, pauses the variable subscription manager
' while a modal form is open, writes each resource in turn, then restarts the manager. Automatic
' writes skip both the form and the pause. Tree-node values follow the same stop, edit, write and
' restart pattern. In every write loop a failing resource is collected so the loop goes on, and
' all failures are reported in one message at the end.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Configuration.ShortStack.Variables
Imports System.Threading

Namespace UIPlatforms.ShortStack
    Friend Class SetValueHelper
        ''' <summary>
        ''' Returns False when any resource fails validation, before anything is shown. Returns True
        ''' without writing when the device is offline. Otherwise it returns whether every write
        ''' succeeded, so a cancelled form also yields True. An early False return inside the loop
        ''' still runs the Finally block, which restores the cursor and restarts the manager.
        ''' </summary>
        Private Shared Function SetValues(application As GplApplication, info As ObjectResourcesInfo, formName As String, valueMode As ObjectValueMode) As Boolean
            For Each r In info.Resources
                If Not IsValidConfiguration(application, r) Then
                    Return False
                End If
            Next

            If IsDeviceOnline(application) Then
                Dim subscriptionManager = application.ProjectManager.Project.VariableManager.GetSubscriptionManager(Of ShortStackVariableSubscriptionManager)()
                Dim stopTask As Task(Of Boolean) = Nothing
                ' The stop is started asynchronously so the form can open without waiting. When
                ' the manager was not running, stopTask stays Nothing, which later also means the
                ' manager is not restarted.
                If subscriptionManager.IsRunning Then
                    stopTask = subscriptionManager.StopAsync()
                End If

                Dim ex As Exception = Nothing
                Dim resourceNames As String = String.Empty
                Using setDialog As New ShortStackObjectSetValueForm
                    Try
                        setDialog.Application = application
                        setDialog.Owner = application.MainForm
                        setDialog.FormName = formName
                        ' The form is configured from the first resource only, and the value it
                        ' holds is then written to every resource in the list.
                        setDialog.Resource = info.Resources(0)
                        setDialog.ValueMode = valueMode

                        If setDialog.ShowDialog() = DialogResult.OK Then
                            Cursor.Current = Cursors.WaitCursor
                            ' A stop that does not finish within about two seconds is only logged,
                            ' and the write goes ahead anyway.
                            If Not WaitTaskCompletion(stopTask, TimeSpan.FromSeconds(2)) Then
                                ErrorManager.LogMessageBackgroundOnly(String.Format("Warning: Failed to stop polling manager within 2 seconds before executing {0} and it is possible that the value was not set correctly.", setDialog.Text.ToLower()), setDialog.Text, MessageSeverity.Warning)
                            End If
                            For Each r In info.Resources
                                ' The device is checked again before each write because it can
                                ' drop offline while the form is open.
                                If Not IsDeviceOnline(application) Then
                                    MessageBox.Show("The device is actually offline, the data couldn't be sent to device.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return False
                                End If
                                Try
                                    ' The second argument is True whenever more than one resource
                                    ' is being written.
                                    setDialog.WriteValueToNetwork(r, info.Resources.Count > 1)
                                Catch exp As Exception
                                    If ex Is Nothing Then
                                        ' Only the first failure's exception is kept, and it is
                                        ' reduced to its innermost exception. Later failures only
                                        ' add their description to the list.
                                        ex = If(exp.GetBaseException() IsNot Nothing, exp.GetBaseException, If(exp.InnerException IsNot Nothing, exp.InnerException, exp))
                                    End If
                                    ' Each description is appended with a trailing ", ". For
                                    ' failures A and B the list becomes "A, B, ", which the
                                    ' TrimEnd below turns into "A, B".
                                    resourceNames += info.GetResourceDescription(r) & ", "
                                End Try
                            Next
                        End If
                    Finally
                        Cursor.Current = Cursors.Default
                        If ex IsNot Nothing Then
                            MessageBox.Show(String.Format("The operation failed on the following resources: {2}{0}{0} The last error was: {1}", Environment.NewLine, ex.Message, resourceNames.TrimEnd(",", " ")), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        ' The manager is restarted only if this routine stopped it and it is still
                        ' enabled.
                        If stopTask IsNot Nothing AndAlso subscriptionManager.Enabled Then
                            subscriptionManager.Start()
                        End If
                    End Try
                End Using

                Return (ex Is Nothing)
            End If

            Return True
        End Function

        ''' <summary>
        ''' The single-resource and list variants both use the "Set" form name with the form's own
        ''' value. The override variants below use "Override" with ManualModeTrue.
        ''' </summary>
        Public Shared Function SetValue(application As GplApplication, resource As ShortStackResource) As Boolean
            Return SetValues(application, New ObjectResourcesInfo(resource), "Set", ObjectValueMode.UseFormValue)
        End Function

        Public Shared Function SetValues(application As GplApplication, info As ObjectResourcesInfo) As Boolean
            Return SetValues(application, info, "Set", ObjectValueMode.UseFormValue)
        End Function

        Public Shared Function OverrideValue(application As GplApplication, resource As ShortStackResource) As Boolean
            Return SetValues(application, New ObjectResourcesInfo(resource), "Override", ObjectValueMode.ManualModeTrue)
        End Function

        Public Shared Function OverrideValues(application As GplApplication, info As ObjectResourcesInfo) As Boolean
            Return SetValues(application, info, "Override", ObjectValueMode.ManualModeTrue)
        End Function

        Public Shared Function AutoValue(application As GplApplication, resource As ShortStackResource) As Boolean
            Return AutoValues(application, New ObjectResourcesInfo(resource))
        End Function

        ''' <summary>
        ''' No form and no subscription pause here. The online check happens per resource, so an
        ''' offline device returns False at the first resource, while an empty list returns True.
        ''' </summary>
        Public Shared Function AutoValues(application As GplApplication, info As ObjectResourcesInfo) As Boolean
            For Each r In info.Resources
                If Not IsValidConfiguration(application, r) Then
                    Return False
                End If
            Next

            Dim ex As Exception = Nothing
            Dim resourceNames As String = String.Empty
            Try
                Cursor.Current = Cursors.WaitCursor

                For Each r In info.Resources
                    If Not IsDeviceOnline(application) Then
                        MessageBox.Show("The device is actually offline, the data couldn't be sent to device.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                    Try
                        ' Resources that are not INetworkVariableModifiableValue are skipped
                        ' without counting as a failure.
                        If TypeOf r Is INetworkVariableModifiableValue Then
                            Dim network = CType(r, INetworkVariableModifiableValue)
                            If TypeOf r Is ShortStackObjectResource Then
                                ' Object resources are rewritten through the modify helper with
                                ' the value from Read(True) and a False flag. Other modifiable
                                ' resources are written 0 with a False flag.
                                ShortStackObjectResourceModifyHelper.Write(CType(application.DevicePlatform, ShortStackPlatform), CType(network, ShortStackObjectResource), network.Read(True), False)
                            Else
                                network.Write(0, False)
                            End If
                        End If
                    Catch exp As Exception
                        If ex Is Nothing Then
                            ex = If(exp.GetBaseException() IsNot Nothing, exp.GetBaseException, If(exp.InnerException IsNot Nothing, exp.InnerException, exp))
                        End If
                        resourceNames += info.GetResourceDescription(r) & ", "
                    End Try
                Next
            Finally
                Cursor.Current = Cursors.Default

                If ex IsNot Nothing Then
                    MessageBox.Show(String.Format("The operation failed on the following resources: {2}{0}{0} The last error was: {1}", Environment.NewLine, ex.Message, resourceNames.TrimEnd(",", " ")), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
            Return (ex Is Nothing)
        End Function

        ''' <summary>
        ''' A Nothing application counts as offline.
        ''' </summary>
        Private Shared Function IsDeviceOnline(application As GplApplication) As Boolean
            If application IsNot Nothing Then
                Return application.DevicePlatform.DeviceIsOnline
            End If
            Return False
        End Function

        ''' <summary>
        ''' Set is offered only for object resources that are not hardware inputs or outputs, and
        ''' only while the device is online.
        ''' </summary>
        Public Shared Function IsSetAllowed(application As GplApplication, resource As ShortStackResource) As Boolean
            If Not TypeOf resource Is ShortStackObjectResource Then
                Return False
            End If

            If TypeOf resource Is ShortStackHardwareInputResource OrElse TypeOf resource Is ShortStackHardwareOutputResource Then
                Return False
            End If

            Return IsDeviceOnline(application)
        End Function

        ''' <summary>
        ''' Emergency override is unconditionally unavailable.
        ''' </summary>
        Public Shared Function IsEmergencyOverrideAllowed(application As GplApplication, resource As ShortStackResource) As Boolean
            'As a first iteration, we do not know the use case so we simply set the feature to false.
            Return False
        End Function

        ''' <summary>
        ''' Select Case True takes the first matching case. Nothing and the two VAV resource types
        ''' match empty cases, so result stays False for them. Every other resource needs the
        ''' modifiable interface and an online device.
        ''' </summary>
        Public Shared Function IsOverrideAllowed(application As GplApplication, resource As ShortStackResource) As Boolean
            Dim result As Boolean = False

            Select Case True
                Case resource Is Nothing
                Case TypeOf resource Is ShortStackVavActuatorPositionResource
                Case TypeOf resource Is ShortStackVavDiffPressureResource

                Case Else
                    result = TypeOf resource Is INetworkVariableModifiableValue AndAlso IsDeviceOnline(application)
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Returns the resource cast to ShortStackObjectResource, or Nothing for any other resource
        ''' type.
        ''' </summary>
        Private Shared Function GetShortStackObjectResource(resource As ShortStackResource) As ShortStackObjectResource
            If TypeOf resource Is ShortStackObjectResource Then
                Return CType(resource, ShortStackObjectResource)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A Nothing resource fails silently. A disconnected hardware input or an unassigned
        ''' hardware output shows a warning and opens that resource's configuration view. Callers
        ''' stop at the first invalid resource, so at most one view opens per call.
        ''' </summary>
        Private Shared Function IsValidConfiguration(application As GplApplication, resource As ShortStackResource) As Boolean
            If resource Is Nothing Then
                Return False
            End If

            If TypeOf resource Is ShortStackHardwareInputResource AndAlso CType(resource, ShortStackHardwareInputResource).SignalInterpretation.Value = InputSignalInterpretation.Disconnected Then
                MessageBox.Show("Hardware input must be configured first.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                DirectCast(application.UIPlatform, ShortStackUIPlatform).ShowResourceConfiguration(resource)
                Return False
            End If


            If TypeOf resource Is ShortStackHardwareOutputResource AndAlso CType(resource, ShortStackHardwareOutputResource).SignalType.Value = OutputSignalType.Unassigned Then
                MessageBox.Show("Hardware output must be configured first.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                DirectCast(application.UIPlatform, ShortStackUIPlatform).ShowResourceConfiguration(resource)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Shows the first node's root field value in a form. On OK, the edited raw value is copied
        ''' to every node's root field and each node is saved. On cancel, each node's changes are
        ''' cancelled. Returns True only when every save succeeded, and False on cancel, on going
        ''' offline, or on any failure. Unlike SetValues, it neither validates resources nor checks
        ''' the device before opening the form.
        ''' </summary>
        Public Shared Function SetTreeNodeBaseValue(application As GplApplication, nvResource As ShortStackResource, nodes As List(Of ILonDataObject)) As Boolean
            Dim subscriptionManager = application.ProjectManager.Project.VariableManager.GetSubscriptionManager(Of ShortStackVariableSubscriptionManager)()
            Dim stopTask As Task(Of Boolean) = Nothing
            ' The list must hold at least one node, since the first node supplies the value the
            ' form edits.
            Dim nv = nodes(0)
            If subscriptionManager.IsRunning Then
                stopTask = subscriptionManager.StopAsync()
            End If

            Using setDialog As New SetTreeNodeBaseValueForm
                Dim ex As Exception = Nothing
                Dim resourceNames As String = String.Empty
                Try
                    setDialog.Application = application
                    setDialog.Resource = nvResource
                    setDialog.Owner = application.MainForm
                    ' The first node is refreshed before its root field node is given to the form
                    ' as the starting value.
                    nv.Refresh()
                    setDialog.Value = nv.RootFieldNode
                    If setDialog.ShowDialog() = DialogResult.OK Then
                        Cursor.Current = Cursors.WaitCursor
                        If Not WaitTaskCompletion(stopTask, TimeSpan.FromSeconds(2)) Then
                            ErrorManager.LogMessageBackgroundOnly(String.Format("Warning: Failed to stop polling manager within 2 seconds before executing {0} and it is possible that the value was not set correctly.", setDialog.Text.ToLower()), setDialog.Text, MessageSeverity.Warning)
                        End If
                        ' This loop reuses the nv variable declared above, so after it finishes nv
                        ' refers to the last node.
                        For Each nv In nodes
                            If Not application.DevicePlatform.DeviceIsOnline Then
                                MessageBox.Show("The device is actually offline, the data couldn't be sent to device again.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                            Try
                                nv.RootFieldNode.RawValue = setDialog.EditedNode.RawValue
                                nv.Save()
                            Catch exp As Exception
                                If ex Is Nothing Then
                                    ex = If(exp.GetBaseException() IsNot Nothing, exp.GetBaseException, If(exp.InnerException IsNot Nothing, exp.InnerException, exp))
                                End If
                                ' Failures are listed by node name rather than by resource
                                ' description.
                                resourceNames += nv.Name & ", "
                            End Try
                        Next

                        ' True is returned only when every node was saved.
                        Return (ex Is Nothing)
                    Else
                        For Each nv In nodes
                            nv.Cancel()
                        Next
                    End If
                Finally
                    Cursor.Current = Cursors.Default
                    If ex IsNot Nothing Then
                        MessageBox.Show(String.Format("The operation failed on the following nv: {2}{0}{0} The last error was: {1}", Environment.NewLine, ex.Message, resourceNames.TrimEnd(",", " ")), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    If stopTask IsNot Nothing AndAlso subscriptionManager.Enabled Then
                        subscriptionManager.Start()
                    End If
                End Try
            End Using

            ' Reached only when the form was cancelled.
            Return False
        End Function

        ''' <summary>
        ''' A Nothing task counts as completed, so callers that never stopped the manager pass
        ''' straight through. The calling thread is blocked in 300 ms sleeps, so the wait can
        ''' overshoot. With a 2 s timeout, checks fall at 0, 300 and so on up to 1800 ms, and one
        ''' more sleep ends at about 2100 ms. IsCompleted is also True for a faulted or cancelled
        ''' task, and the task's Boolean result is never inspected.
        ''' </summary>
        Private Shared Function WaitTaskCompletion(task As Task, timeout As TimeSpan) As Boolean
            If Not task Is Nothing Then
                Dim maxEndTime = DateTime.Now.AddMilliseconds(timeout.TotalMilliseconds)
                While Not task.IsCompleted AndAlso (DateTime.Now < maxEndTime)
                    Thread.Sleep(300)
                End While
                Return task.IsCompleted
            End If
            Return True
        End Function

    End Class
End Namespace
