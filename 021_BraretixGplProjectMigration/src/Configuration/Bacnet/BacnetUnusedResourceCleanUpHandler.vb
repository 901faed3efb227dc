' Deletes BACnet resources that a migrated project carries but never uses, one resource family per
' registered action. The base constructor calls InitializationTypes, which maps each resource type
' to a clean-up method, and the base CleanUp later invokes each action with its type. Most
' families are trimmed only when the project holds exactly the platform's maximum number of that
' type, and then only unused resources whose name and settings still match their defaults. Each
' deletion raises m_RemovedResourceCount. Object-value and PID deletions also record a
' type-and-index key, which OnTaskManagerAddingTask uses to cancel matching delete tasks.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet
    Public Class BacnetUnusedResourceCleanUpHandler
        Inherits UnusedResourceCleanUpHandler


#Region "Fields"
        ''' <summary>
        ''' Keys of deleted object-value and PID resources, each built as the runtime type name
        ''' followed by the index. For example, "BacnetPidResource" with index 4 gives
        ''' "BacnetPidResource4". Entries accumulate for the lifetime of the handler.
        ''' </summary>
        Private m_DeletedResource As List(Of String)
#End Region

#Region "Constructor"

        ''' <summary>
        ''' MyBase.New runs InitializationTypes before the list below is assigned, so the
        ''' registrations must not touch m_DeletedResource; they only store delegates.
        ''' </summary>
        Public Sub New(ByVal project As Gpl.Model.Project)
            MyBase.New(project)
            m_DeletedResource = New List(Of String)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Runs from the base constructor. Each type may be registered only once, since
        ''' Dictionary.Add throws on a duplicate key.
        ''' </summary>
        Protected Overrides Sub InitializationTypes()

            CleanUpMethods.Add(GetType(BacnetObjectResource), AddressOf OnCleanUpObjectResource)
            CleanUpMethods.Add(GetType(BacnetTimerResource), AddressOf OnCleanUpTimerResource)
            CleanUpMethods.Add(GetType(BacnetCalendarResource), AddressOf OnCleanUpCalendarResource)
            CleanUpMethods.Add(GetType(BacnetScheduleResource), AddressOf OnCleanUpScheduleResource)
            CleanUpMethods.Add(GetType(BacnetMultiSensorResource), AddressOf OnCleanUpMultiSensorResource)
            ' A lambda adapts the parameterless OnCleanUpExternalPointResource to the Action(Of
            ' Type) signature; the type argument is discarded.
            CleanUpMethods.Add(GetType(BacnetExternalPointResource), Sub() OnCleanUpExternalPointResource())
            CleanUpMethods.Add(GetType(BacnetSmartVueModuleResource), AddressOf OnCleanUpSmartVueModuleResource)
            CleanUpMethods.Add(GetType(InternalVariableResource), AddressOf OnCleanUpInternalVariableResource)
        End Sub
        ''' <summary>
        ''' Deletes hidden object-value resources that have no users and keep their default
        ''' settings, and hidden PID resources that have no users. While the handler is attached,
        ''' delete tasks raised for these resources are cancelled.
        ''' </summary>
        Private Sub OnCleanUpObjectResource(ByVal value As System.Type)
            ' The handler is attached before any Delete so that delete tasks raised while deleting
            ' can be checked against m_DeletedResource. It is detached after both loops finish.
            AddHandler Me.Project.TaskManager.TaskAdding, AddressOf OnTaskManagerAddingTask
            For Each resource As BacnetObjectValueResource In Me.Project.ResourceManager.GetResources(GetType(BacnetObjectValueResource), True)
                ' An object value is deleted only when it is unused, forced non-visible, and still
                ' at its default COV, alarm and default-value settings.
                If Not HasResourceUsers(resource) AndAlso IsForceNonVisibility(resource) AndAlso Not AreBacnetObjectValuesChanged(resource) Then

                    m_RemovedResourceCount += 1
                    ' The key is recorded before Delete so that a task raised during the deletion
                    ' already finds it.
                    m_DeletedResource.Add(resource.[GetType]().Name & resource.Index)
                    resource.Delete()
                End If
            Next
            For Each resource As BacnetPidResource In Me.Project.ResourceManager.GetResources(GetType(BacnetPidResource), True)
                ' PID resources get no settings check; being unused and forced non-visible is
                ' enough.
                If Not HasResourceUsers(resource) AndAlso IsForceNonVisibility(resource) Then

                    m_RemovedResourceCount += 1
                    m_DeletedResource.Add(resource.[GetType]().Name & resource.Index)
                    resource.Delete()

                End If
            Next
            RemoveHandler Me.Project.TaskManager.TaskAdding, AddressOf OnTaskManagerAddingTask
        End Sub
        ''' <summary>
        ''' Cancels only DeleteResourceTask instances whose type name and index form a key recorded
        ''' during this clean-up; every other task passes through unchanged.
        ''' </summary>
        Private Sub OnTaskManagerAddingTask(ByVal sender As Object, ByVal e As Gpl.Model.TaskAddingEventArgs)
            Dim deleteTask As DeleteResourceTask = TryCast(e.Task, DeleteResourceTask)
            If deleteTask IsNot Nothing Then
                If m_DeletedResource.Contains(deleteTask.ResourceType.Name & deleteTask.ResourceIndex) Then
                    e.Canceled = True
                End If
            End If
        End Sub
        Private Function IsForceNonVisibility(ByVal resource As BacnetObjectResource) As Boolean
            Return resource.DeprecatedVisibility = DeprecatedVisibility.NonVisible
        End Function
        ''' <summary>
        ''' Returns True as soon as any value differs from its default: COV increment 1, minimum
        ''' send time 0, COV period 600, alarm enable absent or false, and default value 1 for
        ''' multi-state values or 0 otherwise. For example, a multi-state value with default value 0
        ''' counts as changed and is kept.
        ''' </summary>
        Private Function AreBacnetObjectValuesChanged(ByVal resource As BacnetObjectValueResource) As Boolean
            Try
                If resource.CovIncrement.Value <> 1 OrElse resource.CovMinSendTime.Value <> 0 OrElse resource.CovPeriod.Value <> 600 Then
                    Return True
                End If

                If CBool((resource.Properties.Contains("AlarmEnable") AndAlso CBool(resource.Properties("AlarmEnable").Value))) Then
                    Return True
                End If

                If resource.DefaultValue.Value <> If(TypeOf resource Is BacnetMultiStateValueResource, 1, CInt(0)) Then
                    Return True
                End If
            Catch ex As Exception
                Return True
            End Try

            Return False
        End Function

        Private Sub OnCleanUpTimerResource(ByVal value As System.Type)
            ' ToArray gives a fixed snapshot. Its length is compared to the platform maximum, and
            ' the loop walks it while resources are deleted.
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(BacnetTimerResource), True).ToArray()
            ' Timers are trimmed only when the project holds the full platform quota. With a
            ' maximum of 8 and 8 timers present the loop runs; with 7 present, nothing is deleted.
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetTimerResource)) = resources.Length) Then
                For Each resource As BacnetTimerResource In resources
                    If Not HasResourceUsers(resource) Then
                        ' The name test ignores trailing digits and spaces, so a timer still
                        ' carrying its numbered default name matches. The timer must also count up
                        ' with a seconds time base.
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                            resource.Direction.Value = Model.Configuration.Bacnet.TimerDirection.CountUp AndAlso
                            resource.TimeBase.Value = Model.Configuration.Bacnet.TimerBaseTime.Seconds Then

                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub

        Private Sub OnCleanUpCalendarResource(ByVal value As System.Type)
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(BacnetCalendarResource), True).ToArray()
            ' The same full-quota rule applies as for timers; calendars need only to be unused and
            ' to keep their default name.
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetCalendarResource)) = resources.Length) Then
                For Each resource As BacnetCalendarResource In resources
                    If Not HasResourceUsers(resource) Then
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) Then

                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub

        Private Sub OnCleanUpScheduleResource(ByVal value As System.Type)
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(BacnetScheduleResource), True).ToArray()
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetScheduleResource)) = resources.Length) Then
                For Each resource As BacnetScheduleResource In resources
                    If Not HasResourceUsers(resource) Then
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) Then
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub

        Private Sub OnCleanUpExternalPointResource()
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(BacnetExternalPointResource), True).ToArray()
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetExternalPointResource)) = resources.Length) Then
                For Each resource As BacnetExternalPointResource In resources
                    If Not HasResourceUsers(resource) Then
                        ' An external point also needs an Unassigned binding type to be removed.
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso resource.BindingType.Value = Model.Configuration.Bacnet.ExternalPointBindingType.Unassigned Then
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub
        Private Sub OnCleanUpMultiSensorResource(ByVal value As System.Type)
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(BacnetMultiSensorResource), True).ToArray()
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetMultiSensorResource)) = resources.Length) Then
                For Each resource As BacnetMultiSensorResource In resources
                    If Not HasResourceUsers(resource) Then
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso Not AreMultiSensorResourceValuesChanged(resource) Then
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' The defaults checked are zero sensor, remote and lux offsets, motion sensitivity 1,
        ''' sensor timeout 15 and remote timeout 20. Any other value keeps the resource.
        ''' </summary>
        Private Function AreMultiSensorResourceValuesChanged(ByVal resource As BacnetMultiSensorResource) As Boolean
            If resource.SensorTemperatureOffset.Value <> 0 OrElse
                resource.RemoteTemperatureOffset.Value <> 0 OrElse
                resource.LuxOffset.Value <> 0 Then
                Return True
            End If

            If resource.MotionSensitivity.Value <> 1 OrElse
                resource.SensorTimeout.Value <> 15 OrElse
                resource.RemoteTimeout.Value <> 20 Then
                Return True
            End If

            Return False

        End Function
        Private Sub OnCleanUpSmartVueModuleResource(ByVal value As System.Type)
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(BacnetSmartVueModuleResource), True).ToArray()
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetSmartVueModuleResource)) = resources.Length) Then
                For Each resource As BacnetSmartVueModuleResource In resources
                    If Not HasResourceUsers(resource) Then
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso Not AreSmartVueModuleResourceValuesChanged(resource) Then
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub
        Private Function AreSmartVueModuleResourceValuesChanged(ByVal resource As BacnetSmartVueModuleResource) As Boolean
            ' A model type above 0, or an enabled alarm, counts as a change.
            If CBool(resource.ModelType.Value > 0 OrElse (resource.Properties.Contains("AlarmEnable") AndAlso CBool(resource.Properties("AlarmEnable").Value))) Then
                Return True
            End If

            ' Only the first module object's COV settings are compared, against increment 1,
            ' period 300 and minimum send time 0. The period default here is 300, not the 600 used
            ' for object values.
            Dim mDOAndAlarmParameters As BacnetObjectAndAlarmParametersProperty = resource.ModuleObjects.Value(0)
            If mDOAndAlarmParameters.CovIncrement.Value <> 1 OrElse mDOAndAlarmParameters.CovPeriod.Value <> 300 OrElse mDOAndAlarmParameters.CovMinSendTime.Value <> 0 Then
                Return True
            End If

            Return False

        End Function
        Private Sub OnCleanUpInternalVariableResource(ByVal value As System.Type)
            Dim resources As ResourceUsageInfo() = Me.Project.ResourceManager.GetResources(GetType(InternalVariableResource), True).ToArray()
            If (Me.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(InternalVariableResource)) = resources.Length) Then
                For Each resource As InternalVariableResource In resources
                    If Not HasResourceUsers(resource) Then
                        ' Internal variables are removed only when they are not persisted and
                        ' their value is 0.
                        If IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                            Not resource.Persist.Value AndAlso
                            resource.Value.Value = 0 Then
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Checks the platform of the project held by the Project property, which is the project
        ''' CleanUp works on, not the argument.
        ''' </summary>
        Public Overrides Function IsProjectCompatible(ByVal project As Gpl.Model.Project) As Boolean
            Return TypeOf Me.Project.DevicePlatform Is BacnetPlatform
        End Function

#End Region

    End Class
End Namespace
