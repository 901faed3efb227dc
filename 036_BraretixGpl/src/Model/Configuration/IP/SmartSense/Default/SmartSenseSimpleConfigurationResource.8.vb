' Keeps a SmartSense configuration's value holders, group definitions and images in step with its
' Show flags and fan speed mode. Each Assign method copies a flag into its holder's
' management-enabled setting, then attaches or detaches a value only when that setting actually
' changes, calling Save on the holder's property after any index change. Auto-created values are
' tracked per holder in ValueHolderAutoValueRegistrationInfos as an index plus CRC, and the detach
' paths compare against that entry so only an index this class registered is cleared. Image
' handling reconciles the stored default logo with the built-in one, creates custom image and logo
' entries when they become shown, and can remove every image the holders reference.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.SmartSense.Default


    ''' <summary>
    ''' Configuration resource for SmartSense.
    ''' </summary>
    Partial Public Class SmartSenseSimpleConfigurationResource
        Inherits SmartSenseConfigurationResource

        ''' <summary>
        ''' Records which value was auto-created for a holder. A Nothing value still writes an
        ''' entry, with index -1 and no CRC, so later lookups treat the holder as having no auto
        ''' value, the same as a holder that was never registered.
        ''' </summary>
        Protected Sub RegisterAutoValue(valueHolder As SmartSenseEntityValueHolder, value As SmartSenseValue)

            If value Is Nothing Then

                SetValueHolderAutoValueRegistrationInfos(valueHolder, -1, Nothing)
            Else

                SetValueHolderAutoValueRegistrationInfos(valueHolder, value.Index, value.ComputeConfigurationCrc())
            End If
        End Sub

        ''' <summary>
        ''' The CRC must be read before UnRegisterAutoValue runs, because that call deletes the
        ''' holder's entry and the CRC lookup would then return Nothing. The result of
        ''' ValueManager.TryRemoveAutoValueIfUnused is passed back so callers reset the holder's
        ''' index only when it returns True. DirectCast throws if the holder is not a
        ''' SmartSenseEntityValueHolder.
        ''' </summary>
        Protected Function TryRemoveAndUnregisterAutoValue(valueIndex As Integer, valueHolder As SmartSenseValueHolder) As Boolean

            Dim valueCrc = GetValueHolderAutoValueRegistrationInfosCrc(DirectCast(valueHolder, SmartSenseEntityValueHolder))

            UnRegisterAutoValue(DirectCast(valueHolder, SmartSenseEntityValueHolder))

            ' The holder's registration entry is already gone at this point, whether or not the
            ' value manager removes the value.
            Return ValueManager.TryRemoveAutoValueIfUnused(valueIndex, valueCrc)
        End Function

        ''' <summary>
        ''' Drops only the registration bookkeeping for the holder. The holder's ValueIndex and the
        ''' value itself are left as they are.
        ''' </summary>
        Protected Sub UnRegisterAutoValue(valueHolder As SmartSenseEntityValueHolder)

            RemoveValueHolderAutoValueRegistrationInfosIndex(valueHolder)
        End Sub

        ''' <summary>
        ''' The management flag follows ShowTemperature every time. The internal temperature value
        ''' is created whenever the index is -1, even while the flag is False, so this holder always
        ''' ends up pointing at a value.
        ''' </summary>
        Private Sub AssignTemperatureValue()
            TemperatureValue.Value.ValueManagementEnabled.Value = ShowTemperature.Value

            ' -1 marks "no value assigned". A holder that already has an index keeps it, so
            ' repeated calls do not create duplicate values.
            If TemperatureValue.Value.ValueIndex.Value = -1 Then

                TemperatureValue.Value.ValueIndex.Value = ValueManager.Factory.CreateInternalSpaceTempValue().Index
                TemperatureValue.Save()
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as the temperature holder: the flag tracks ShowHumidity, and an internal
        ''' relative humidity value is created only while the index is still -1.
        ''' </summary>
        Private Sub AssignHumidityValue()
            HumidityValue.Value.ValueManagementEnabled.Value = ShowHumidity.Value

            If HumidityValue.Value.ValueIndex.Value = -1 Then

                HumidityValue.Value.ValueIndex.Value = ValueManager.Factory.CreateInternalRelativeHumidityValue().Index
                HumidityValue.Save()
            End If
        End Sub

        ''' <summary>
        ''' Same pattern for CO2: the flag tracks ShowCo2, and an internal CO2 level value is
        ''' created and saved only when none is assigned yet.
        ''' </summary>
        Private Sub AssignCo2Value()
            Co2Value.Value.ValueManagementEnabled.Value = ShowCo2.Value

            If Co2Value.Value.ValueIndex.Value = -1 Then

                Co2Value.Value.ValueIndex.Value = ValueManager.Factory.CreateInternalCO2LevelValue().Index
                Co2Value.Save()
            End If
        End Sub

        ''' <summary>
        ''' Acts only on a change of the management flag. On False to True it creates a value if the
        ''' holder has none. On True to False it detaches the holder's index, but only when that
        ''' index is the one registered as this holder's auto value, and only if the value manager
        ''' agrees to remove it.
        ''' </summary>
        Private Sub AssignTemperatureSetpointValue()

            Const auto = True
            Dim previousValueManagementEnabled = TemperatureSetpointValue.Value.ValueManagementEnabled.Value
            ' Captured before the flag changes, because the removal branch needs the index that
            ' was registered while the holder was still managed.
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(TemperatureSetpointValue.Value)

            TemperatureSetpointValue.Value.ValueManagementEnabled.Value = ShowTemperatureSetpoint.Value

            ' With no transition nothing is created or removed. For example, a flag that stays
            ' True with index -1 is left at -1 here.
            If previousValueManagementEnabled = TemperatureSetpointValue.Value.ValueManagementEnabled.Value Then Return

            ' Case auto is the True branch and Case Else the False branch. The same layout is used
            ' by every auto-value Assign method below.
            Select Case TemperatureSetpointValue.Value.ValueManagementEnabled.Value

                Case auto
                    If TemperatureSetpointValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Temperature Setpoint", TemperatureSetpointValue.Value)
                    End If

                Case Else
                    ' The index check protects an index chosen by the user. For example, if 5 was
                    ' registered but the holder now points to 7, the value at 7 is left attached.
                    ' If the holder still points to 5, it is detached.
                    If TemperatureSetpointValue.Value.ValueIndex.Value <> -1 AndAlso
                            TemperatureSetpointValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        ' If the value manager declines the removal, the holder keeps its index
                        ' and nothing is saved, while its registration entry has already been
                        ' dropped.
                        If TryRemoveAndUnregisterAutoValue(TemperatureSetpointValue.Value.ValueIndex.Value, TemperatureSetpointValue.Value) Then

                            TemperatureSetpointValue.Value.ValueIndex.Value = -1
                            TemperatureSetpointValue.Save()
                        End If
                    End If
            End Select

        End Sub


        ''' <summary>
        ''' The flag is True only when ShowTemperatureSetpoint is on and
        ''' IsTemperatureSetpointSupportAutoModeAvailable() returns True, so either of them turning
        ''' off counts as a True to False transition.
        ''' </summary>
        Private Sub AssignTemperatureSetpointFeedbackValue()

            Const auto = True
            Dim previousValueManagementEnabled = TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(TemperatureSetpointFeedbackValue.Value)

            TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value = ShowTemperatureSetpoint.Value AndAlso IsTemperatureSetpointSupportAutoModeAvailable()

            If previousValueManagementEnabled = TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value Then Return

            Select Case TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value

                Case auto
                    If TemperatureSetpointFeedbackValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Temperature Setpoint Feedback", TemperatureSetpointFeedbackValue.Value)
                    End If

                Case Else
                    ' This branch resets the index directly, without calling
                    ' TryRemoveAndUnregisterAutoValue. The value manager is not asked to remove
                    ' the value, and the holder's registration entry is left in
                    ' ValueHolderAutoValueRegistrationInfos.
                    If TemperatureSetpointFeedbackValue.Value.ValueIndex.Value <> -1 AndAlso
                            TemperatureSetpointFeedbackValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        TemperatureSetpointFeedbackValue.Value.ValueIndex.Value = -1
                        TemperatureSetpointFeedbackValue.Save()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Driven by ShowTemperatureSetpoint, the same flag as the setpoint holder. The two holders
        ''' therefore switch together, and both go through TryRemoveAndUnregisterAutoValue when they
        ''' are detached.
        ''' </summary>
        Private Sub AssignHeatingCoolingValue()

            Const auto = True
            Dim previousValueManagementEnabled = HeatingCoolingValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(HeatingCoolingValue.Value)

            HeatingCoolingValue.Value.ValueManagementEnabled.Value = ShowTemperatureSetpoint.Value

            If previousValueManagementEnabled = HeatingCoolingValue.Value.ValueManagementEnabled.Value Then Return

            Select Case HeatingCoolingValue.Value.ValueManagementEnabled.Value

                Case auto
                    If HeatingCoolingValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Heating/Cooling Status", HeatingCoolingValue.Value)
                    End If

                Case Else
                    If HeatingCoolingValue.Value.ValueIndex.Value <> -1 AndAlso
                            HeatingCoolingValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        If TryRemoveAndUnregisterAutoValue(HeatingCoolingValue.Value.ValueIndex.Value, HeatingCoolingValue.Value) Then

                            HeatingCoolingValue.Value.ValueIndex.Value = -1
                            HeatingCoolingValue.Save()
                        End If
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' The flag comes from GetEffectiveShowHvacModeValue() rather than from a plain Show
        ''' property. When it is turned off, the registered index is cleared directly and the value
        ''' manager is not consulted.
        ''' </summary>
        Private Sub AssignHvacModeValue()

            Dim auto = True
            Dim previousValueManagementEnabled = HvacModeValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(HvacModeValue.Value)

            HvacModeValue.Value.ValueManagementEnabled.Value = GetEffectiveShowHvacModeValue()

            If previousValueManagementEnabled = HvacModeValue.Value.ValueManagementEnabled.Value Then Exit Sub

            Select Case HvacModeValue.Value.ValueManagementEnabled.Value

                Case auto
                    If HvacModeValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("HVAC Mode", HvacModeValue.Value)
                    End If

                Case Else
                    If HvacModeValue.Value.ValueIndex.Value <> -1 AndAlso
                            HvacModeValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        HvacModeValue.Value.ValueIndex.Value = -1
                        HvacModeValue.Save()
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Managed only while ShowFanSpeed is on and FanSpeedMode is OnOff. For example, switching
        ''' the mode from OnOff to Level with ShowFanSpeed on takes this flag from True to False and
        ''' detaches its auto value, while the Level holders go from False to True and get new
        ''' values.
        ''' </summary>
        Private Sub AssignFanSpeedOnOffValue()

            Const auto = True
            Dim previousValueManagementEnabled = FanSpeedOnOffValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(FanSpeedOnOffValue.Value)

            ' A change of FanSpeedMode alone can trigger a transition here, even when ShowFanSpeed
            ' stays the same.
            FanSpeedOnOffValue.Value.ValueManagementEnabled.Value = ShowFanSpeed.Value AndAlso FanSpeedMode.Value = SmartSenseFanSpeedMode.OnOff

            If previousValueManagementEnabled = FanSpeedOnOffValue.Value.ValueManagementEnabled.Value Then Return

            Select Case FanSpeedOnOffValue.Value.ValueManagementEnabled.Value

                Case auto
                    If FanSpeedOnOffValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Fan Speed On/Off", FanSpeedOnOffValue.Value)
                    End If

                Case Else
                    If FanSpeedOnOffValue.Value.ValueIndex.Value <> -1 AndAlso
                            FanSpeedOnOffValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        FanSpeedOnOffValue.Value.ValueIndex.Value = -1
                        FanSpeedOnOffValue.Save()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Uses the same condition as the OnOff command holder, so the two always switch together.
        ''' Each holder keeps its own registration entry and previous-index comparison.
        ''' </summary>
        Private Sub AssignFanSpeedOnOffFeedbackValue()

            Const auto = True
            Dim previousValueManagementEnabled = FanSpeedOnOffFeedbackValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(FanSpeedOnOffFeedbackValue.Value)

            FanSpeedOnOffFeedbackValue.Value.ValueManagementEnabled.Value = ShowFanSpeed.Value AndAlso FanSpeedMode.Value = SmartSenseFanSpeedMode.OnOff

            If previousValueManagementEnabled = FanSpeedOnOffFeedbackValue.Value.ValueManagementEnabled.Value Then Return

            Select Case FanSpeedOnOffFeedbackValue.Value.ValueManagementEnabled.Value

                Case auto
                    If FanSpeedOnOffFeedbackValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Fan Speed On/Off Feedback", FanSpeedOnOffFeedbackValue.Value)
                    End If

                Case Else
                    If FanSpeedOnOffFeedbackValue.Value.ValueIndex.Value <> -1 AndAlso
                            FanSpeedOnOffFeedbackValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        FanSpeedOnOffFeedbackValue.Value.ValueIndex.Value = -1
                        FanSpeedOnOffFeedbackValue.Save()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Managed only while ShowFanSpeed is on and FanSpeedMode is Level. Because the modes
        ''' exclude each other, at most one group of the OnOff, Level and Analog holders is managed
        ''' at any time.
        ''' </summary>
        Private Sub AssignFanSpeedLevelValue()

            Const auto = True
            Dim previousValueManagementEnabled = FanSpeedLevelValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(FanSpeedLevelValue.Value)

            FanSpeedLevelValue.Value.ValueManagementEnabled.Value = ShowFanSpeed.Value AndAlso FanSpeedMode.Value = SmartSenseFanSpeedMode.Level

            If previousValueManagementEnabled = FanSpeedLevelValue.Value.ValueManagementEnabled.Value Then Return

            Select Case FanSpeedLevelValue.Value.ValueManagementEnabled.Value

                Case auto
                    If FanSpeedLevelValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Fan Speed Level", FanSpeedLevelValue.Value)
                    End If

                Case Else
                    If FanSpeedLevelValue.Value.ValueIndex.Value <> -1 AndAlso
                            FanSpeedLevelValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        FanSpeedLevelValue.Value.ValueIndex.Value = -1
                        FanSpeedLevelValue.Save()
                    End If
            End Select


        End Sub

        ''' <summary>
        ''' This is the feedback counterpart of the Level holder and uses the same flag condition.
        ''' Its auto value is created under its own label and detached by resetting the index.
        ''' </summary>
        Private Sub AssignFanSpeedLevelFeedbackValue()

            Const auto = True
            Dim previousValueManagementEnabled = FanSpeedLevelFeedbackValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(FanSpeedLevelFeedbackValue.Value)

            FanSpeedLevelFeedbackValue.Value.ValueManagementEnabled.Value = ShowFanSpeed.Value AndAlso FanSpeedMode.Value = SmartSenseFanSpeedMode.Level

            If previousValueManagementEnabled = FanSpeedLevelFeedbackValue.Value.ValueManagementEnabled.Value Then Return

            Select Case FanSpeedLevelFeedbackValue.Value.ValueManagementEnabled.Value

                Case auto
                    If FanSpeedLevelFeedbackValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Fan Speed Level Feedback", FanSpeedLevelFeedbackValue.Value)
                    End If

                Case Else
                    If FanSpeedLevelFeedbackValue.Value.ValueIndex.Value <> -1 AndAlso
                            FanSpeedLevelFeedbackValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        FanSpeedLevelFeedbackValue.Value.ValueIndex.Value = -1
                        FanSpeedLevelFeedbackValue.Save()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Managed only while ShowFanSpeed is on and FanSpeedMode is Analog. Turning ShowFanSpeed
        ''' off takes whichever fan group was active from True to False.
        ''' </summary>
        Private Sub AssignFanSpeedAnalogValue()

            Const auto = True
            Dim previousValueManagementEnabled = FanSpeedAnalogValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(FanSpeedAnalogValue.Value)

            FanSpeedAnalogValue.Value.ValueManagementEnabled.Value = ShowFanSpeed.Value AndAlso FanSpeedMode.Value = SmartSenseFanSpeedMode.Analog

            If previousValueManagementEnabled = FanSpeedAnalogValue.Value.ValueManagementEnabled.Value Then Return

            Select Case FanSpeedAnalogValue.Value.ValueManagementEnabled.Value

                Case auto
                    If FanSpeedAnalogValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Fan Speed Analog", FanSpeedAnalogValue.Value)
                    End If

                Case Else
                    If FanSpeedAnalogValue.Value.ValueIndex.Value <> -1 AndAlso
                            FanSpeedAnalogValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        FanSpeedAnalogValue.Value.ValueIndex.Value = -1
                        FanSpeedAnalogValue.Save()
                    End If
            End Select


        End Sub

        ''' <summary>
        ''' Analog feedback follows the same condition as the Analog command holder. A manually
        ''' assigned index survives being hidden, because the index does not match the previously
        ''' registered auto index.
        ''' </summary>
        Private Sub AssignFanSpeedAnalogFeedbackValue()

            Const auto = True
            Dim previousValueManagementEnabled = FanSpeedAnalogFeedbackValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(FanSpeedAnalogFeedbackValue.Value)

            FanSpeedAnalogFeedbackValue.Value.ValueManagementEnabled.Value = ShowFanSpeed.Value AndAlso FanSpeedMode.Value = SmartSenseFanSpeedMode.Analog

            If previousValueManagementEnabled = FanSpeedAnalogFeedbackValue.Value.ValueManagementEnabled.Value Then Return

            Select Case FanSpeedAnalogFeedbackValue.Value.ValueManagementEnabled.Value

                Case auto
                    If FanSpeedAnalogFeedbackValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Fan Speed Analog Feedback", FanSpeedAnalogFeedbackValue.Value)
                    End If

                Case Else
                    If FanSpeedAnalogFeedbackValue.Value.ValueIndex.Value <> -1 AndAlso
                            FanSpeedAnalogFeedbackValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        FanSpeedAnalogFeedbackValue.Value.ValueIndex.Value = -1
                        FanSpeedAnalogFeedbackValue.Save()
                    End If
            End Select


        End Sub


        ''' <summary>
        ''' The flag tracks ShowEcoVue. An auto value is created on the first transition to shown,
        ''' and the registered index is cleared when the holder is hidden.
        ''' </summary>
        Private Sub AssignEcoVueValue()

            Const auto = True
            Dim previousValueManagementEnabled = EcoVueValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(EcoVueValue.Value)

            EcoVueValue.Value.ValueManagementEnabled.Value = ShowEcoVue.Value

            If previousValueManagementEnabled = EcoVueValue.Value.ValueManagementEnabled.Value Then Return

            Select Case EcoVueValue.Value.ValueManagementEnabled.Value

                Case auto
                    If EcoVueValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Eco-Vue Status", EcoVueValue.Value)
                    End If

                Case Else
                    If EcoVueValue.Value.ValueIndex.Value <> -1 AndAlso
                            EcoVueValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        EcoVueValue.Value.ValueIndex.Value = -1
                        EcoVueValue.Save()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' The flag tracks ShowOccupancy, with the same create-on-show and clear-on-hide handling
        ''' as the other status holders.
        ''' </summary>
        Private Sub AssignOccupancyValue()

            Const auto = True
            Dim previousValueManagementEnabled = OccupancyValue.Value.ValueManagementEnabled.Value
            Dim previousAutoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(OccupancyValue.Value)

            OccupancyValue.Value.ValueManagementEnabled.Value = ShowOccupancy.Value

            If previousValueManagementEnabled = OccupancyValue.Value.ValueManagementEnabled.Value Then Return

            Select Case OccupancyValue.Value.ValueManagementEnabled.Value

                Case auto
                    If OccupancyValue.Value.ValueIndex.Value = -1 Then

                        CreateAndRegisterAutoValue("Occupancy Status", OccupancyValue.Value)
                    End If

                Case Else
                    If OccupancyValue.Value.ValueIndex.Value <> -1 AndAlso
                            OccupancyValue.Value.ValueIndex.Value = previousAutoValueIndex Then

                        OccupancyValue.Value.ValueIndex.Value = -1
                        OccupancyValue.Save()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' The flag is refreshed on every call, but the definition index is assigned only once.
        ''' After the index is no longer -1, the method returns early and keeps the existing
        ''' definition.
        ''' </summary>
        Private Sub AssignLightGroupDefinition()

            LightGroupDefinition.Value.GroupDefinitionManagementEnabled.Value = ShowLight.Value
            If LightGroupDefinition.Value.GroupDefinitionIndex.Value <> -1 Then Return

            ' An existing light group definition is reused before a new one is created, so several
            ' calls end up pointing at the first definition returned by the manager.
            Dim lightGroupDef = GroupDefinitionManager.GetGroupDefinitions(Of SmartSenseLightGroupDefinition).
                FirstOrDefault()

            If lightGroupDef Is Nothing Then
                ' CreateGroupDefinition returns a base type, so CType narrows it. The cast throws
                ' if the manager hands back a different type.
                lightGroupDef = CType(GroupDefinitionManager.CreateGroupDefinition(GetType(SmartSenseLightGroupDefinition), 1), SmartSenseLightGroupDefinition)
            End If

            LightGroupDefinition.Value.GroupDefinitionIndex.Value = lightGroupDef.Index
            LightGroupDefinition.Save()
        End Sub

        ''' <summary>
        ''' Mirrors the light group handling for sunblinds: the flag tracks ShowSunblind, the first
        ''' existing sunblind definition is reused, and a new one is created only if none exists.
        ''' </summary>
        Private Sub AssignSunblindGroupDefinition()

            SunblindGroupDefinition.Value.GroupDefinitionManagementEnabled.Value = ShowSunblind.Value

            If SunblindGroupDefinition.Value.GroupDefinitionIndex.Value <> -1 Then Return

            Dim sunblindGroupDef = GroupDefinitionManager.
                GetGroupDefinitions(Of SmartSenseSunblindGroupDefinition).
                FirstOrDefault()

            If sunblindGroupDef Is Nothing Then
                sunblindGroupDef = CType(GroupDefinitionManager.CreateGroupDefinition(GetType(SmartSenseSunblindGroupDefinition), 1), SmartSenseSunblindGroupDefinition)
            End If

            SunblindGroupDefinition.Value.GroupDefinitionIndex.Value = sunblindGroupDef.Index
            SunblindGroupDefinition.Save()
        End Sub

        ''' <summary>
        ''' Returns the image named "DefaultLogo", creating it if it is missing. An existing image
        ''' whose DataCrc differs from the built-in default's is overwritten with DefaultLogoBitmap,
        ''' so user edits to that image do not persist past this call.
        ''' </summary>
        Public Function GetOrCreateDefaultLogo() As SmartSenseCustomImage

            Const DEFAULT_LOGO_IMAGE_NAME As String = "DefaultLogo"
            Dim defaultLogoImage = CustomImageManager.GetCustomImage(DEFAULT_LOGO_IMAGE_NAME)

            If defaultLogoImage IsNot Nothing Then

                ' The built-in entry is looked up only when a stored image exists, because it
                ' serves solely as the reference CRC for the comparison below.
                Dim builtinDefaultLogoImage = SmartSenseCustomImageManager.BuiltInCustomImages.Item(DEFAULT_LOGO_IMAGE_NAME)
                If defaultLogoImage.DataCrc.Value <> builtinDefaultLogoImage.DataCrc.Value Then

                    defaultLogoImage.UpdateData(DefaultLogoBitmap)
                End If

                Return defaultLogoImage
            End If

            ' When no image has that name, a new one is created, named, and given the default
            ' bitmap data.
            defaultLogoImage = CustomImageManager.CreateCustomImage()
            defaultLogoImage.Name.Value = DEFAULT_LOGO_IMAGE_NAME

            defaultLogoImage.UpdateData(DefaultLogoBitmap)

            Return defaultLogoImage
        End Function

        ''' <summary>
        ''' Differs from AssignLogo in two ways: it always ensures the default logo exists first,
        ''' and it allocates a new image only when the flag goes from False to True while the holder
        ''' has no index.
        ''' </summary>
        Private Sub AssignCustomImage()
            GetOrCreateDefaultLogo()

            Dim previousValueManagementEnabled = CustomImage.Value.CustomImageManagementEnabled.Value

            CustomImage.Value.CustomImageManagementEnabled.Value = ShowCustomImage.Value

            ' Any one of these conditions ends the method: the flag did not change, the flag is
            ' now False, or an image is already assigned. Hiding the custom image therefore never
            ' removes it.
            If previousValueManagementEnabled = CustomImage.Value.CustomImageManagementEnabled.Value OrElse
                    Not CustomImage.Value.CustomImageManagementEnabled.Value OrElse
                    CustomImage.Value.CustomImageIndex.Value <> -1 Then

                Exit Sub
            End If

            ' The new image's index is stored in the holder and saved, so later calls exit through
            ' the index check above.
            Dim newCustomImage = AutoCreateCustomImage()

            CustomImage.Value.CustomImageIndex.Value = newCustomImage.Index
            CustomImage.Save()
        End Sub

        ''' <summary>
        ''' Overwrites the custom image holder's data with the default custom image bitmap. The
        ''' image's index stays the same.
        ''' </summary>
        Public Sub ResetCustomImage()

            CustomImage.Value.UpdateCustomImageData(DefaultCustomImageBitmap)
        End Sub

        ''' <summary>
        ''' The base name "CustomImage" is made unique by the manager, so repeated creations do not
        ''' collide with names already in use.
        ''' </summary>
        Private Function AutoCreateCustomImage() As SmartSenseCustomImage

            Dim newCustomImage = CustomImageManager.CreateCustomImage()

            newCustomImage.Name.Value = CustomImageManager.GetUniqueCustomImageName("CustomImage")

            ' The encoder is set up before any data is written through the holder.
            SetupCustomImageEncoder()

            ' Default data is written only when the new image has no data yet.
            If newCustomImage.Data.Value Is Nothing Then

                CustomImage.Value.UpdateCustomImageData(newCustomImage, DefaultCustomImageBitmap)
            End If

            Return newCustomImage
        End Function

        ''' <summary>
        ''' Allocates a logo image only on a False to True change of the logo flag while the holder
        ''' has no index. Hiding the logo leaves the image and its index in place.
        ''' </summary>
        Private Sub AssignLogo()
            Dim previousValueManagementEnabled = Logo.Value.CustomImageManagementEnabled.Value

            Logo.Value.CustomImageManagementEnabled.Value = ShowLogo.Value

            If previousValueManagementEnabled = Logo.Value.CustomImageManagementEnabled.Value OrElse
                   Not Logo.Value.CustomImageManagementEnabled.Value OrElse
                    Logo.Value.CustomImageIndex.Value <> -1 Then

                Exit Sub
            End If

            Dim logoImage = AutoCreateLogo()

            Logo.Value.CustomImageIndex.Value = logoImage.Index
            Logo.Save()
        End Sub

        ''' <summary>
        ''' Overwrites the logo holder's data with the default logo bitmap. The logo's index stays
        ''' the same.
        ''' </summary>
        Public Sub ResetLogo()

            Logo.Value.UpdateCustomImageData(DefaultLogoBitmap)
        End Sub

        ''' <summary>
        ''' Unlike AutoCreateCustomImage, default data is always written here, after
        ''' SetupLogoEncoder and under a unique name derived from "Logo".
        ''' </summary>
        Private Function AutoCreateLogo() As SmartSenseCustomImage

            Dim logoImage = CustomImageManager.CreateCustomImage()

            logoImage.Name.Value = CustomImageManager.GetUniqueCustomImageName("Logo")

            SetupLogoEncoder()

            Logo.Value.UpdateCustomImageData(logoImage, DefaultLogoBitmap)

            Return logoImage
        End Function


        ''' <summary>
        ''' Deletes every image that a custom image holder property of this object points to.
        ''' Holders whose index finds no image are skipped, and the holders' indexes are not reset.
        ''' </summary>
        Private Sub AutoRemoveCustomImages()

            ' Without an image manager there is nothing to look up or remove, so the method
            ' returns immediately.
            If CustomImageManager Is Nothing Then Return

            ' Collects this object's properties whose values are
            ' SmartSenseEntityCustomImageHolder. Each value is then cast to
            ' SmartSenseCustomImageHolder to read its index.
            Dim holderProperties = ObjectPropertyContainerHelper.GetContainerPropertiesOfValueType(Me, GetType(SmartSenseEntityCustomImageHolder), True)

            For Each holder In holderProperties.Select(Function(p) DirectCast(p.Value, SmartSenseCustomImageHolder))

                Dim image = CustomImageManager.GetCustomImage(holder.CustomImageIndex.Value)
                If image IsNot Nothing Then

                    CustomImageManager.RemoveCustomImage(image)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Gets the auto value index registered to the given value holder.
        ''' </summary>
        Protected Function GetValueHolderAutoValueRegistrationInfosIndex(valueHolder As SmartSenseEntityValueHolder) As Integer

            ' A Nothing holder and an unregistered holder both give -1, the same sentinel that
            ' marks an unassigned ValueIndex. The Assign methods' removal checks rely on this.
            If valueHolder Is Nothing Then

                Return -1
            ElseIf ValueHolderAutoValueRegistrationInfos.ContainsKey(valueHolder) Then

                Return ValueHolderAutoValueRegistrationInfos(valueHolder).ValueIndex
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Gets the auto value crc registered to the given value holder.
        ''' </summary>
        Protected Function GetValueHolderAutoValueRegistrationInfosCrc(valueHolder As SmartSenseEntityValueHolder) As UInteger?

            ' Returns Nothing both for a missing holder and for an entry stored without a CRC, for
            ' example one written by RegisterAutoValue with a Nothing value.
            If valueHolder Is Nothing Then

                Return Nothing
            ElseIf ValueHolderAutoValueRegistrationInfos.ContainsKey(valueHolder) Then

                Return ValueHolderAutoValueRegistrationInfos(valueHolder).ValueCrc
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Sets the auto value index and crc associated to the given value holder.
        ''' </summary>
        Protected Sub SetValueHolderAutoValueRegistrationInfos(valueHolder As SmartSenseEntityValueHolder, valueIndex As Integer, valueCrc As UInt32?)

            ' A Nothing holder is ignored, so no entry is stored for it.
            If valueHolder Is Nothing Then Exit Sub

            ' Assigning through the indexer stores a new info object for the holder, replacing any
            ' earlier entry instead of adding a second one.
            ValueHolderAutoValueRegistrationInfos(valueHolder) = New SmartSenseAutoValueRegistrationInfo(valueIndex, valueCrc)
        End Sub

        ''' <summary>
        ''' Removes the value holder from the key list.
        ''' </summary>
        Protected Sub RemoveValueHolderAutoValueRegistrationInfosIndex(valueHolder As SmartSenseEntityValueHolder)

            ' Removing a holder that has no entry leaves the collection unchanged.
            If valueHolder Is Nothing Then Exit Sub

            ValueHolderAutoValueRegistrationInfos.Remove(valueHolder)
        End Sub

#Region "TemperatureSetpoint value event handlers"

        ''' <summary>
        ''' Detaching before attaching means the handler is attached at most once, no matter how
        ''' often this runs. Removing a handler that is not attached does nothing, while adding it
        ''' twice would make it run twice per event.
        ''' </summary>
        Private Sub RefreshTemperatureSetpointValueEventHandlers()
            UnregisterTemperatureSetpointValueEventHandlers(TemperatureSetpointValue.Value)
            RegisterTemperatureSetpointValueEventHandlers(TemperatureSetpointValue.Value)
        End Sub

        ''' <summary>
        ''' Subscribes OnTemperatureSetpointValueValueCreated to the holder's ValueCreated event.
        ''' Callers should go through RefreshTemperatureSetpointValueEventHandlers so the handler is
        ''' not added twice.
        ''' </summary>
        Private Sub RegisterTemperatureSetpointValueEventHandlers(valueHolder As SmartSenseValueHolder)
            AddHandler valueHolder.ValueCreated, AddressOf OnTemperatureSetpointValueValueCreated
        End Sub

        Private Sub UnregisterTemperatureSetpointValueEventHandlers(valueHolder As SmartSenseValueHolder)
            RemoveHandler valueHolder.ValueCreated, AddressOf OnTemperatureSetpointValueValueCreated
        End Sub

#End Region

    End Class

End Namespace
