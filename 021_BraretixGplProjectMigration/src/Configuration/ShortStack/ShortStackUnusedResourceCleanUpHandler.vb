' Deletes ShortStack configuration resources that have no users and still carry their default
' display name and default settings. InitializationTypes pairs each resource type with a handler
' in the inherited CleanUpMethods. Each handler reads all resources of its kinds from
' Project.ResourceManager, deletes those that pass its checks, and adds one to the inherited
' m_RemovedResourceCount for each deletion. Most handlers act only when the number of resources of
' a kind equals the platform maximum for that kind. After the items are removed,
' CleanUpCommonResource deletes shared group resources whose group no longer holds any item.
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration.ShortStack

    ''' <summary>
    ''' IsProjectCompatible limits this handler to ShortStack projects. HasResourceUsers,
    ''' IsNameEquivalent, CleanUpMethods and the removal counter are used here but defined outside
    ''' this file.
    ''' </summary>
    Public Class ShortStackUnusedResourceCleanUpHandler
        Inherits UnusedResourceCleanUpHandler

        Public Sub New(project As Model.Project)
            ' The handlers below read the project passed here through the Project member.
            MyBase.New(project)
        End Sub

        ''' <summary>
        ''' Pairs each resource type with the handler that cleans it. The object value and object
        ''' constant handlers each cover three concrete kinds, and the network variable handler
        ''' covers input and output kinds, so one entry per family is enough.
        ''' </summary>
        Protected Overrides Sub InitializationTypes()
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackObjectValueResource), AddressOf OnCleanUpObjectValueResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackTimerResource), AddressOf OnCleanUpTimerResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackCalendarResource), AddressOf OnCleanUpCalendarResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackScheduleResource), AddressOf OnCleanUpScheduleResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource), AddressOf OnCleanUpMultiSensorResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackObjectConstantResource), AddressOf OnCleanUpObjectConstantResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableResource), AddressOf OnCleanUpNetworkVariableResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartVueModuleResource), AddressOf OnCleanUpSmartVueModuleResource)
            ' InternalVariableResource comes from the general configuration namespace, not the
            ' ShortStack one, but it is cleaned here with the same rules.
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.InternalVariableResource), AddressOf OnCleanUpInternalVariableResource)
            CleanUpMethods.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackPidResource), AddressOf OnCleanUpPidResource)
        End Sub

        ''' <summary>
        ''' Cleans boolean, enum and numeric value resources. For each kind it deletes unused,
        ''' default-named items whose DefaultValue is 0, then prunes the matching common group
        ''' resources.
        ''' </summary>
        Private Sub OnCleanUpObjectValueResource(value As Type)

            Dim resourceTypes() As Type = New Type() {GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanValueResource),
                                                       GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackEnumValueResource),
                                                       GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNumericValueResource)}

            For Each resourceType In resourceTypes
                Dim resourceUsages() = Project.ResourceManager.GetResources(resourceType, True).ToArray()

                ' Items are deleted only when this kind is at its platform maximum. For example,
                ' with a maximum of 10 and 9 existing items, none of this kind is touched.
                If (Project.DevicePlatform.GetMaximumNumberOfResource(resourceType) = resourceUsages.Length) Then
                    For Each resourceUsage In resourceUsages
                        Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackObjectValueResource)
                        ' All three conditions must hold. A resource that is referenced, renamed,
                        ' or has a nonzero DefaultValue is kept.
                        If (Not HasResourceUsers(resource) AndAlso
                            IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                            resource.DefaultValue.Value = 0) Then
                            resource.Delete()
                            m_RemovedResourceCount += 1
                        End If
                    Next
                End If
            Next

            ' The group pruning runs for all three kinds, whether or not the per-item deletion
            ' above ran. It queries the resources again, so groups are judged on what is left. The
            ' third argument is the group size passed to CleanUpCommonResource.
            CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanValueCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanValueResource), 124)
            CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNumericValueCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNumericValueResource), 7)
            CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackEnumValueCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackEnumValueResource), 27)

        End Sub

        ''' <summary>
        ''' Maps each remaining item to a group by integer-dividing its Index by numberPerGroup. It
        ''' then deletes every common resource whose own Index matches no occupied group. If no
        ''' items of resourceType exist, every common resource of commonResourceType is deleted.
        ''' </summary>
        Private Sub CleanUpCommonResource(commonResourceType As Type, resourceType As Type, numberPerGroup As Integer)

            ' Used as a set. Only the keys are read, and assigning True again for the same group
            ' just overwrites the entry.
            Dim resourceGroupIndexList = New Dictionary(Of Integer, Boolean)

            Dim resourceUsages() = Project.ResourceManager.GetResources(resourceType, True).ToArray()
            For Each resourceUsage In resourceUsages
                Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackResource)
                ' Example with numberPerGroup 7: items at indexes 0, 3 and 15 give groups 0, 0 and
                ' 2. A common resource with Index 1 is then deleted, while those with Index 0 and
                ' 2 are kept.
                Dim resourceGroupIndex = resource.Index \ numberPerGroup
                resourceGroupIndexList(resourceGroupIndex) = True
            Next

            Dim commonResourceUsages() = Project.ResourceManager.GetResources(commonResourceType, True).ToArray()
            For Each commonResourceUsage In commonResourceUsages
                Dim commonResource = CType(commonResourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackResource)
                ' The common resource's Index is compared directly with the group numbers, so
                ' common resource n stands for items n*numberPerGroup through
                ' n*numberPerGroup+numberPerGroup-1.
                If (Not resourceGroupIndexList.ContainsKey(commonResource.Index)) Then
                    commonResource.Delete()
                    m_RemovedResourceCount += 1
                End If
            Next

            resourceGroupIndexList.Clear()
        End Sub

        ''' <summary>
        ''' Cleans boolean, enum and numeric constant resources. Unlike the other handlers, it
        ''' deletes unused, default-named items whose InitialValue is 0 without first comparing the
        ''' count to the platform maximum.
        ''' </summary>
        Private Sub OnCleanUpObjectConstantResource(value As Type)

            Dim resourceTypes() As Type = New Type() {GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanConstantResource),
                                                       GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackEnumConstantResource),
                                                       GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNumericConstantResource)}

            For Each resourceType In resourceTypes
                Dim resourceUsages() = Project.ResourceManager.GetResources(resourceType, True).ToArray()
                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackObjectConstantResource)
                    If (Not HasResourceUsers(resource) AndAlso
                        IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                        resource.InitialValue.Value = 0) Then
                        resource.Delete()
                        m_RemovedResourceCount += 1
                    End If
                Next
            Next

            ' The boolean constant group size comes from the platform, so Project.DevicePlatform
            ' is cast to ShortStackPlatform. That cast succeeds for any project that
            ' IsProjectCompatible accepts. The enum and numeric kinds use fixed group sizes.
            CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanConstantCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanConstantResource), Braretix.Gpl.Model.Configuration.ShortStack.ShortStackBooleanConstantCommonResource.GetNumberOfValuesPerGroup(CType(Project.DevicePlatform, Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform)))
            CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackEnumConstantCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackEnumConstantResource), 31)
            CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNumericConstantCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNumericConstantResource), 7)
        End Sub

        ''' <summary>
        ''' Deletes unused, default-named timers that count up in seconds, but only when the timer
        ''' count equals the platform maximum.
        ''' </summary>
        Private Sub OnCleanUpTimerResource(value As Type)

            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackTimerResource), True).ToArray()

            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackTimerResource)) = resourceUsages.Length) Then
                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackTimerResource)
                    ' A timer is kept if its direction is not CountUp or its time base is not
                    ' Seconds, even when nothing uses it and its name is the default.
                    If (Not HasResourceUsers(resource) AndAlso
                                IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                                resource.Direction.Value = Braretix.Gpl.Model.Configuration.ShortStack.TimerDirection.CountUp AndAlso
                                resource.TimeBase.Value = Braretix.Gpl.Model.Configuration.ShortStack.TimerBaseTime.Seconds) Then
                        m_RemovedResourceCount += 1
                        resource.Delete()
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Handles network variable inputs and outputs separately. Each kind is checked against its
        ''' own platform maximum, so one kind can be cleaned while the other is left alone.
        ''' </summary>
        Private Sub OnCleanUpNetworkVariableResource(value As Type)

            Dim resourceTypes() As Type = New Type() {GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableInputResource),
                                                       GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableOutputResource)}

            For Each resourceType In resourceTypes
                Dim resourceUsages() = Project.ResourceManager.GetResources(resourceType, True).ToArray()

                If (Project.DevicePlatform.GetMaximumNumberOfResource(resourceType) = resourceUsages.Length) Then
                    For Each resourceUsage In resourceUsages
                        Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableResource)
                        ' AreNetworkVariableResourceValuesChanged holds the per-direction
                        ' defaults. A resource is deleted only when that function reports no
                        ' change.
                        If (Not HasResourceUsers(resource) AndAlso
                            IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                            Not AreNetworkVariableResourceValuesChanged(resource)) Then
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns True as soon as any setting differs from the expected default for the resource's
        ''' direction. Anything that is not an input resource is treated as an output.
        ''' </summary>
        Private Function AreNetworkVariableResourceValuesChanged(resource As Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableResource) As Boolean
            ' Any exception while reading the settings counts as a change, so a resource whose
            ' values cannot be read is kept rather than deleted.
            Try
                If (TypeOf resource Is Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableInputResource) Then
                    Dim resourceInput = CType(resource, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableInputResource)
                    ' An input matches the defaults only with CovPeriod 0, Mode StandardNvi, and
                    ' either no DefaultOutput or a scalar DefaultOutput value of 0.
                    If (resourceInput.CovPeriod.Value <> 0) Then
                        Return True
                    End If
                    If (resourceInput.Mode.Value <> Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableInputMode.StandardNvi) Then
                        Return True
                    End If
                    If (resourceInput.DefaultOutput IsNot Nothing) Then
                        ' A structured default value cannot be compared with 0 as a scalar, so its
                        ' presence alone counts as a change.
                        If (TypeOf (resourceInput.DefaultOutput.ValueNode) Is Braretix.Network.Data.Lon.Drf.StructureTreeNode) Then
                            Return True
                        End If
                        If (resourceInput.DefaultOutput.ValueNode.Value <> 0) Then
                            Return True
                        End If
                    End If

                Else
                    ' The cast assumes every non-input resource here is an output. Any other type
                    ' makes the cast throw, and the Catch then reports a change.
                    Dim resourceOutput = CType(resource, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableOutputResource)
                    ' Output defaults are CovPeriod 600, CovMinSendTime 10 and CovIncrement 0. For
                    ' example, an output with CovPeriod 300 is reported as changed and kept.
                    If (resourceOutput.CovPeriod.Value <> 600) Then
                        Return True
                    End If
                    If (resourceOutput.CovMinSendTime.Value <> 10) Then
                        Return True
                    End If
                    If (resourceOutput.CovIncrement.Value <> 0) Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                Return True
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Calendars have no value checks. When the count is at the platform maximum, every unused,
        ''' default-named calendar is deleted.
        ''' </summary>
        Private Sub OnCleanUpCalendarResource(value As Type)

            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackCalendarResource), True).ToArray()
            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackCalendarResource)) = resourceUsages.Length) Then
                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackCalendarResource)
                    If (Not HasResourceUsers(resource) AndAlso
                        IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay())) Then
                        m_RemovedResourceCount += 1
                        resource.Delete()
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Schedules follow the same rule as calendars: at the platform maximum, every unused,
        ''' default-named one is deleted.
        ''' </summary>
        Private Sub OnCleanUpScheduleResource(value As Type)

            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackScheduleResource), True).ToArray()
            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackScheduleResource)) = resourceUsages.Length) Then
                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackScheduleResource)
                    If (Not HasResourceUsers(resource) AndAlso
                        IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay())) Then
                        m_RemovedResourceCount += 1
                        resource.Delete()
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Deletes unused, default-named multi-sensors whose settings are all at their defaults.
        ''' The common resource pruning also runs only when the count is at the platform maximum.
        ''' </summary>
        Private Sub OnCleanUpMultiSensorResource(value As Type)

            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource), True).ToArray()
            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource)) = resourceUsages.Length) Then

                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource)
                    If (Not HasResourceUsers(resource) AndAlso
                            IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                            Not AreMultiSensorResourceValuesChanged(resource)) Then
                        m_RemovedResourceCount += 1
                        resource.Delete()
                    End If
                Next

                ' A group size of 1 gives each multi-sensor index its own common resource. Common
                ' resource n survives only if a multi-sensor with Index n remains.
                CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource), 1)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when any listed multi-sensor setting differs from its default, and False
        ''' only when all match.
        ''' </summary>
        Private Function AreMultiSensorResourceValuesChanged(resource As Braretix.Gpl.Model.Configuration.ShortStack.ShortStackMultiSensorResource) As Boolean
            ' Every listed offset must be 0 for the resource to count as unchanged.
            If (resource.SensorTemperatureOffset.Value <> 0 OrElse
                resource.LuxOffset.Value <> 0 OrElse
                resource.RemoteTemperatureOffset.Value <> 0 OrElse
                resource.SensorTemperatureOffset.Value <> 0) Then
                Return True
            End If

            ' The default motion sensitivity is 1. Any other value keeps the resource.
            If (resource.MotionSensitivity.Value <> 1) Then
                Return True
            End If

            ' The default timeouts are 15 for the sensor and 20 for the remote. For example, a
            ' SensorTimeout of 30 keeps the resource.
            If (resource.SensorTimeout.Value <> 15 OrElse
                resource.RemoteTimeout.Value <> 20) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Deletes unused, default-named modules whose ModelType is 0, then prunes the common
        ''' resources in groups of four. Both steps run only when the module count is at the
        ''' platform maximum.
        ''' </summary>
        Private Sub OnCleanUpSmartVueModuleResource(value As Type)

            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartVueModuleResource), True).ToArray()
            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartVueModuleResource))) = resourceUsages.Length Then

                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartVueModuleResource)
                    If (Not HasResourceUsers(resource) AndAlso
                            IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                            resource.ModelType.Value = 0) Then
                        m_RemovedResourceCount += 1
                        resource.Delete()
                    End If
                Next

                ' With a group size of 4, modules at indexes 0 to 3 share common resource 0 and
                ' indexes 4 to 7 share common resource 1. A common resource is deleted once no
                ' module in its range remains.
                CleanUpCommonResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartVueModuleCommonResource), GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackSmartVueModuleResource), 4)
            End If
        End Sub

        ''' <summary>
        ''' At the platform maximum, an internal variable is deleted only when it has no users,
        ''' keeps its default name, does not persist and has a value of 0.
        ''' </summary>
        Private Sub OnCleanUpInternalVariableResource(value As Type)

            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.InternalVariableResource), True).ToArray()
            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.InternalVariableResource)) = resourceUsages.Length) Then
                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.InternalVariableResource)
                    If (Not HasResourceUsers(resource) AndAlso
                                IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                                resource.Persist.Value = False AndAlso
                                resource.Value.Value = 0) Then
                        m_RemovedResourceCount += 1
                        resource.Delete()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Deletes unused, default-named PID resources whose tuning values all equal the defaults.
        ''' The handler acts only when the PID count is at the platform maximum.
        ''' </summary>
        Private Sub OnCleanUpPidResource(value As Type)
            Dim resourceUsages() = Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackPidResource), True).ToArray()

            If (Project.DevicePlatform.GetMaximumNumberOfResource(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackPidResource)) = resourceUsages.Length) Then
                For Each resourceUsage In resourceUsages
                    Dim resource = CType(resourceUsage, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackPidResource)
                    ' A PID with no Parameters or no Parameters.ValueNode is always kept, because
                    ' the tuning values below are not read for it.
                    If (Not HasResourceUsers(resource) AndAlso
                        IsNameEquivalent(resource.Name, resource.GetDefaultNameToDisplay()) AndAlso
                        resource.Parameters IsNot Nothing AndAlso
                        resource.Parameters.ValueNode IsNot Nothing) Then

                        ' hasValueChanged stays True, so each ElseIf test below is true exactly
                        ' when that setting differs from its default.
                        Dim hasValueChanged As Boolean = True
                        ' The first setting found different selects an empty branch, and the
                        ' resource survives. The defaults are ProportionalBand 4, IntegralTime 300
                        ' and 0 for every other listed setting.
                        If (hasValueChanged = (resource.ProportionalBand.Value <> 4)) Then
                        ElseIf (hasValueChanged = (resource.IntegralTime.Value <> 300)) Then
                        ElseIf (hasValueChanged = (resource.DerivativeTime.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.Deadband.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.Bias.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.DerivativeTime.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.RampTime.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.SaturationTime.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.ReverseAction.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.SaturationTimeLowLimitEnable.Value <> 0)) Then
                        ElseIf (hasValueChanged = (resource.SaturationTimeHighLimitEnable.Value <> 0)) Then
                        Else
                            ' This point is reached only when every listed comparison found the
                            ' default value.
                            m_RemovedResourceCount += 1
                            resource.Delete()
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only projects on a ShortStackPlatform qualify. The constant handler's cast of
        ''' DevicePlatform depends on this.
        ''' </summary>
        Public Overrides Function IsProjectCompatible(project As Model.Project) As Boolean
            Return TypeOf project.DevicePlatform Is Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform
        End Function


    End Class

End Namespace
