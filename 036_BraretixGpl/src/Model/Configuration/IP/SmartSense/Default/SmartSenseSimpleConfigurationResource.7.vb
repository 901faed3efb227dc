' Works out, for each configuration action, which operational attribute and default-value
' attribute each SmartSense display property should carry, and creates auto values for value
' holders. Each UpdateXxxOperationalState method acquires a PropertyAttributeBatchUpdateScope on
' this resource and queues exactly one OperationalAttribute for its target. That attribute is
' chosen from the action, a Show flag and, for the fan speed values, the current FanSpeedMode. The
' UpdateXxxDefaultValue methods queue a DefaultValueAttribute in the same way, and the
' AssignXxxDefaultValue methods wrap them in a newly acquired scope before resetting and saving
' the property for a new resource. CreateAndRegisterAutoValue builds a value through its holder
' while the CreatingAutoValue flag is raised, then links, saves and registers it.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.SmartSense.Default
    Partial Public Class SmartSenseSimpleConfigurationResource
        Inherits SmartSenseConfigurationResource

#Region "Operational Attributes (not available on back-end)"

#Region "UpdateOperationalState..."

        ''' <summary>
        ''' Only the Assign action can make the heating/cooling value operational, and only while
        ''' ShowTemperatureSetpoint is True. Assign with the flag off and every other action both
        ''' queue a non-operational Hidden attribute, so this method never leaves the value
        ''' Disabled. The attribute is keyed on the ValueIndex of the held value rather than on
        ''' HeatingCoolingValue itself.
        ''' </summary>
        Private Sub UpdateHeatingCoolingValueOperationalState(ByVal action As ConfigurationAction)
            ' Acquire is given this resource, and the Using block disposes the scope when the
            ' Select ends, after exactly one attribute addition has been queued on whichever
            ' branch ran.
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowTemperatureSetpoint.Value Then
                            ' OperationalAttribute(True) is the only form that passes no
                            ' PropertyOperationState; every non-operational form in this region
                            ' passes either Hidden or Disabled.
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HeatingCoolingValue.Value.ValueIndex, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HeatingCoolingValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    ' Every action other than Assign ends up here and hides the value whatever
                    ' ShowTemperatureSetpoint holds.
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HeatingCoolingValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Follows the same Show-flag rule as the heating/cooling value, driven by ShowFanSpeed,
        ''' but the attribute is queued on the FanSpeedMode property directly, not on an index of
        ''' its value.
        ''' </summary>
        Private Sub UpdateFanSpeedModeOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowFanSpeed.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedMode, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Fan speed values follow a two-level rule: FanSpeedMode picks which value family applies,
        ''' and ShowFanSpeed picks visibility within that family. A value whose mode is not
        ''' selected, and any non-Assign action, gets Disabled rather than Hidden, which keeps "not
        ''' applicable to this mode" apart from "turned off by ShowFanSpeed". Example: Assign with
        ''' FanSpeedMode = Level and ShowFanSpeed = False hides both Level values and disables the
        ''' OnOff and Analog values.
        ''' </summary>
        Private Sub UpdateFanSpeedOnOffValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' A FanSpeedMode outside OnOff, Level and Analog would send all six
                        ' mode-specific fan speed methods in this region down their Disabled
                        ' branch.
                        If FanSpeedMode.Value = SmartSenseFanSpeedMode.OnOff Then
                            If ShowFanSpeed.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffValue.Value.ValueIndex, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            ' A mode mismatch disables the value even when ShowFanSpeed is True.
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Mirrors UpdateFanSpeedOnOffValueOperationalState for the feedback value, with the same
        ''' OnOff mode test and ShowFanSpeed flag, so the command and its feedback get the same
        ''' attribute for any given action and state. Keep the branches of the two methods in step.
        ''' </summary>
        Private Sub UpdateFanSpeedOnOffFeedbackValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If FanSpeedMode.Value = SmartSenseFanSpeedMode.OnOff Then
                            If ShowFanSpeed.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffFeedbackValue.Value.ValueIndex, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedOnOffFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The Level counterpart of the OnOff pair: the value is operational only for Assign with
        ''' FanSpeedMode = Level and ShowFanSpeed True.
        ''' </summary>
        Private Sub UpdateFanSpeedLevelValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If FanSpeedMode.Value = SmartSenseFanSpeedMode.Level Then
                            If ShowFanSpeed.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelValue.Value.ValueIndex, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The feedback twin of the Level value; its branches match
        ''' UpdateFanSpeedLevelValueOperationalState so both switch together.
        ''' </summary>
        Private Sub UpdateFanSpeedLevelFeedbackValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If FanSpeedMode.Value = SmartSenseFanSpeedMode.Level Then
                            If ShowFanSpeed.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelFeedbackValue.Value.ValueIndex, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedLevelFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The Analog counterpart: with FanSpeedMode = Analog, ShowFanSpeed alone decides between
        ''' operational and Hidden, and any other mode yields Disabled.
        ''' </summary>
        Private Sub UpdateFanSpeedAnalogValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If FanSpeedMode.Value = SmartSenseFanSpeedMode.Analog Then
                            If ShowFanSpeed.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogValue.Value.ValueIndex, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The feedback twin of the Analog value, under the same mode and ShowFanSpeed conditions.
        ''' </summary>
        Private Sub UpdateFanSpeedAnalogFeedbackValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If FanSpeedMode.Value = SmartSenseFanSpeedMode.Analog Then
                            If ShowFanSpeed.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogFeedbackValue.Value.ValueIndex, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedAnalogFeedbackValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Disabled))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Unlike the mode-specific fan values, auto-mode support ignores FanSpeedMode. It depends
        ''' only on the action and ShowFanSpeed, falls back to Hidden rather than Disabled, and is
        ''' keyed on the FanSpeedSupportAutoMode property itself.
        ''' </summary>
        Private Sub UpdateFanSpeedSupportAutoModeOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowFanSpeed.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedSupportAutoMode, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedSupportAutoMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(FanSpeedSupportAutoMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Governed by ShowHvacMode with the Hidden fallback, and keyed on the ValueIndex of the
        ''' held HVAC mode value.
        ''' </summary>
        Private Sub UpdateHvacModeValueOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowHvacMode.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeValue.Value.ValueIndex, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeValue.Value.ValueIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Puts a browsability gate in front of ShowHvacMode. Under Assign, IsShowHvacModeBrowsable
        ''' returning False queues Disabled whatever ShowHvacMode holds. Non-Assign actions queue
        ''' Hidden instead, so Disabled can be reached only through Assign.
        ''' </summary>
        Private Sub UpdateHvacModeSupportEcoModeOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If IsShowHvacModeBrowsable() Then
                            If ShowHvacMode.Value Then
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeSupportEcoMode, New OperationalAttribute(True))
                            Else
                                operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeSupportEcoMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                            End If
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeSupportEcoMode, New OperationalAttribute(False, PropertyOperationState.Disabled))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(HvacModeSupportEcoMode, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Light group definition visibility follows ShowLight; the attribute targets the
        ''' GroupDefinitionIndex of the held group definition.
        ''' </summary>
        Private Sub UpdateLightGroupDefinitionOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowLight.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(LightGroupDefinition.Value.GroupDefinitionIndex, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(LightGroupDefinition.Value.GroupDefinitionIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(LightGroupDefinition.Value.GroupDefinitionIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Applies the same rule to the sunblind group definition, driven by ShowSunblind and keyed
        ''' on its GroupDefinitionIndex.
        ''' </summary>
        Private Sub UpdateSunblindGroupDefinitionOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowSunblind.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(SunblindGroupDefinition.Value.GroupDefinitionIndex, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(SunblindGroupDefinition.Value.GroupDefinitionIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(SunblindGroupDefinition.Value.GroupDefinitionIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Custom image and logo both key on the CustomImageIndex of their own held image; this one
        ''' is gated by ShowCustomImage.
        ''' </summary>
        Private Sub UpdateCustomImageOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowCustomImage.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(CustomImage.Value.CustomImageIndex, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(CustomImage.Value.CustomImageIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(CustomImage.Value.CustomImageIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Gated by ShowLogo. As with the other Show-flag properties, non-Assign actions hide the
        ''' logo's image index.
        ''' </summary>
        Private Sub UpdateLogoOperationalState(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        If ShowLogo.Value Then
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Logo.Value.CustomImageIndex, New OperationalAttribute(True))
                        Else
                            operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Logo.Value.CustomImageIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                        End If
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Logo.Value.CustomImageIndex, New OperationalAttribute(False, PropertyOperationState.Hidden))
                End Select
            End Using
        End Sub

#End Region

#Region "UpdateDefaultValue..."

        ''' <summary>
        ''' Under Assign, the default for ShowLight comes from GetShowLightDefaultValue; every other
        ''' action restores a fixed default of True. Nothing here changes the stored ShowLight
        ''' value, which is why AssignShowLightDefaultValue resets it separately.
        ''' </summary>
        Private Sub UpdateShowLightDefaultValue(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' DefaultValueAttribute comes from System.ComponentModel, imported at the
                        ' top of the file.
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(ShowLight, New DefaultValueAttribute(GetShowLightDefaultValue()))
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(ShowLight, New DefaultValueAttribute(True))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Same pattern for ShowSummary: the computed default from GetShowSummaryDefaultValue under
        ''' Assign, and a fixed True otherwise.
        ''' </summary>
        Private Sub UpdateShowSummaryDefaultValue(ByVal action As ConfigurationAction)
            Using operationalAttributedBatchUpdateScope As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(ShowSummary, New DefaultValueAttribute(GetShowSummaryDefaultValue()))
                    Case Else
                        operationalAttributedBatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(ShowSummary, New DefaultValueAttribute(True))
                End Select
            End Using
        End Sub

#End Region

#Region "Assign..."

        ''' <summary>
        ''' When ShouldHandleAttributes returns False the attribute update is skipped, yet a new
        ''' resource is still reset and saved, so the two steps are independent.
        ''' </summary>
        Private Sub AssignShowLightDefaultValue()
            If ShouldHandleAttributes() Then
                ' AcquireNew opens the outer scope here, while the Acquire call inside
                ' UpdateShowLightDefaultValue runs while this scope is still open.
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateShowLightDefaultValue(ConfigurationAction.Assign)
                End Using
            End If

            ' The reset follows End Using, so it runs only after the outer scope has been
            ' disposed. For a resource that is not being initialized, the stored ShowLight value
            ' is kept and only its default attribute is updated.
            If InitializingNewResource Then
                ShowLight.ResetToDefault()
                ' Save comes after ResetToDefault so that the reset value is the one stored.
                ShowLight.Save()
            End If
        End Sub

        ''' <summary>
        ''' Same sequence as AssignShowLightDefaultValue, applied to ShowSummary: an optional
        ''' attribute update in a new scope, then a reset and save only while
        ''' InitializingNewResource is True.
        ''' </summary>
        Private Sub AssignShowSummaryDefaultValue()
            If ShouldHandleAttributes() Then
                Using PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateShowSummaryDefaultValue(ConfigurationAction.Assign)
                End Using
            End If

            ' The reset and save are skipped for existing resources, so a ShowSummary value that
            ' is already stored is not overwritten by the new default.
            If InitializingNewResource Then
                ShowSummary.ResetToDefault()
                ShowSummary.Save()
            End If
        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Creates a value through the holder, gives it a unique name derived from valueName and
        ''' saves it. It then points the holder's ValueIndex at that value, saves the holder, and
        ''' registers the pair with RegisterAutoValue. The order matters: the holder reads
        ''' autoValue.Index only after the value has been created and saved, and registration comes
        ''' last, once both objects are saved.
        ''' </summary>
        Protected Sub CreateAndRegisterAutoValue(ByVal valueName As String, ByVal valueHolder As SmartSenseValueHolder)
            Dim autoValue As SmartSenseValue = Nothing
            Try
                ' CreatingAutoValue is raised only while the value is created, named and saved;
                ' the Finally block lowers it even when one of those steps throws.
                CreatingAutoValue = True
                autoValue = valueHolder.CreateValue()
                ' The name passed in is only a request; the name actually stored is whatever
                ' ValueManager.GetUniqueValueName returns for it.
                autoValue.Name.Value = ValueManager.GetUniqueValueName(valueName)
                autoValue.Save()
            Finally
                ' If an exception escapes the Try, it propagates after the flag is cleared, and
                ' the holder is neither updated nor registered.
                CreatingAutoValue = False
            End Try
            ' This step and the ones after it run with CreatingAutoValue already False.
            valueHolder.ValueIndex.Value = autoValue.Index
            valueHolder.Save()
            RegisterAutoValue(valueHolder, autoValue)
        End Sub

    End Class

End Namespace
