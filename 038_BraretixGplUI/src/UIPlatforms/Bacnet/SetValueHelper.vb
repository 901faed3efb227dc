' Runs the BACnet commands a user can issue against object resources: plain set, operator
' override, emergency override, and the matching "auto" release. The set and override paths share
' one private SetValues routine. It validates every resource, asks for the value once through a
' modal form seeded with the first resource, writes that value to each resource, and gathers any
' failures into one error message. The auto paths skip the form and write directly through the
' device's IBacnetService, either relinquishing a command priority or clearing OutOfService. The
' Is...Allowed functions decide whether a command may be offered, and IsValidConfiguration guards
' every write by opening the configuration view when a resource is not set up.
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Core
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Runtime
Imports System.Windows.Forms
Imports Braretix.Network.Data.Bacnet.Services
Imports NLog

Namespace UIPlatforms.Bacnet
    ''' <summary>
    ''' Holds no state: every member is Shared and works only on the application and resources
    ''' passed in, so the helpers can be called in any order.
    ''' </summary>
    Public Class SetValueHelper

        ''' <summary>
        ''' Plain set uses the Available16 priority and lets the form decide OutOfService.
        ''' </summary>
        Public Shared Function SetValue(application As GplApplication, resource As BacnetResource) As Boolean
            If TypeOf resource Is BacnetObjectResource Then
                Return SetValues(application, New ObjectResourcesInfo(resource), "Set", OutOfServiceCommand.UseFormValue, CommandPriority.Available16)
            Else
                ' Resources that are not object resources are refused silently, with no message.
                Return False
            End If
        End Function

        ''' <summary>
        ''' Wraps the single object resource so that it follows the same multi-resource path as
        ''' EmergencyOverrideValues.
        ''' </summary>
        Public Shared Function EmergencyOverrideValue(application As GplApplication, resource As BacnetResource) As Boolean
            If TypeOf resource Is BacnetObjectResource Then
                Return EmergencyOverrideValues(application, New ObjectResourcesInfo(resource))
            Else
                Return False
            End If
        End Function

        Public Shared Function EmergencyOverrideValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
            ' Writes at the ManualLifeSafety priority and passes UseReadValue to the form, so the
            ' user does not choose OutOfService.
            Return SetValues(application, action, "Emergency Override", OutOfServiceCommand.UseReadValue, CommandPriority.ManualLifeSafety)
        End Function

        ''' <summary>
        ''' A validation failure returns False. After validation the result is always True, because
        ''' an offline device or a non-object resource just skips the write.
        ''' </summary>
        Public Shared Function EmergencyAutoValue(application As GplApplication, resource As BacnetResource) As Boolean
            If Not IsValidConfiguration(application, resource) Then
                Return False
            Else
                Dim objectResource As BacnetObjectResource = GetBacnetObjectResource(resource)

                If objectResource IsNot Nothing Then
                    If IsDeviceOnline(application) Then
                        Dim bacnetService As IBacnetService = application.DevicePlatform.Device.GetService(Of IBacnetService)()
                        If objectResource.HasPriorityTable Then
                            ' Writing Nothing (the BACnet NULL) to PresentValue at
                            ' ManualLifeSafety relinquishes that slot of the priority array, so
                            ' the next lower active priority takes over.
                            bacnetService.WriteObjectProperty(objectResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue, Nothing, CommandPriority.ManualLifeSafety, -1, -1)
                        Else
                            ' Objects without a priority array are forced through OutOfService, so
                            ' clearing it hands the present value back to the object.
                            bacnetService.WriteObjectProperty(objectResource.GetObjectIdentifier(), PropertyIdentifier.OutOfService, False)
                        End If
                    End If
                End If

                Return True
            End If
        End Function

        Public Shared Function EmergencyAutoValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
            Return AutoValues(application, action, CommandPriority.ManualLifeSafety)
        End Function

        ''' <summary>
        ''' Returns True for a non-object resource, because setResult starts as True and nothing is
        ''' attempted.
        ''' </summary>
        Public Shared Function OverrideValue(application As GplApplication, resource As BacnetResource) As Boolean
            Dim objectResource As BacnetObjectResource = GetBacnetObjectResource(resource)
            Dim setResult As Boolean = True

            If objectResource IsNot Nothing Then
                setResult = OverrideValues(application, New ObjectResourcesInfo(objectResource))
            End If

            Return setResult
        End Function

        ''' <summary>
        ''' Chooses the OutOfService mode for an override. Hardware inputs and objects without a
        ''' priority array get OutOfServiceTrue. Every other object gets UseReadValue and is
        ''' commanded at a priority instead.
        ''' </summary>
        Private Shared Function GetOverrideCommand(resource As BacnetObjectResource) As OutOfServiceCommand
            If TypeOf resource Is BacnetHardwareInputResource OrElse Not resource.HasPriorityTable Then
                Return OutOfServiceCommand.OutOfServiceTrue
            Else
                Return OutOfServiceCommand.UseReadValue
            End If
        End Function

        Public Shared Function OverrideValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
            ' All selected resources must map to the same mode as the first, since one form
            ' applies one mode to all of them. For example, a hardware input (OutOfServiceTrue)
            ' mixed with a prioritised value object (UseReadValue) returns False without any UI.
            ' The list must not be empty, because index 0 is read first.
            Dim commmand As OutOfServiceCommand = GetOverrideCommand(action.Resources(0))

            For Each res As BacnetResource In action.Resources
                Dim objectResource As BacnetObjectResource = GetBacnetObjectResource(res)

                If commmand <> GetOverrideCommand(objectResource) Then
                    Return False
                End If
            Next

            ' Operator overrides are written at the ManualOperator priority.
            Return SetValues(application, action, "Override", commmand, CommandPriority.ManualOperator)
        End Function

        ''' <summary>
        ''' Works like EmergencyAutoValue, with the same validation and the same True result, but
        ''' relinquishes ManualOperator instead of ManualLifeSafety.
        ''' </summary>
        Public Shared Function AutoValue(application As GplApplication, resource As BacnetResource) As Boolean
            If Not IsValidConfiguration(application, resource) Then
                Return False
            Else
                Dim objectResource As BacnetObjectResource = GetBacnetObjectResource(resource)

                If objectResource IsNot Nothing Then
                    If IsDeviceOnline(application) Then
                        Dim bacnetService As IBacnetService = application.DevicePlatform.Device.GetService(Of IBacnetService)()
                        If objectResource.HasPriorityTable Then
                            bacnetService.WriteObjectProperty(objectResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue, Nothing, CommandPriority.ManualOperator, -1, -1)
                        Else
                            bacnetService.WriteObjectProperty(objectResource.GetObjectIdentifier(), PropertyIdentifier.OutOfService, False)
                        End If
                    End If
                End If

                Return True
            End If
        End Function

        ''' <summary>
        ''' GetBacnetObjectResource returns Nothing for non-object resources, so the references
        ''' differ and False is returned. Otherwise it forwards through the public two-argument
        ''' SetValues, which supplies the "Set" form name, UseFormValue and Available16.
        ''' </summary>
        Private Shared Function SetValue(application As GplApplication, resource As BacnetResource, formName As String, outOfService As OutOfServiceCommand, priority As CommandPriority) As Boolean

            Dim objectResource As BacnetObjectResource = GetBacnetObjectResource(resource)

            If resource IsNot objectResource Then
                Return False
            Else
                Return SetValues(application, New ObjectResourcesInfo(resource))
            End If
        End Function

        ''' <summary>
        ''' Shared engine for every form-based command. The empty check, the online check and the
        ''' configuration check of all resources run before the dialog, so the user never enters a
        ''' value that cannot be sent.
        ''' </summary>
        Private Shared Function SetValues(application As GplApplication, action As ObjectResourcesInfo, formName As String, outOfService As OutOfServiceCommand, priority As CommandPriority) As Boolean

            If action.Resources.Count = 0 Then
                Return False
            End If

            If application.DevicePlatform.DeviceIsOnline Then
                For Each res As AdvancedConfigurableResource In action.Resources
                    ' IsValidConfiguration may show a warning and open the configuration view, so
                    ' this loop stops at the first unconfigured resource and only one prompt
                    ' appears.
                    If Not IsValidConfiguration(application, res) Then
                        Return False
                    End If
                Next

                Dim lastError As Exception = Nothing
                Dim resourceNames As String = String.Empty

                Using setValueForm As New BacnetObjectSetValueForm()
                    setValueForm.Application = application
                    setValueForm.Owner = application.MainForm
                    setValueForm.FormName = formName
                    setValueForm.OutOfService = outOfService
                    setValueForm.SetPriority = CInt(priority)
                    ' One form serves the whole selection, and it is seeded with the first
                    ' resource only.
                    setValueForm.Resource = action.Resources(0)

                    ' Cancelling skips all writes; lastError stays Nothing, so the function
                    ' returns True.
                    If setValueForm.ShowDialog() = DialogResult.OK Then
                        Try
                            Cursor.Current = Cursors.WaitCursor

                            For Each res As AdvancedConfigurableResource In action.Resources
                                ' Online status is rechecked before each write because the device
                                ' can drop during a batch. Returning here still runs the Finally,
                                ' which restores the cursor and reports failures gathered so far,
                                ' and the Using disposes the form.
                                If Not IsDeviceOnline(application) Then
                                    MessageBox.Show("The device is actually offline, the data couldn't be sent to device.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return False
                                End If

                                Try
                                    ' The second argument tells the form whether more than one
                                    ' resource is being written.
                                    setValueForm.WriteValueToNetwork(res, action.Resources.Count > 1)
                                Catch ex As Exception
                                    ' Only the first failure's exception is kept, taken from
                                    ' GetBaseException, while every failing resource's description
                                    ' is appended. For example, if B and C fail, the message lists
                                    ' "B, C" and shows B's error.
                                    If lastError Is Nothing Then
                                        lastError = If(ex.GetBaseException() IsNot Nothing, ex.GetBaseException(), If(ex.InnerException IsNot Nothing, ex.InnerException, ex))
                                    End If

                                    resourceNames += action.GetResourceDescription(res) & ", "
                                End Try
                            Next
                        Finally
                            Cursor.Current = Cursors.Default

                            If lastError IsNot Nothing Then
                                ' TrimEnd removes the trailing separator, turning "B, C, " into
                                ' "B, C". Each {0} inserts a line break, giving a blank line
                                ' before the error text.
                                MessageBox.Show(String.Format("The operation failed on the following resources: {2}{0}{0} The last error was: {1}",
                                    Environment.NewLine, lastError.Message, resourceNames.TrimEnd(","c, " "c)),
                                    ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If

                        End Try
                    End If
                End Using

                ' Returns False only when at least one write threw; offline aborts have already
                ' returned False.
                Return lastError Is Nothing
            Else
                Return False
            End If
        End Function

        Private Shared Function SetValue(application As GplApplication, resource As BacnetObjectResource, formName As String, outOfService As OutOfServiceCommand, priority As CommandPriority) As Boolean
            Return SetValues(application, New ObjectResourcesInfo(resource), formName, outOfService, priority)
        End Function

        Public Shared Function SetValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
            Return SetValues(application, action, "Set", OutOfServiceCommand.UseFormValue, CommandPriority.Available16)
        End Function

        ''' <summary>
        ''' Operator-level release for a whole selection.
        ''' </summary>
        Public Shared Function AutoValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
            Return AutoValues(application, action, CommandPriority.ManualOperator)
        End Function

        ''' <summary>
        ''' Releases a command on each resource without a form. The priority must match the one the
        ''' override used, because a NULL write relinquishes only that slot of the priority array.
        ''' </summary>
        Private Shared Function AutoValues(application As GplApplication, action As ObjectResourcesInfo, command As CommandPriority) As Boolean
            Dim bacnetService As IBacnetService = application.DevicePlatform.Device.GetService(Of IBacnetService)()
            ' Without the service nothing can be written, so the user is told and no resource is
            ' touched.
            If bacnetService Is Nothing Then
                MessageBox.Show("Bacnet service is not accessible.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Else
                ' Every resource is validated before any write, so an unconfigured resource blocks
                ' the whole batch.
                For Each res As AdvancedConfigurableResource In action.Resources
                    If Not IsValidConfiguration(application, res) Then
                        Return False
                    End If
                Next

                Dim lastError As Exception = Nothing
                Dim resourceNames As String = String.Empty

                Try
                    Cursor.Current = Cursors.WaitCursor

                    ' The loop variable is typed BacnetObjectResource, so each entry is converted
                    ' as it is read.
                    For Each res As BacnetObjectResource In action.Resources
                        ' Rechecked per resource; returning here still runs the Finally below.
                        If Not application.DevicePlatform.DeviceIsOnline Then
                            MessageBox.Show("The device is actually offline, the 'Auto' command couldn't be sent to device.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        Else

                            Try
                                If res.HasPriorityTable Then
                                    ' Relinquishes the given priority on prioritised objects;
                                    ' objects without a priority array have OutOfService cleared
                                    ' instead.
                                    bacnetService.WriteObjectProperty(res.GetObjectIdentifier(), PropertyIdentifier.PresentValue, Nothing, CInt(command), -1, -1)
                                Else
                                    bacnetService.WriteObjectProperty(res.GetObjectIdentifier(), PropertyIdentifier.OutOfService, False)
                                End If
                            Catch ex As Exception
                                ' Same bookkeeping as SetValues: the first exception is kept and
                                ' every failing resource is named.
                                If lastError Is Nothing Then
                                    lastError = If(ex.GetBaseException() IsNot Nothing, ex.GetBaseException(), If(ex.InnerException IsNot Nothing, ex.InnerException, ex))
                                End If

                                resourceNames += action.GetResourceDescription(res) & ", "
                            End Try
                        End If
                    Next
                Finally
                    Cursor.Current = Cursors.Default

                    If lastError IsNot Nothing Then
                        MessageBox.Show(String.Format("The operation failed on the following resources: {2}{0}{0} The last error was: {1}",
                            Environment.NewLine, lastError.Message, resourceNames.TrimEnd(","c, " "c)),
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End Try

                ' True when no write threw, including when the selection is empty.
                Return lastError Is Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns False for a null application instead of throwing; most of the Is...Allowed
        ''' checks below go through it.
        ''' </summary>
        Private Shared Function IsDeviceOnline(application As GplApplication) As Boolean
            If application IsNot Nothing Then
                Return application.DevicePlatform.DeviceIsOnline
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The five resource types listed are never offered a plain set; every other resource needs
        ''' only an online device.
        ''' </summary>
        Public Shared Function IsSetAllowed(application As GplApplication, resource As BacnetObjectResource) As Boolean
            If TypeOf resource Is BacnetHardwareInputResource Then
                Return False
            ElseIf TypeOf resource Is BacnetPidResource Then
                Return False
            ElseIf TypeOf resource Is BacnetWirelessInputResource Then
                Return False
            ElseIf TypeOf resource Is BacnetVavDiffPressureResource Then
                Return False
            ElseIf TypeOf resource Is BacnetVavActuatorPositionResource Then
                Return False
            End If

            Return IsDeviceOnline(application)
        End Function

        ''' <summary>
        ''' Emergency override needs a non-null resource with a priority array, since it writes at
        ''' the ManualLifeSafety priority.
        ''' </summary>
        Public Shared Function IsEmergencyOverrideAllowed(application As GplApplication, resource As BacnetObjectResource) As Boolean
            If resource Is Nothing Then
                Return False
            Else
                If resource.HasPriorityTable() Then
                    Return IsDeviceOnline(application)
                Else

                    Return False
                End If
            End If
        End Function

        Public Shared Function IsPriorityArrayEditAllowed(application As GplApplication, resource As BacnetResource) As Boolean
            ' AndAlso short-circuits, so the cast runs only for object resources.
            Return TypeOf resource Is BacnetObjectResource AndAlso CType(resource, BacnetObjectResource).HasPriorityTable() AndAlso application.DevicePlatform.DeviceIsOnline
        End Function

        Public Shared Function IsOverrideAllowed(application As GplApplication, resource As BacnetResource) As Boolean
            ' Only value objects without a priority array are blocked. Other resources without
            ' one, such as hardware inputs, stay allowed and are overridden through
            ' OutOfServiceTrue by GetOverrideCommand.
            If TypeOf resource Is BacnetObjectValueResource AndAlso Not CType(resource, BacnetObjectValueResource).HasPriorityTable Then
                Return False
            End If


            Return IsDeviceOnline(application)
        End Function

        ''' <summary>
        ''' Acts like TryCast: other resource types yield Nothing rather than an exception.
        ''' </summary>
        Private Shared Function GetBacnetObjectResource(resource As BacnetResource) As BacnetObjectResource
            If TypeOf resource Is BacnetObjectResource Then
                Return CType(resource, BacnetObjectResource)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Guard run before every write. A null resource fails quietly. An unconfigured hardware
        ''' input, hardware output or multi-state value shows a warning, opens the configuration
        ''' view for that one resource, and fails. All other types pass.
        ''' </summary>
        Public Shared Function IsValidConfiguration(application As GplApplication, resource As BacnetResource) As Boolean
            If resource Is Nothing Then
                Return False
            End If

            If TypeOf resource Is BacnetHardwareInputResource Then
                ' Comparing with Nothing tests for the property's default value, which counts as
                ' not configured.
                If CType(resource, BacnetHardwareInputResource).SignalInterpretation.Value = Nothing Then
                    MessageBox.Show("Hardware input must be configured first.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' Expects the UI platform to be a BacnetUIPlatform; CType throws if it is not.
                    CType(application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {resource})
                    Return False
                End If
            ElseIf TypeOf resource Is BacnetHardwareOutputResource Then
                If CType(resource, BacnetHardwareOutputResource).SignalType.Value = Nothing Then
                    MessageBox.Show("Hardware output must be configured first.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    CType(application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {resource})
                    Return False
                End If
            ElseIf TypeOf resource Is BacnetMultiStateValueResource Then
                ' Multi-state values are checked through IEnumerationResource, and an inactive
                ' enumeration blocks writes.
                If Not CType(resource, Braretix.Gpl.Model.Configuration.Common.IEnumerationResource).IsEnumActive Then
                    MessageBox.Show("Enumeration must be configured first.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    CType(application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {resource})
                    Return False
                End If
            End If

            ' Reaching here means no configuration rule applied or every rule was met.
            Return True
        End Function
    End Class
End Namespace
