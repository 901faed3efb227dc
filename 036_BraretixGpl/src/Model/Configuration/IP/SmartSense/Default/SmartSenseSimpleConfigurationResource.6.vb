' Decides which properties of a SmartSense simple configuration resource are browsable and which
' are operational, by queuing attribute additions instead of setting attributes directly. Every
' method acquires a PropertyAttributeBatchUpdateScope on the resource and queues a
' BrowsableAttribute or OperationalAttribute through its BatchUpdater. The attribute is chosen
' from the ConfigurationAction and, for Assign, from the matching Show flag and the setpoint limit
' mode. UpdateOperationalStates runs the per-property updates inside one outer scope, while each
' helper also acquires its own scope, so a helper can be called alone; Acquire decides how nested
' scopes combine. Only Assign can enable a property here, and every other action disables it.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.SmartSense.Default
Partial Public Class SmartSenseSimpleConfigurationResource
    Inherits SmartSenseConfigurationResource

    ''' <summary>
    ''' Queues the Browsable state of ShowTechnicianMenu. It is browsable only when the action is
    ''' Assign and IsShowTechnicianMenuBrowsable returns True; every other combination queues
    ''' Browsable(False).
    ''' </summary>
    Private Sub UpdateShowTechnicianMenuBrowsableState(action As ConfigurationAction)
        ' The Using block disposes the scope even if queuing throws, so this method's acquisition
        ' never outlives the call.
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    ' The decision is delegated to IsShowTechnicianMenuBrowsable, so changing when
                    ' the menu flag appears means editing that predicate, not this method.
                    If IsShowTechnicianMenuBrowsable() Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.ShowTechnicianMenu, New System.ComponentModel.BrowsableAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.ShowTechnicianMenu, New System.ComponentModel.BrowsableAttribute(False))
                    End If
                ' Any ConfigurationAction other than Assign hides the flag, and the predicate is
                ' not evaluated in that case.
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.ShowTechnicianMenu, New System.ComponentModel.BrowsableAttribute(False))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Same pattern as the technician menu update, applied to ShowSchedules and driven by
    ''' IsShowSchedulesBrowsable; non-Assign actions always queue Browsable(False).
    ''' </summary>
    Private Sub UpdateShowSchedulesBrowsableState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If IsShowSchedulesBrowsable() Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.ShowSchedules, New System.ComponentModel.BrowsableAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.ShowSchedules, New System.ComponentModel.BrowsableAttribute(False))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.ShowSchedules, New System.ComponentModel.BrowsableAttribute(False))
            End Select
        End Using
    End Sub

#Region "UpdateOperationalStates"

    ''' <summary>
    ''' Refreshes the operational state of the dependent properties for the given action. Each
    ''' helper reads the Show flags and the limit mode at call time, so later changes to those
    ''' values are not reflected until this runs again.
    ''' </summary>
    Private Sub UpdateOperationalStates(action As ConfigurationAction)
        ' The outer scope stays held across all calls, so every helper's own Acquire happens while
        ' this acquisition is still open.
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            ' The helpers in this file only read Show flags and TemperatureSetpointLimitMode and
            ' never change them, so their relative order does not affect what they queue.
            UpdateTemperatureValueOperationalState(action)
            UpdateTemperatureSetpointSupportAutoModeOperationalState(action)
            UpdateTemperatureSetpointValueOperationalState(action)
            UpdateTemperatureSetpointFeedbackValueOperationalState(action)
            UpdateTemperatureSetpointDefaultOperationalState(action)
            UpdateTemperatureSetpointIncrementOperationalState(action)
            UpdateTemperatureSetpointLimitModeOperationalState(action)
            UpdateTemperatureSetpointLimitRangeMinValueOperationalState(action)
            UpdateTemperatureSetpointLimitRangeMaxValueOperationalState(action)
            UpdateTemperatureSetpointLimitRelativeValueOperationalState(action)
            UpdateHeatingCoolingValueOperationalState(action)
            UpdateFanSpeedModeOperationalState(action)
            UpdateFanSpeedOnOffValueOperationalState(action)
            UpdateFanSpeedOnOffFeedbackValueOperationalState(action)
            UpdateFanSpeedLevelValueOperationalState(action)
            UpdateFanSpeedLevelFeedbackValueOperationalState(action)
            UpdateFanSpeedAnalogValueOperationalState(action)
            UpdateFanSpeedAnalogFeedbackValueOperationalState(action)
            UpdateFanSpeedSupportAutoModeOperationalState(action)
            UpdateHvacModeValueOperationalState(action)
            UpdateHvacModeSupportEcoModeOperationalState(action)
            UpdateLightGroupDefinitionOperationalState(action)
            UpdateSunblindGroupDefinitionOperationalState(action)
            UpdateHumidityValueOperationalState(action)
            UpdateCo2ValueOperationalState(action)
            UpdateCustomImageOperationalState(action)
            UpdateEcoVueValueOperationalState(action)
            UpdateOccupancyValueOperationalState(action)
            UpdateLogoOperationalState(action)
        End Using
    End Sub

    ''' <summary>
    ''' Marks the temperature value's index operational when the action is Assign and
    ''' ShowTemperature is on; otherwise it queues a non-operational attribute with state Hidden.
    ''' </summary>
    Private Sub UpdateTemperatureValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperature.Value Then
                        ' The attribute targets TemperatureValue.Value.ValueIndex, the index
                        ' inside the value, not TemperatureValue itself, so TemperatureValue.Value
                        ' must not be Nothing or a NullReferenceException is raised.
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureValue.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                ' For non-Assign actions the index is hidden without reading ShowTemperature, but
                ' the ValueIndex is still dereferenced.
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Same rule as the temperature value, keyed on ShowHumidity and applied to
    ''' HumidityValue.Value.ValueIndex.
    ''' </summary>
    Private Sub UpdateHumidityValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowHumidity.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.HumidityValue.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.HumidityValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.HumidityValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Same rule, keyed on ShowCo2 and applied to Co2Value.Value.ValueIndex.
    ''' </summary>
    Private Sub UpdateCo2ValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowCo2.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.Co2Value.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.Co2Value.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.Co2Value.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Same rule, keyed on ShowEcoVue and applied to EcoVueValue.Value.ValueIndex.
    ''' </summary>
    Private Sub UpdateEcoVueValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowEcoVue.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.EcoVueValue.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.EcoVueValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.EcoVueValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Same rule, keyed on ShowOccupancy and applied to OccupancyValue.Value.ValueIndex.
    ''' </summary>
    Private Sub UpdateOccupancyValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowOccupancy.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.OccupancyValue.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.OccupancyValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.OccupancyValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' This and all the remaining setpoint helpers key on ShowTemperatureSetpoint; this one targets
    ''' the TemperatureSetpointSupportAutoMode property itself rather than a value index.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointSupportAutoModeOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointSupportAutoMode, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointSupportAutoMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointSupportAutoMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Targets the setpoint value's ValueIndex in every branch, including the non-Assign one, so
    ''' TemperatureSetpointValue.Value must be set before this runs.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointValue.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Same rule as the setpoint value, applied to the index of the setpoint feedback value.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointFeedbackValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointFeedbackValue.Value.ValueIndex, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' The default setpoint is operational only for Assign with ShowTemperatureSetpoint on and
    ''' TemperatureSetpointLimitMode equal to Absolute. Example: Assign, shown, Relative gives
    ''' Hidden; Assign, shown, Absolute gives operational; Assign, not shown, Absolute gives Hidden.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointDefaultOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        ' This condition matches the one in the range minimum and maximum helpers,
                        ' so those three properties are enabled or hidden together.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointDefault, New OperationalAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointDefault, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Else
                        ' Both branches queue the same Hidden attribute, so when the setpoint is
                        ' not shown the limit mode makes no difference.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointDefault, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointDefault, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    End If
                ' Non-Assign actions hide the default without reading the limit mode.
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointDefault, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' The increment follows ShowTemperatureSetpoint alone, independent of the limit mode.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointIncrementOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointIncrement, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointIncrement, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointIncrement, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' The limit mode selector stays operational whenever the setpoint is shown under Assign, in
    ''' either mode, while its value decides which limit fields in the helpers below are
    ''' operational.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointLimitModeOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitMode, New OperationalAttribute(True))
                    Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' The range minimum is operational only for Assign, with the setpoint shown and the limit mode
    ''' Absolute; in every other case it is Hidden.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointLimitRangeMinValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        ' The mode is compared only with Absolute, so any other enum value,
                        ' Relative included, hides the minimum.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMinValue, New OperationalAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMinValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Else
                        ' As in the default helper, both inner branches hide the property when the
                        ' setpoint is not shown.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMinValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMinValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMinValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' The range maximum follows exactly the same rule as the minimum, so the two are always hidden
    ''' or enabled together.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointLimitRangeMaxValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        ' Absolute mode enables the maximum, together with the minimum and the
                        ' default.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMaxValue, New OperationalAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMaxValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Else
                        ' Both branches queue Hidden here, so the mode check has no effect when
                        ' the setpoint is not shown.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMaxValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMaxValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    End If
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRangeMaxValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors the range helpers with the opposite mode: the relative limit is operational only for
    ''' Assign, setpoint shown and Relative mode. Example with Assign and setpoint shown: Absolute
    ''' enables default, min and max and hides relative; Relative enables only relative among those
    ''' four; any other mode value hides all four.
    ''' </summary>
    Private Sub UpdateTemperatureSetpointLimitRelativeValueOperationalState(action As ConfigurationAction)
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
            Select Case action
                Case ConfigurationAction.Assign
                    If Me.ShowTemperatureSetpoint.Value Then
                        ' Only Relative enables this property, so it can never be operational at
                        ' the same time as the range minimum or maximum.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Relative Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRelativeValue, New OperationalAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRelativeValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Else
                        ' Both inner branches queue the same Hidden attribute, matching the other
                        ' mode-dependent helpers when the setpoint is not shown.
                        If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Relative Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRelativeValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRelativeValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    End If
                ' Non-Assign actions hide the relative limit, like every other property handled
                ' here.
                Case Else
                    scope.BatchUpdater.QueuePropertyAttributeAddition(Me.TemperatureSetpointLimitRelativeValue, New OperationalAttribute(False, PropertyOperationState.Hidden))
            End Select
        End Using
    End Sub

#End Region

End Class
End Namespace
