Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Runtime

''' <summary>
''' Set, override and auto commands sent to the BACnet objects of an IP controller, for the
''' object actions of the IP platform extensions. Every resource of the selection must be an
''' IBacnetObjectInfoProvider.
''' </summary>
Public NotInheritable Class BacnetIPSetValueHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Plain set: the operator chooses the priority (when the object has a priority array) and
    ''' out of service.
    ''' </summary>
    Public Shared Function SetValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
        Return SetValues(application, action, BacnetIPSetObjectValueForm.DefaultFormName, OutOfServiceCommand.UseFormValue, 0)
    End Function

    ''' <summary>
    ''' Overrides are written at ManualOperator priority. The override method is taken from the
    ''' first resource, and a selection mixing both methods returns False without any message.
    ''' </summary>
    Public Shared Function OverrideValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
        Dim command As OutOfServiceCommand = GetOverrideCommand(action.Resources(0))

        For Each res As AdvancedConfigurableResource In action.Resources
            If command <> GetOverrideCommand(res) Then
                Return False
            End If
        Next

        Return SetValues(application, action, "Override", command, CommandPriority.ManualOperator)
    End Function

    ''' <summary>
    ''' Releases the ManualOperator slot of the priority array (a NULL write), or clears out of
    ''' service on an object without a priority array.
    ''' </summary>
    Public Shared Function AutoValues(application As GplApplication, action As ObjectResourcesInfo) As Boolean
        For Each res As AdvancedConfigurableResource In action.Resources
            If Not IsValidConfiguration(application, res) Then
                Return False
            End If
        Next

        Dim lastError As Exception = Nothing
        Dim resourceNames As String = String.Empty

        Try
            Cursor.Current = Cursors.WaitCursor

            For Each res As AdvancedConfigurableResource In action.Resources
                ' Checked before each write, so a device dropping offline stops the loop partway.
                If Not application.DevicePlatform.DeviceIsOnline Then
                    MessageBox.Show("The device is actually offline, the 'Auto' command couldn't be sent to device.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                Dim objectInfo As IBacnetObjectInfoProvider = DirectCast(res, IBacnetObjectInfoProvider)
                Try
                    If objectInfo.HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectType) Then
                        BacnetIPObjectPropertyHelper.WriteObjectProperty(objectInfo, PropertyIdentifier.PresentValue, Nothing, CommandPriority.ManualOperator, -1, -1)
                    Else
                        BacnetIPObjectPropertyHelper.WriteObjectProperty(objectInfo, PropertyIdentifier.OutOfService, False, -1, -1, -1)
                    End If
                Catch ex As Exception
                    If lastError Is Nothing Then
                        lastError = ex.GetBaseException()
                    End If
                    resourceNames += action.GetResourceDescription(res) & ", "
                End Try
            Next
        Finally
            Cursor.Current = Cursors.Default
            ShowFailures(lastError, resourceNames)
        End Try

        Return lastError Is Nothing
    End Function

    ''' <summary>
    ''' Hardware inputs and objects without a priority array are overridden through out of
    ''' service; the others are commanded from the value read back.
    ''' </summary>
    Private Shared Function GetOverrideCommand(resource As AdvancedConfigurableResource) As OutOfServiceCommand
        If TypeOf resource Is BacnetIPHardwareInputResource OrElse Not DirectCast(resource, IBacnetObjectInfoProvider).HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectType) Then
            Return OutOfServiceCommand.OutOfServiceTrue
        Else
            Return OutOfServiceCommand.UseReadValue
        End If
    End Function

    ''' <summary>
    ''' The form is set up from the first resource; the value entered is written to every
    ''' resource. Offline or an empty selection returns False before any form is shown.
    ''' </summary>
    Private Shared Function SetValues(application As GplApplication, action As ObjectResourcesInfo, formName As String, outOfService As OutOfServiceCommand, priority As Integer) As Boolean
        If action.Resources.Count = 0 OrElse Not application.DevicePlatform.DeviceIsOnline Then
            Return False
        End If

        For Each res As AdvancedConfigurableResource In action.Resources
            If Not IsValidConfiguration(application, res) Then
                Return False
            End If
        Next

        Dim lastError As Exception = Nothing
        Dim resourceNames As String = String.Empty

        Using setValueForm As New BacnetIPSetObjectValueForm()
            setValueForm.Application = application
            setValueForm.Owner = application.MainForm
            setValueForm.FormName = formName
            setValueForm.OutOfService = outOfService
            setValueForm.SetPriority = priority
            setValueForm.Resource = DirectCast(action.Resources(0), IBacnetObjectInfoProvider)

            If setValueForm.ShowDialog() = DialogResult.OK Then
                Try
                    Cursor.Current = Cursors.WaitCursor

                    For Each res As AdvancedConfigurableResource In action.Resources
                        If Not application.DevicePlatform.DeviceIsOnline Then
                            MessageBox.Show("The device is actually offline, the data couldn't be sent to device.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If

                        Try
                            setValueForm.WriteValueToNetwork(DirectCast(res, IBacnetObjectInfoProvider), action.Resources.Count > 1)
                        Catch ex As Exception
                            If lastError Is Nothing Then
                                lastError = ex.GetBaseException()
                            End If
                            resourceNames += action.GetResourceDescription(res) & ", "
                        End Try
                    Next
                Finally
                    Cursor.Current = Cursors.Default
                    ShowFailures(lastError, resourceNames)
                End Try
            End If
        End Using

        Return lastError Is Nothing
    End Function

    ''' <summary>
    ''' An unconfigured object is refused: the user is warned and its configuration is opened.
    ''' </summary>
    Private Shared Function IsValidConfiguration(application As GplApplication, resource As AdvancedConfigurableResource) As Boolean
        If DirectCast(resource, IBacnetObjectInfoProvider).IsOperableConfiguration() Then
            Return True
        End If

        MessageBox.Show(String.Format("{0} must be configured first.", resource.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        application.UIPlatform.ShowResourceConfiguration(resource)
        Return False
    End Function

    Private Shared Sub ShowFailures(lastError As Exception, resourceNames As String)
        If lastError IsNot Nothing Then
            MessageBox.Show(String.Format("The operation failed on the following resources: {2}{0}{0} The last error was: {1}",
                Environment.NewLine, lastError.Message, resourceNames.TrimEnd(","c, " "c)),
                ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

End Class
