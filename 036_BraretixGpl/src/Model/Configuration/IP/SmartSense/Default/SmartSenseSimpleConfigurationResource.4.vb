' Keeps a SmartSense simple configuration resource consistent when its properties change, and
' exposes the "effective" display flags that the rest of the model reads.
' OnResourcePropertyChanged is the entry point. It copies display names onto reference holder
' index properties and moves event handlers from old to new value holders. It then routes the
' changed property to one UpdateConfigurationAfter… routine. Each routine reassigns the dependent
' values and then refreshes operational state inside a batch attribute scope. m_ManualChange marks
' that a dispatch is in progress, and the deserialization and update flags postpone work to those
' processes. Each GetEffective… method returns a stored flag only when its browsable gate allows
' it.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Network.Data.Units
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel

Namespace Model.Configuration.IP.SmartSense.Default

    Partial Public Class SmartSenseSimpleConfigurationResource
        Inherits SmartSenseConfigurationResource

#Region " Specific methods "

        ''' <summary>
        ''' Returns False when there is no device template component, so the schedules flag is
        ''' hidden unless the device template explicitly enables it.
        ''' </summary>
        Private Function IsShowSchedulesBrowsable() As Boolean
            Dim deviceTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()
            If deviceTemplate Is Nothing Then
                Return False
            End If
            Return deviceTemplate.ShowSchedulesBrowsable
        End Function

        ''' <summary>
        ''' Same lookup as IsShowSchedulesBrowsable; a platform without a device template, or a
        ''' template without the component, reports that on/off fan speed mode is unsupported.
        ''' </summary>
        Private Function IsFanSpeedModeSupportOnOff() As Boolean
            Dim deviceTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()
            If deviceTemplate Is Nothing Then
                Return False
            End If
            Return deviceTemplate.FanSpeedModeSupportOnOff
        End Function

        ''' <summary>
        ''' Returns Nothing when DevicePlatform is not an IPPlatform or has no DeviceTemplate;
        ''' otherwise it returns the template's component, which callers still check for Nothing.
        ''' </summary>
        Private Function GetDeviceTemplateComponent() As ISmartSenseSimpleConfigurationComponent
            Dim ipPlatform As IPPlatform = TryCast(MyBase.DevicePlatform, IPPlatform)
            If ipPlatform IsNot Nothing AndAlso ipPlatform.DeviceTemplate IsNot Nothing Then
                Return ipPlatform.DeviceTemplate.GetComponent(Of ISmartSenseSimpleConfigurationComponent)()
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing both when the setpoint holder yields no numeric value and when that
        ''' value's unit is NoUnits, so callers get a Unit only for a real engineering unit.
        ''' </summary>
        Public Function GetTemperatureUnit() As Unit
            Dim unit As Unit = Nothing

            Dim temperatureValue As SmartSenseNumericValue = Me.TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()

            If (temperatureValue IsNot Nothing) AndAlso (temperatureValue.Unit.Value <> EngineeringUnits.NoUnits) Then
                unit = UnitsManager.GetUnit(temperatureValue.Unit.Value)
            End If

            Return unit
        End Function

        ''' <summary>
        ''' Because the return type is Single, Return Nothing yields 0. The result is therefore 0
        ''' when the limit mode is missing or not Absolute, and also when there is no default
        ''' property.
        ''' </summary>
        Public Function GetTemperatureSetpointDefaultValue() As Single
            If (Me.TemperatureSetpointLimitMode IsNot Nothing) AndAlso (Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute) Then
                If Me.TemperatureSetpointDefault IsNot Nothing Then
                    Return Me.TemperatureSetpointDefault.Value
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' This is a one-shot repair driven by m_NeedToFixTemperatureSetpointAutoMode. It reads the
        ''' setpoint through ValueManager by the holder's ValueIndex and pushes that value's
        ''' SupportNullValue into the auto mode setting.
        ''' </summary>
        Private Sub FixTemperatureSetpointAutoMode()
            If Me.m_NeedToFixTemperatureSetpointAutoMode Then
                ' The flag is cleared before the lookup, so the repair is not retried even when
                ' the index resolves to nothing or to a non-numeric value.
                Me.m_NeedToFixTemperatureSetpointAutoMode = False
                Dim temperatureSetpoint As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(Me.TemperatureSetpointValue.Value.ValueIndex.Value), SmartSenseNumericValue)

                If temperatureSetpoint IsNot Nothing Then
                    Me.UpdateTemperatureSetpointSupportAutoModeValue(temperatureSetpoint.SupportNullValue.Value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Acts only when the temperature setpoint is shown and the auto mode option is browsable.
        ''' If the feedback holder currently has no value, it turns off the holder's value
        ''' management and then runs the normal feedback assignment again.
        ''' </summary>
        Public Sub FixTemperatureSetpointFeedbackMissingValue()
            If Me.ShowTemperatureSetpoint.Value AndAlso Me.IsTemperatureSetpointSupportAutoModeAvailable Then

                If Me.TemperatureSetpointFeedbackValue.Value.GetValue() Is Nothing Then
                    Me.TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value = False
                    Me.AssignTemperatureSetpointFeedbackValue()
                End If
            End If
        End Sub

        ''' <summary>
        ''' A stored True is ignored while the option is not browsable. For example, ShowSummary
        ''' True with IsShowSummaryBrowsable False returns False.
        ''' </summary>
        Public Function GetEffectiveShowSummaryValue() As Boolean
            If Me.IsShowSummaryBrowsable Then
                Return Me.ShowSummary.Value
            End If
            Return False
        End Function

        ''' <summary>
        ''' Availability is defined purely as browsability, and
        ''' GetEffectiveTemperatureSetpointSupportAutoModeValue uses the same gate.
        ''' </summary>
        Public Function IsTemperatureSetpointSupportAutoModeAvailable() As Boolean
            Return Me.IsTemperatureSetpointSupportAutoModeBrowsable
        End Function

        ''' <summary>
        ''' Returns the stored auto mode choice only while that choice is browsable; otherwise
        ''' False.
        ''' </summary>
        Public Function GetEffectiveTemperatureSetpointSupportAutoModeValue() As Boolean
            If Me.IsTemperatureSetpointSupportAutoModeBrowsable Then
                Return Me.TemperatureSetpointSupportAutoMode.Value
            End If
            Return False
        End Function

        ''' <summary>
        ''' The effective HVAC mode flag also gates the eco mode flag below.
        ''' </summary>
        Public Function GetEffectiveShowHvacModeValue() As Boolean
            If Me.IsShowHvacModeBrowsable Then
                Return Me.ShowHvacMode.Value
            End If
            Return False
        End Function

        ''' <summary>
        ''' Chained on the effective HVAC flag rather than the raw one. With ShowHvacMode True but
        ''' IsShowHvacModeBrowsable False, eco mode reports False even if HvacModeSupportEcoMode is
        ''' True.
        ''' </summary>
        Public Function GetEffectiveHvacModeSupportEcoModeValue() As Boolean
            If Me.GetEffectiveShowHvacModeValue Then
                Return Me.HvacModeSupportEcoMode.Value
            End If
            Return False
        End Function

        ''' <summary>
        ''' If CustomActionComponent is Nothing, the ?. chain yields Nothing and the method returns
        ''' False. It returns True only when the flag is set and at least one action exists; flag
        ''' True with 0 actions gives False.
        ''' </summary>
        Public Function GetEffectiveShowCustomActionsValue() As Boolean
            If (Me.ShowCustomActions IsNot Nothing) AndAlso (Me.CustomActionComponent?.Value.CustomActions IsNot Nothing) Then
                Return Me.ShowCustomActions.Value AndAlso Me.CustomActionComponent.Value.CustomActions.Value.Count > 0
            End If
            Return False
        End Function

        ''' <summary>
        ''' Same gating rule: the stored technician menu flag counts only while it is browsable.
        ''' </summary>
        Public Function GetEffectiveShowTechnicianMenuValue() As Boolean
            If Me.IsShowTechnicianMenuBrowsable Then
                Return Me.ShowTechnicianMenu.Value
            End If
            Return False
        End Function

        ''' <summary>
        ''' Uses the device-template gate from IsShowSchedulesBrowsable, so it is False whenever no
        ''' template component is found.
        ''' </summary>
        Public Function GetEffectiveShowSchedulesValue() As Boolean
            If Me.IsShowSchedulesBrowsable Then
                Return Me.ShowSchedules.Value
            End If
            Return False
        End Function

        ''' <summary>
        ''' Filters the events that should trigger a configuration update: events during an ongoing
        ''' dispatch, events that did not change a value, and events raised while deserializing are
        ''' all rejected.
        ''' </summary>
        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            If Me.m_ManualChange Then
                ' A true value for m_ManualChange indicates that the change was initiated by the
                ' current function, and so in this case we should do nothing at all
                Return False
            End If

            If e.RootEvent.ValueChanged = False Then
                ' We are only interrested in cases where value was changed. Do
                ' Nothing for other circumstances.
                Return False
            End If

            If Me.InDeserializationProcess Then
                ' We assume that the change comes directly from the the deserialization process.
                ' In this case, do nothing, since configuration changes will be called at the
                ' end of deserialization.
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Decides whether operational state attributes may be refreshed now. It is used after
        ''' values are reassigned, so values still update while attribute work is left to
        ''' deserialization or the update method.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            If Me.InDeserializationProcess Then
                ' We assume that a change arises from deserialization process
                ' In this case, do nothing, since configuration changes will be
                ' called at the end of deserialization.
                Return False
            End If
            If Me.InUpdate Then
                ' We assume a change is called in update method. Attributes
                ' will be handled by the update method
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The display-name and handler-rewiring steps run before ShouldHandleChange. They
        ''' therefore also happen during deserialization and for writes made by the update routines
        ''' themselves. The base handler always runs last.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' Reassign the display name of a reference holder index property whenever its related
            ' value index property is assigned an alias
            If TypeOf e.RootEvent.NewValue Is ISmartSenseReferenceHolder Then
                ' Restricted to holders whose property is ultimately owned by this resource, and
                ' only when the value actually changed.
                If e.RootEvent.Property.FurthestOwner Is Me AndAlso e.RootEvent.ValueChanged Then
                    Me.UpdateReferenceHolderIndexDisplayNameFromOwningProperty(CType(e.RootEvent.NewValue, ISmartSenseReferenceHolder), e.RootEvent.Property)
                End If
            End If

            ' The old holder is unhooked before the new one is hooked, so setpoint handlers stay
            ' attached to only the holder currently assigned.
            If (e.RootEvent.Property Is Me.TemperatureSetpointValue) AndAlso e.RootEvent.ValueChanged Then
                Dim oldValueHolder As SmartSenseValueHolder = TryCast(e.OldValue, SmartSenseValueHolder)
                Dim newValueHolder As SmartSenseValueHolder = TryCast(e.NewValue, SmartSenseValueHolder)
                If oldValueHolder IsNot Nothing Then
                    Me.UnregisterTemperatureSetpointValueEventHandlers(oldValueHolder)
                End If
                If newValueHolder IsNot Nothing Then
                    Me.RegisterTemperatureSetpointValueEventHandlers(newValueHolder)
                End If
            End If

            ' Same detach-then-attach rule for the setpoint feedback holder.
            If (e.RootEvent.Property Is Me.TemperatureSetpointFeedbackValue) AndAlso e.RootEvent.ValueChanged Then
                Dim oldValueHolder As SmartSenseValueHolder = TryCast(e.OldValue, SmartSenseValueHolder)
                Dim newValueHolder As SmartSenseValueHolder = TryCast(e.NewValue, SmartSenseValueHolder)
                If oldValueHolder IsNot Nothing Then
                    Me.UnregisterTemperatureSetpointFeedbackValueEventHandlers(oldValueHolder)
                End If
                If newValueHolder IsNot Nothing Then
                    Me.RegisterTemperatureSetpointFeedbackValueEventHandlers(newValueHolder)
                End If
            End If

            ' Same detach-then-attach rule for the analog fan speed holder.
            If (e.RootEvent.Property Is Me.FanSpeedAnalogValue) AndAlso e.RootEvent.ValueChanged Then
                Dim oldValueHolder As SmartSenseValueHolder = TryCast(e.OldValue, SmartSenseValueHolder)
                Dim newValueHolder As SmartSenseValueHolder = TryCast(e.NewValue, SmartSenseValueHolder)
                If oldValueHolder IsNot Nothing Then
                    Me.UnregisterFanSpeedAnalogValueEventHandlers(oldValueHolder)
                End If
                If newValueHolder IsNot Nothing Then
                    Me.RegisterFanSpeedAnalogValueEventHandlers(newValueHolder)
                End If
            End If


            ' m_ManualChange stays True while an update routine writes other properties. If those
            ' writes raise change events, ShouldHandleChange rejects them, which prevents
            ' cascades. Finally resets the flag even if an update throws.
            If Me.ShouldHandleChange(e) Then
                Me.m_ManualChange = True
                Try
                    ' Select Case True runs only the first matching case, so order matters. A
                    ' ValueIndex change inside the setpoint holder must be tested before the
                    ' general setpoint holder case, or it would fall into the generic one.
                    Select Case True
                        Case e.RootEvent.Property Is Me.ShowTemperature
                            Me.UpdateConfigurationAfterShowTemperatureChanged()

                        Case e.RootEvent.Property Is Me.ShowHumidity
                            Me.UpdateConfigurationAfterShowHumidityChanged()

                        Case e.RootEvent.Property Is Me.ShowCo2
                            Me.UpdateConfigurationAfterShowCo2Changed()

                        Case e.RootEvent.Property Is Me.ShowTemperatureSetpoint
                            Me.UpdateConfigurationAfterShowTemperatureSetpointChanged()

                        Case e.RootEvent.Property Is Me.TemperatureSetpointSupportAutoMode
                            Me.UpdateConfigurationAfterTemperatureSetpointSupportAutoModeChanged()

                        Case e.RootEvent.Property Is Me.TemperatureSetpointLimitMode
                            Me.UpdateConfigurationAfterTemperatureSetpointLimitModeChanged()

                        Case e.RootEvent.Property Is Me.TemperatureSetpointLimitRangeMinValue
                            Me.UpdateConfigurationAfterTemperatureSetpointLimitRangeMinValueChanged()

                        Case e.RootEvent.Property Is Me.TemperatureSetpointLimitRangeMaxValue
                            Me.UpdateConfigurationAfterTemperatureSetpointLimitRangeMaxValueChanged()

                        Case e.RootEvent.Property Is Me.TemperatureSetpointLimitRelativeValue
                            Me.UpdateConfigurationAfterTemperatureSetpointLimitRelativeValueChanged()

                        Case e.RootEvent.Property Is Me.TemperatureSetpointDefault
                            Me.UpdateConfigurationAfterTemperatureSetpointDefaultChanged()

                        ' Both conditions are required: the event must come through the setpoint
                        ' holder property, and its root must be that holder's ValueIndex.
                        Case (e.Property Is Me.TemperatureSetpointValue) AndAlso (e.RootEvent.Property Is Me.TemperatureSetpointValue.Value.ValueIndex)
                            Me.UpdateConfigurationAfterTemperatureSetpointValueValueIndexChanged()

                        ' Any other change arriving through the setpoint holder only refreshes
                        ' units and ranges.
                        Case e.Property Is Me.TemperatureSetpointValue
                            Me.UpdateConfigurationAfterTemperatureSetpointValueChanged()

                        Case e.RootEvent.Property Is ShowFanSpeed
                            Me.UpdateConfigurationAfterShowFanSpeedChanged()

                        Case e.RootEvent.Property Is FanSpeedSupportAutoMode
                            Me.UpdateConfigurationAfterFanSpeedSupportAutoModeChanged()

                        Case e.RootEvent.Property Is FanSpeedMode
                            Me.UpdateConfigurationAfterFanSpeedModeChanged()

                        ' For the analog fan speed holder only a ValueIndex change is handled;
                        ' other changes inside that holder match no case.
                        Case (e.Property Is Me.FanSpeedAnalogValue) AndAlso (e.RootEvent.Property Is Me.FanSpeedAnalogValue.Value.ValueIndex)
                            Me.UpdateConfigurationAfterFanSpeedAnalogValueValueIndexChanged()

                        Case e.RootEvent.Property Is ShowHvacMode
                            Me.UpdateConfigurationAfterShowHvacModeChanged()

                        Case e.RootEvent.Property Is ShowLight
                            Me.UpdateConfigurationAfterShowLightChanged()

                        Case e.RootEvent.Property Is ShowSunblind
                            Me.UpdateConfigurationAfterShowSunblindChanged()

                        Case e.RootEvent.Property Is ShowCustomImage
                            Me.UpdateConfigurationAfterShowCustomImageChanged()

                        Case e.RootEvent.Property Is ShowEcoVue
                            Me.UpdateConfigurationAfterShowEcoVueChanged()

                        Case e.RootEvent.Property Is ShowOccupancy
                            Me.UpdateConfigurationAfterShowOccupancyChanged()

                        Case e.RootEvent.Property Is ShowLogo
                            Me.UpdateConfigurationAfterShowLogoChanged()

                        Case e.RootEvent.Property Is ShowCustomActions
                            Me.UpdateConfigurationAfterShowCustomActionsChanged()

                        Case e.RootEvent.Property Is ShowSchedules
                            Me.UpdateConfigurationAfterShowSchedulesChanged()

                    End Select
                Finally
                    Me.m_ManualChange = False
                End Try
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Copies the owning property's display name onto the holder's index property, so the index
        ''' is labelled like the property holding it. Nothing happens if the owning property has no
        ''' DisplayName attribute.
        ''' </summary>
        Private Sub UpdateReferenceHolderIndexDisplayNameFromOwningProperty(ByVal referenceHolder As ISmartSenseReferenceHolder, ByVal owningProp As ObjectProperty)
            Dim displayNameAttr As DisplayNameAttribute = owningProp.GetAttribute(Of DisplayNameAttribute)()
            If displayNameAttr IsNot Nothing Then
                referenceHolder.ReferenceIndexProperty.AddAttribute(New DisplayNameAttribute(displayNameAttr.DisplayName))
            End If
        End Sub

        ''' <summary>
        ''' The pattern used by most routines below: reassign the value first, then recompute
        ''' operational state inside one batch scope. Attribute work is skipped during
        ''' deserialization or an update.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowTemperatureChanged()
            Me.AssignTemperatureValue()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateTemperatureValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Three values are reassigned together because the setpoint, its feedback and the
        ''' heating/cooling value all depend on ShowTemperatureSetpoint.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowTemperatureSetpointChanged()
            Me.AssignTemperatureSetpointValue()
            Me.AssignTemperatureSetpointFeedbackValue()
            Me.AssignHeatingCoolingValue()

            ' Holder properties are not rebuilt while copying or while reference holder updates
            ' are suspended.
            If Me.InCopy = False AndAlso Me.IsReferenceHolderObjectsUpdateSuspended = False Then
                Me.UpdateTemperatureSetpointValueProperties()
                Me.UpdateTemperatureSetpointFeedbackValueProperties()
            End If

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateTemperatureSetpointSupportAutoModeOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointFeedbackValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointDefaultOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointIncrementOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointLimitModeOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointLimitRangeMinValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointLimitRangeMaxValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateTemperatureSetpointLimitRelativeValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateHeatingCoolingValueOperationalState(ConfigurationAction.Assign)
                    ' Units and ranges are recalculated last, after every setpoint-related
                    ' operational state has been set.
                    Me.UpdateConfigurationUnitsAndRanges(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Propagates the auto mode choice into the setpoint value's SupportNullValue. This happens
        ''' only when value management is on and the value is user-configurable; otherwise the
        ''' change has no effect on the value.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointSupportAutoModeChanged()
            If (Me.InCopy = False) AndAlso (Me.IsReferenceHolderObjectsUpdateSuspended = False) AndAlso (Me.TemperatureSetpointValue IsNot Nothing) AndAlso (Me.TemperatureSetpointValue.Value.ValueManagementEnabled.Value) Then
                Dim value As SmartSenseNumericValue = Me.TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()
                If (value IsNot Nothing) AndAlso value.IsConfigurableByUser Then
                    Me.UpdateTemperatureSetpointValueSupportNullValue(value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows the assign-then-operational-state pattern for humidity.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowHumidityChanged()
            Me.AssignHumidityValue()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateHumidityValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If

        End Sub

        ''' <summary>
        ''' Follows the assign-then-operational-state pattern for CO2.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowCo2Changed()
            Me.AssignCo2Value()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateCo2ValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' All six fan speed values are reassigned, covering on/off, level and analog with their
        ''' feedbacks, because showing or hiding fan speed affects every variant.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowFanSpeedChanged()
            Me.AssignFanSpeedOnOffValue()
            Me.AssignFanSpeedOnOffFeedbackValue()
            Me.AssignFanSpeedLevelValue()
            Me.AssignFanSpeedLevelFeedbackValue()
            Me.AssignFanSpeedAnalogValue()
            Me.AssignFanSpeedAnalogFeedbackValue()

            If Me.InCopy = False AndAlso Me.IsReferenceHolderObjectsUpdateSuspended = False Then
                Me.UpdateFanSpeedAnalogValueProperties()
            End If

            ' Unlike the fan mode change, this also refreshes the state of FanSpeedMode and
            ' FanSpeedSupportAutoMode themselves.
            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateFanSpeedModeOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedOnOffValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedOnOffFeedbackValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedLevelValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedLevelFeedbackValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedAnalogValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedAnalogFeedbackValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedSupportAutoModeOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Mirror of the temperature auto mode routine for the analog fan speed value, with the
        ''' same value management and user-configurable conditions.
        ''' </summary>
        Private Sub UpdateConfigurationAfterFanSpeedSupportAutoModeChanged()
            If (Me.InCopy = False) AndAlso (Me.IsReferenceHolderObjectsUpdateSuspended = False) AndAlso (Me.FanSpeedAnalogValue IsNot Nothing) AndAlso (Me.FanSpeedAnalogValue.Value.ValueManagementEnabled.Value) Then
                Dim value As SmartSenseNumericValue = Me.FanSpeedAnalogValue.Value.GetValue(Of SmartSenseNumericValue)()
                If (value IsNot Nothing) AndAlso value.IsConfigurableByUser Then
                    Me.UpdateFanSpeedAnalogValueSupportNullValue(value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same reassignment as the ShowFanSpeed change, but FanSpeedMode and
        ''' FanSpeedSupportAutoMode states are left alone, since the mode is the property being
        ''' edited.
        ''' </summary>
        Private Sub UpdateConfigurationAfterFanSpeedModeChanged()
            Me.AssignFanSpeedOnOffValue()
            Me.AssignFanSpeedOnOffFeedbackValue()
            Me.AssignFanSpeedLevelValue()
            Me.AssignFanSpeedLevelFeedbackValue()
            Me.AssignFanSpeedAnalogValue()
            Me.AssignFanSpeedAnalogFeedbackValue()

            If Me.InCopy = False AndAlso Me.IsReferenceHolderObjectsUpdateSuspended = False Then
                Me.UpdateFanSpeedAnalogValueProperties()
            End If

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateFanSpeedOnOffValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedOnOffFeedbackValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedLevelValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedLevelFeedbackValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedAnalogValueOperationalState(ConfigurationAction.Assign)
                    Me.UpdateFanSpeedAnalogFeedbackValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Takes the auto mode setting from the newly indexed value. If this write raises a change
        ''' event, it is rejected because m_ManualChange is still set, so the value is not written
        ''' back.
        ''' </summary>
        Private Sub UpdateConfigurationAfterFanSpeedAnalogValueValueIndexChanged()
            Dim value As SmartSenseNumericValue = Me.FanSpeedAnalogValue.Value.GetValue(Of SmartSenseNumericValue)()
            If value IsNot Nothing Then
                Me.FanSpeedSupportAutoMode.Value = value.SupportNullValue.Value
            End If
        End Sub

        ''' <summary>
        ''' The eco mode state is refreshed alongside the HVAC value because its effective value
        ''' depends on ShowHvacMode.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowHvacModeChanged()
            Me.AssignHvacModeValue()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateHvacModeSupportEcoModeOperationalState(ConfigurationAction.Assign)
                    Me.UpdateHvacModeValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Follows the assign-then-operational-state pattern for the EcoVue value.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowEcoVueChanged()
            Me.AssignEcoVueValue()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateEcoVueValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Follows the assign-then-operational-state pattern for the occupancy value.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowOccupancyChanged()
            Me.AssignOccupancyValue()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateOccupancyValueOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Reassigns the light group definition, then refreshes its operational state.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowLightChanged()
            Me.AssignLightGroupDefinition()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateLightGroupDefinitionOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Reassigns the sunblind group definition, then refreshes its operational state.
        ''' </summary>
        Private Sub UpdateConfigurationAfterShowSunblindChanged()
            Me.AssignSunblindGroupDefinition()

            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateSunblindGroupDefinitionOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Pulls the limits from the newly indexed value. In Absolute mode, a value with Minimum
        ''' 16, Maximum 28 and DefaultValue 21 sets range min 16, max 28 and default 21. In any
        ''' other mode only the relative limit is set, to 28.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointValueValueIndexChanged()
            Dim value As SmartSenseNumericValue = Me.TemperatureSetpointValue.Value.GetValue(Of SmartSenseNumericValue)()

            If value IsNot Nothing Then
                Me.UpdateTemperatureSetpointSupportAutoModeValue(value.SupportNullValue.Value)

                If Me.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute Then
                    Me.UpdateTemperatureSetpointLimitRangeMinValue(value.Minimum.Value)
                    Me.UpdateTemperatureSetpointLimitRangeMaxValue(value.Maximum.Value)
                    Me.UpdateTemperatureSetpointDefaultValue(value.DefaultValue.Value)
                Else
                    Me.UpdateTemperatureSetpointLimitRelativeValue(value.Maximum.Value)
                End If
            End If

            ' Units and ranges are refreshed even when the new index resolves to no numeric value.
            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateConfigurationUnitsAndRanges(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' A change within the setpoint holder other than its index only affects units and ranges;
        ''' stored limits are kept.
        ''' </summary>
        Private Sub UpdateConfigurationAfterTemperatureSetpointValueChanged()
            If Me.ShouldHandleAttributes Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    Me.UpdateConfigurationUnitsAndRanges(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

#End Region

    End Class

End Namespace
