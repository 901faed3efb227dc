#Region "Imports directives"
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Layout.Default
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Dynamics
Imports Braretix.Shared.Properties
Imports Braretix.Text.Property
Imports Braretix.Gpl.Info
Imports Braretix.Network.Win.Properties
Imports Braretix.Shared.ObjectWrite.Values
Imports Braretix.Shared.ValueResolution
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.Properties.IP.SmartSense
#End Region

Namespace Model.Configuration.IP.SmartSense.Default

    Partial Public Class SmartSenseSimpleConfigurationResource
        Inherits SmartSenseConfigurationResource

#Region "Events handlers"

        ''' <summary>
        ''' Updates the configuration when the temperature.set_point.limit_mode property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointLimitModeChanged()
            ' All operational-state and range changes for the new mode are queued in one batch
            ' scope. The default's unit and range come last, so the range reflects the mode that
            ' has just been assigned.
            If (ShouldHandleAttributes()) Then
                Using scope As IDisposable = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateTemperatureSetpointDefaultOperationalState(ConfigurationAction.Assign)
                    UpdateTemperatureSetpointLimitRangeMinValueOperationalState(ConfigurationAction.Assign)
                    UpdateTemperatureSetpointLimitRangeMaxValueOperationalState(ConfigurationAction.Assign)
                    UpdateTemperatureSetpointLimitRelativeValueOperationalState(ConfigurationAction.Assign)
                    UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
                End Using
            End If
            ' Value holders are only rewritten outside a copy and when reference holder updates
            ' are not suspended. During a copy only the attributes above are touched.
            If (Not InCopy AndAlso Not IsReferenceHolderObjectsUpdateSuspended()) Then
                ' Both holders are refreshed because a mode switch changes every bound. Range mode
                ' uses the absolute min and max values, while relative mode uses plus or minus the
                ' relative value.
                UpdateTemperatureSetpointValueProperties()
                UpdateTemperatureSetpointFeedbackValueProperties()
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the temperature.set_point.limit_range.min_value property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointLimitRangeMinValueChanged()
            ' The default's range attribute is refreshed even during a copy. The holder values
            ' below are not.
            UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
            If (Not InCopy AndAlso Not IsReferenceHolderObjectsUpdateSuspended()) Then
                ' The holder is only changed when value management is enabled on it and the value
                ' it holds is a numeric value configurable by the user. In every other case it is
                ' left as it is.
                If (TemperatureSetpointValue IsNot Nothing AndAlso TemperatureSetpointValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointValueMinimum(currentValueAsNumeric)
                    End If
                End If
                If (TemperatureSetpointFeedbackValue IsNot Nothing AndAlso TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointFeedbackValueMinimum(currentValueAsNumeric)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the temperature.set_point.limit_range.max_value property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointLimitRangeMaxValueChanged()
            ' Only the upper bound depends on the maximum value, so the minimum is not recomputed
            ' here.
            UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
            If (Not InCopy AndAlso Not IsReferenceHolderObjectsUpdateSuspended()) Then
                If (TemperatureSetpointValue IsNot Nothing AndAlso TemperatureSetpointValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointValueMaximum(currentValueAsNumeric)
                    End If
                End If
                If (TemperatureSetpointFeedbackValue IsNot Nothing AndAlso TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointFeedbackValueMaximum(currentValueAsNumeric)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the temperature.set_point.limit_relative_value property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointLimitRelativeValueChanged()
            UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
            If (Not InCopy AndAlso Not IsReferenceHolderObjectsUpdateSuspended()) Then
                If (TemperatureSetpointValue IsNot Nothing AndAlso TemperatureSetpointValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        ' A relative value bounds both sides, so both the minimum and the maximum
                        ' must be recomputed.
                        UpdateTemperatureSetpointValueMinimum(currentValueAsNumeric)
                        UpdateTemperatureSetpointValueMaximum(currentValueAsNumeric)
                    End If
                End If
                If (TemperatureSetpointFeedbackValue IsNot Nothing AndAlso TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointFeedbackValueMinimum(currentValueAsNumeric)
                        UpdateTemperatureSetpointFeedbackValueMaximum(currentValueAsNumeric)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the temperature.set_point.default property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointDefaultChanged()
            ' A change to the default only rewrites the default of each holder, not its bounds.
            If (Not InCopy AndAlso Not IsReferenceHolderObjectsUpdateSuspended()) Then
                If (TemperatureSetpointValue IsNot Nothing AndAlso TemperatureSetpointValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointValueDefaultValue(currentValueAsNumeric)
                    End If
                End If
                If (TemperatureSetpointFeedbackValue IsNot Nothing AndAlso TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value) Then
                    Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                        UpdateTemperatureSetpointFeedbackValueDefaultValue(currentValueAsNumeric)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the show_custom_image property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowCustomImageChanged()
            ' The image is assigned before its operational state is updated, so the state reflects
            ' the image that has just been assigned.
            AssignCustomImage()
            If (ShouldHandleAttributes()) Then
                Using scope As IDisposable = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateCustomImageOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the show_logo property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowLogoChanged()
            ' The logo is assigned before its operational state is updated.
            AssignLogo()
            If (ShouldHandleAttributes()) Then
                Using scope As IDisposable = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateLogoOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the show_custom_actions property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowCustomActionsChanged()
            If (CustomActionComponent IsNot Nothing) Then
                ' The custom action component's enabled flag mirrors the show flag. Nothing
                ' happens when there is no component.
                CustomActionComponent.Value.Enabled.Value = Me.ShowCustomActions.Value
            End If
        End Sub

        ''' <summary>
        ''' Updates the configuration when the show_schedules property has changed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowSchedulesChanged()
            If (ScheduleComponent IsNot Nothing) Then
                ' The schedule component's enabled flag mirrors the show flag. Nothing happens
                ' when there is no component.
                ScheduleComponent.Value.Enabled.Value = Me.ShowSchedules.Value
            End If
        End Sub

#End Region

#Region "Update methods"

        ''' <summary>
        ''' Updates the "temperature.set_point.support_auto_mode" property with the specified value.
        ''' </summary>
        ''' <param name="newValue">The value to assign to the "temperature.set_point.support_auto_mode".</param>
        Private Sub UpdateTemperatureSetpointSupportAutoModeValue(ByVal newValue As Boolean)
            TemperatureSetpointSupportAutoMode.Value = newValue
        End Sub

        ''' <summary>
        ''' Updates the "temperature.set_point.limit_range.min_value" property with the specified value.
        ''' </summary>
        ''' <param name="newValue">The value to use for the "temperature.set_point.limit_range.min_value" property.</param>
        Private Sub UpdateTemperatureSetpointLimitRangeMinValue(ByVal newValue As Double)
            ' The limit is stored as Single, so precision beyond Single is lost.
            Me.TemperatureSetpointLimitRangeMinValue.Value = CType(newValue, Single)
            ' The default's range is rebuilt right away, so it tracks the new limit.
            UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Updates the "temperature.set_point.limit_range.max_value" property with the specified value.
        ''' </summary>
        ''' <param name="newValue">The value to use for the "temperature.set_point.limit_range.max_value" property.</param>
        Private Sub UpdateTemperatureSetpointLimitRangeMaxValue(ByVal newValue As Double)
            Me.TemperatureSetpointLimitRangeMaxValue.Value = CType(newValue, Single)
            ' This keeps the default's range in step with the new upper limit.
            UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Updates the "temperature.set_point.limit_relative_value" property with the specified value.
        ''' </summary>
        ''' <param name="newValue">The value to use for the "temperature.set_point.limit_relative_value" property.</param>
        Private Sub UpdateTemperatureSetpointLimitRelativeValue(ByVal newValue As Double)
            ' Only the magnitude is stored, so an entry of -2.5 becomes 2.5. This matches the 0 to
            ' Single.MaxValue range that is put on this property in
            ' UpdateTemperatureSetpointLimitRelativeValueUnitAndRange.
            Me.TemperatureSetpointLimitRelativeValue.Value = CType(System.Math.Abs(newValue), Single)
            ' The default's range is refreshed after the stored magnitude changes.
            UpdateTemperatureSetpointDefaultUnitAndRange(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Updates the "temperature.set_point.default" property with the specified value.
        ''' </summary>
        ''' <param name="newValue">The value to use for the "temperature.set_point.default" property.</param>
        Private Sub UpdateTemperatureSetpointDefaultValue(ByVal newValue As Double)
            ' The default is only clamped and stored in Range mode. In any other limit mode the
            ' new value is discarded and the property is left unchanged.
            If (TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                ' The lower limit is checked first, so if the minimum exceeds the maximum, the
                ' minimum wins. With limits 18 and 26, an entry of 30 is stored as 26 and an entry
                ' of 10 is stored as 18.
                If (newValue < Me.TemperatureSetpointLimitRangeMinValue.Value) Then
                    newValue = Me.TemperatureSetpointLimitRangeMinValue.Value
                ElseIf (newValue > Me.TemperatureSetpointLimitRangeMaxValue.Value) Then
                    newValue = Me.TemperatureSetpointLimitRangeMaxValue.Value
                End If
                ' The value is narrowed to Single here, so any precision beyond Single is lost.
                Me.TemperatureSetpointDefault.Value = CType(newValue, Single)
            End If
        End Sub

#Region "TemperatureSetpoint.Value"

        ''' <summary>
        ''' Updates the value properties of the "temperature.set_point.value" object holder.
        ''' </summary>
        Private Sub UpdateTemperatureSetpointValueProperties()
            If (TemperatureSetpointValue IsNot Nothing AndAlso TemperatureSetpointValue.Value.ValueManagementEnabled.Value) Then
                Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()
                If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                    UpdateTemperatureSetpointValueProperties(currentValueAsNumeric)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the value properties of the specified temperature setpoint value.
        ''' </summary>
        ''' <param name="value">The value of which to update the properties.</param>
        Private Sub UpdateTemperatureSetpointValueProperties(ByVal value As SmartSenseNumericValue)
            ' Null support is updated first, then the minimum, the maximum and the default.
            UpdateTemperatureSetpointValueSupportNullValue(value)
            UpdateTemperatureSetpointValueMinimum(value)
            UpdateTemperatureSetpointValueMaximum(value)
            UpdateTemperatureSetpointValueDefaultValue(value)
        End Sub

        ''' <summary>
        ''' Updates the "support_null_value" of the specified analog value.
        ''' </summary>
        ''' <param name="value">The numeric value to update.</param>
        Private Sub UpdateTemperatureSetpointValueSupportNullValue(ByVal value As SmartSenseNumericValue)
            ' Null support on the setpoint value follows the auto-mode flag, so enabling auto mode
            ' allows the value to be null.
            value.SupportNullValue.Value = TemperatureSetpointSupportAutoMode.Value
            value.SupportNullValue.Save()
        End Sub

        ''' <summary>
        ''' Updates the minimum of the numerical value which Is attached to the "temperature.set_point.value" holder.
        ''' </summary>
        ''' <param name="value">The numerical value of which to update the minimum.</param>
        Private Sub UpdateTemperatureSetpointValueMinimum(ByVal value As SmartSenseNumericValue)
            Dim newMinValue As Double
            If (TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                newMinValue = TemperatureSetpointLimitRangeMinValue.Value
            Else
                ' In relative mode the value is an offset, and its bounds are symmetric around
                ' zero. A stored relative value of 3 gives a minimum of -3 and a maximum of 3. Abs
                ' is applied again because the property can be written without going through
                ' UpdateTemperatureSetpointLimitRelativeValue.
                newMinValue = -1 * System.Math.Abs(TemperatureSetpointLimitRelativeValue.Value)
            End If

            ' UseRange is forced on before the minimum is written, so the bound belongs to an
            ' active range. UseRange is only saved when it actually changes.
            If Not (value.UseRange.Value) Then
                value.UseRange.Value = True
                value.UseRange.Save()
            End If
            ' Each property is saved right after it is set. Skipping Save would leave the new
            ' bound unpersisted.
            value.Minimum.FastSetValue(newMinValue)
            value.Minimum.Save()
        End Sub

        ''' <summary>
        ''' Updates the maximum of the numerical value which Is attached to the "temperature.set_point.value" holder.
        ''' </summary>
        ''' <param name="value">The numerical value of which to update the maximum.</param>
        Private Sub UpdateTemperatureSetpointValueMaximum(ByVal value As SmartSenseNumericValue)
            Dim newMaxValue As Double
            If (TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                newMaxValue = TemperatureSetpointLimitRangeMaxValue.Value
            Else
                ' This is the upper half of the symmetric relative bound, so a relative value of 3
                ' gives a maximum of 3. It must stay consistent with the minimum computed in
                ' UpdateTemperatureSetpointValueMinimum.
                newMaxValue = System.Math.Abs(TemperatureSetpointLimitRelativeValue.Value)
            End If

            If Not (value.UseRange.Value) Then
                value.UseRange.Value = True
                value.UseRange.Save()
            End If
            value.Maximum.FastSetValue(newMaxValue)
            value.Maximum.Save()
        End Sub

        ''' <summary>
        ''' Updates the default value of the numerical value which Is attached to the "temperature.set_point.value" holder.
        ''' </summary>
        ''' <param name="value">The numerical value of which to update the default value.</param>
        Private Sub UpdateTemperatureSetpointValueDefaultValue(ByVal value As SmartSenseNumericValue)
            ' The setpoint value and the feedback value take their default from the same source,
            ' GetTemperatureSetpointDefaultValue.
            value.DefaultValue.FastSetValue(GetTemperatureSetpointDefaultValue())
            value.DefaultValue.Save()
        End Sub

#End Region

#Region "TemperatureSetpoint.FeedbackValue"

        ''' <summary>
        ''' Updates the value properties of the "temperature.set_point.feedback_value" object holder.
        ''' </summary>
        Private Sub UpdateTemperatureSetpointFeedbackValueProperties()
            If (TemperatureSetpointFeedbackValue IsNot Nothing AndAlso TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value) Then
                Dim currentValueAsNumeric As SmartSenseNumericValue = TemperatureSetpointFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)()
                If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                    UpdateTemperatureSetpointFeedbackValueProperties(currentValueAsNumeric)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the value properties of the specified temperature feedback value.
        ''' </summary>
        ''' <param name="value">The feedback value of which to update the properties.</param>
        Private Sub UpdateTemperatureSetpointFeedbackValueProperties(ByVal value As SmartSenseNumericValue)
            ' Unlike the setpoint value, the feedback value's null support is not updated here.
            ' Only its bounds and default are.
            UpdateTemperatureSetpointFeedbackValueMinimum(value)
            UpdateTemperatureSetpointFeedbackValueMaximum(value)
            UpdateTemperatureSetpointFeedbackValueDefaultValue(value)
        End Sub

        ''' <summary>
        ''' Updates the minimum of the numerical value which Is attached to the "temperature.set_point.feedback_value" holder.
        ''' </summary>
        ''' <param name="value">The numerical value of which to update the minimum.</param>
        Private Sub UpdateTemperatureSetpointFeedbackValueMinimum(ByVal value As SmartSenseNumericValue)
            Dim newMinValue As Double
            If (TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                newMinValue = TemperatureSetpointLimitRangeMinValue.Value
            Else
                ' The feedback value gets the same symmetric bounds as the setpoint value, for
                ' example -3 when the relative value is 3. Keep the two in step.
                newMinValue = -1 * System.Math.Abs(TemperatureSetpointLimitRelativeValue.Value)
            End If

            If Not (value.UseRange.Value) Then
                value.UseRange.Value = True
                value.UseRange.Save()
            End If
            value.Minimum.FastSetValue(newMinValue)
            value.Minimum.Save()
        End Sub

        ''' <summary>
        ''' Updates the maximum of the numerical value which Is attached to the "temperature.set_point.feedback_value" holder.
        ''' </summary>
        ''' <param name="value">The numerical value of which to update the maximum.</param>
        Private Sub UpdateTemperatureSetpointFeedbackValueMaximum(ByVal value As SmartSenseNumericValue)
            Dim newMaxValue As Double
            If (TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                newMaxValue = TemperatureSetpointLimitRangeMaxValue.Value
            Else
                ' This mirrors UpdateTemperatureSetpointValueMaximum, so a relative value of 3
                ' gives 3 here as well.
                newMaxValue = System.Math.Abs(TemperatureSetpointLimitRelativeValue.Value)
            End If

            If Not (value.UseRange.Value) Then
                value.UseRange.Value = True
                value.UseRange.Save()
            End If
            value.Maximum.FastSetValue(newMaxValue)
            value.Maximum.Save()
        End Sub

        ''' <summary>
        ''' Updates the default value of the numerical value which Is attached to the "temperature.set_point.feedback_value" holder.
        ''' </summary>
        ''' <param name="value">The numerical value of which to update the default value.</param>
        Private Sub UpdateTemperatureSetpointFeedbackValueDefaultValue(ByVal value As SmartSenseNumericValue)
            value.DefaultValue.FastSetValue(GetTemperatureSetpointDefaultValue())
            value.DefaultValue.Save()
        End Sub
#End Region

        ''' <summary>
        ''' Updates the "fan.speed.support_auto_mode" property with the specified value.
        ''' </summary>
        ''' <param name="newValue">The value to assign to the "fan.speed.support_auto_mode".</param>
        Private Sub UpdateFanSpeedSupportAutoModeValue(ByVal newValue As Boolean)
            FanSpeedSupportAutoMode.Value = newValue
        End Sub

#Region "FanSpeed.AnalogValue"
        ''' <summary>
        ''' Updates the "fan.speed.analog_value" properties
        ''' </summary>
        Private Sub UpdateFanSpeedAnalogValueProperties()
            ' This uses the same guard as the temperature holders: value management must be
            ' enabled and the value must be numeric and configurable by the user.
            If (FanSpeedAnalogValue IsNot Nothing AndAlso FanSpeedAnalogValue.Value.ValueManagementEnabled.Value) Then
                Dim currentValueAsNumeric As SmartSenseNumericValue = FanSpeedAnalogValue.Value.GetValue(Of SmartSenseNumericValue)()
                If (currentValueAsNumeric IsNot Nothing AndAlso currentValueAsNumeric.IsConfigurableByUser) Then
                    UpdateFanSpeedAnalogValueProperties(currentValueAsNumeric)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the value properties of the specified fan speed analog value.
        ''' </summary>
        ''' <param name="value">The analog value of which to update the properties.</param>
        Private Sub UpdateFanSpeedAnalogValueProperties(ByVal value As SmartSenseNumericValue)
            UpdateFanSpeedAnalogValueSupportNullValue(value)
        End Sub

        ''' <summary>
        ''' Updates the "support_null_value" of the specified analog value.
        ''' </summary>
        ''' <param name="value">The analog value which holds the property value to update.</param>
        Private Sub UpdateFanSpeedAnalogValueSupportNullValue(ByVal value As SmartSenseNumericValue)
            ' Null support on the fan speed analog value mirrors the fan speed auto-mode flag.
            value.SupportNullValue.Value = FanSpeedSupportAutoMode.Value
            value.SupportNullValue.Save()
        End Sub

#End Region

#End Region

#Region "Attributes update methods"

        ''' <summary>
        ''' Updates the attributes of the configuration properties.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateConfigurationAttributes(ByVal action As ConfigurationAction)
            ' Browsable states are applied first, then operational states, and units and ranges
            ' last, all inside one batch scope.
            Using scope As IDisposable = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateBrowsableStates(action)
                UpdateOperationalStates(action)
                UpdateConfigurationUnitsAndRanges(action)
            End Using
        End Sub

        ''' <summary>
        ''' Updates the units and ranges of the configuration properties.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateConfigurationUnitsAndRanges(ByVal action As ConfigurationAction)
            Using scope As IDisposable = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateTemperatureSetpointDefaultUnitAndRange(action)
                UpdateTemperatureSetpointIncrementUnitAndRange(action)
                UpdateTemperatureSetpointLimitRangeMinValueUnitAndRange(action)
                UpdateTemperatureSetpointLimitRangeMaxValueUnitAndRange(action)
                UpdateTemperatureSetpointLimitRelativeValueUnitAndRange(action)
            End Using
        End Sub

        ''' <summary>
        ''' Updates the unit and range of the "temperature.set_point.default" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointDefaultUnitAndRange(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' Assign gives the default the temperature unit, and any other action
                        ' clears the unit.
                        TemperatureSetpointDefault.SetBaseUnits(GetTemperatureUnit())
                        UpdateTemperatureSetpointDefaultRange(action)
                    Case Else
                        TemperatureSetpointDefault.SetBaseUnits(Nothing)
                        UpdateTemperatureSetpointDefaultRange(action)
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the range of the "temperature.set_point.default" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointDefaultRange(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' Any existing range is queued for removal before the new one is added, so
                        ' old bounds never remain next to new ones.
                        Dim currentRange As RangeAttribute = TemperatureSetpointDefault.GetAttribute(Of RangeAttribute)()
                        If (currentRange IsNot Nothing) Then
                            scope.BatchUpdater.QueuePropertyAttributeRemoval(TemperatureSetpointDefault, TemperatureSetpointDefault.GetAttribute(Of RangeAttribute)())
                        End If
                        ' The default only gets a range while the setpoint is shown and the limit
                        ' mode is Range. With limits 18 and 26 the range is 18 to 26, and in every
                        ' other case the default has no range.
                        If (ShowTemperatureSetpoint.Value AndAlso TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                            currentRange = New RangeAttribute(TemperatureSetpointLimitRangeMinValue.Value, TemperatureSetpointLimitRangeMaxValue.Value)
                            scope.BatchUpdater.QueuePropertyAttributeAddition(TemperatureSetpointDefault, currentRange)
                        End If
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(TemperatureSetpointDefault, TemperatureSetpointDefault.GetAttribute(Of RangeAttribute)())
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the unit and range of the "temperature.set_point.increment" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointIncrementUnitAndRange(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' A setpoint increment can never be negative, but it has no practical
                        ' upper bound.
                        scope.BatchUpdater.QueuePropertyAttributeAddition(TemperatureSetpointIncrement, New RangeAttribute(0, Single.MaxValue))
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(TemperatureSetpointIncrement, TemperatureSetpointIncrement.GetAttribute(Of RangeAttribute)())
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the unit of the "temperature.set_point.limit_range.min_value" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointLimitRangeMinValueUnitAndRange(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        TemperatureSetpointLimitRangeMinValue.SetBaseUnits(GetTemperatureUnit())
                    Case Else
                        TemperatureSetpointLimitRangeMinValue.SetBaseUnits(Nothing)
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the unit of the "temperature.set_point.limit_range.max_value" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointLimitRangeMaxValueUnitAndRange(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        TemperatureSetpointLimitRangeMaxValue.SetBaseUnits(GetTemperatureUnit())
                    Case Else
                        TemperatureSetpointLimitRangeMaxValue.SetBaseUnits(Nothing)
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the unit and range of the "temperature.set_point.limit_relative_value" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointLimitRelativeValueUnitAndRange(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        TemperatureSetpointLimitRelativeValue.SetBaseUnits(GetTemperatureUnit())
                        ' Zero is allowed, and negative values are excluded, in line with the Abs
                        ' applied when the value is stored.
                        scope.BatchUpdater.QueuePropertyAttributeAddition(TemperatureSetpointLimitRelativeValue, New RangeAttribute(0, Single.MaxValue))
                    Case Else
                        TemperatureSetpointLimitRelativeValue.SetBaseUnits(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(TemperatureSetpointLimitRelativeValue, TemperatureSetpointLimitRelativeValue.GetAttribute(Of RangeAttribute)())
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the browsable states of the configuration properties.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateBrowsableStates(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateShowSummaryBrowsableState(action)
                UpdateTemperatureSetpointSupportAutoModeBrowsableState(action)
                UpdateShowHvacModeBrowsableState(action)
                UpdateShowTechnicianMenuBrowsableState(action)
                UpdateShowSchedulesBrowsableState(action)
            End Using
        End Sub

        ''' <summary>
        ''' Updates the browsable state of the "show_summary" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateShowSummaryBrowsableState(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' With Assign, visibility depends on IsShowSummaryBrowsable. Any other
                        ' action always hides the property.
                        If (IsShowSummaryBrowsable()) Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(ShowSummary, New BrowsableAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(ShowSummary, New BrowsableAttribute(False))
                        End If
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(ShowSummary, New BrowsableAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the browsable state of the "temperature.set_point.support_auto_mode" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateTemperatureSetpointSupportAutoModeBrowsableState(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' With Assign, visibility depends on
                        ' IsTemperatureSetpointSupportAutoModeBrowsable. Any other action always
                        ' hides it.
                        If (IsTemperatureSetpointSupportAutoModeBrowsable()) Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(TemperatureSetpointSupportAutoMode, New BrowsableAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(TemperatureSetpointSupportAutoMode, New BrowsableAttribute(False))
                        End If
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(TemperatureSetpointSupportAutoMode, New BrowsableAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Updates the browsable state of the "show_hvac_mode" property.
        ''' </summary>
        ''' <param name="action">The action to apply.</param>
        Private Sub UpdateShowHvacModeBrowsableState(ByVal action As ConfigurationAction)
            Using scope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' With Assign, visibility depends on IsShowHvacModeBrowsable. Any other
                        ' action always hides it.
                        If (IsShowHvacModeBrowsable()) Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(ShowHvacMode, New BrowsableAttribute(True))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeAddition(ShowHvacMode, New BrowsableAttribute(False))
                        End If
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition(ShowHvacMode, New BrowsableAttribute(False))
                End Select
            End Using
        End Sub

#End Region

    End Class
End Namespace
