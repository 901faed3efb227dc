Imports Braretix.Shared.Serialization

Namespace Model.Configuration.IP.SmartSense.Default

  Partial Public Class SmartSenseSimpleConfigurationResource
    Inherits SmartSenseConfigurationResource


    ''' <inheritdoc/>
    Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo) ' Parameter is NOT nullable

      MyBase.SetObjectData(info)

      ' Data saved before TemperatureSetpointSupportAutoMode existed sets this flag. The field is
      ' not serialized, so the flag only lives on the instance just loaded.
      If Not SerializationTools.SerializationInfoContainsElementName(info, NameOf(TemperatureSetpointSupportAutoMode)) Then
        m_NeedToFixTemperatureSetpointAutoMode = True
      End If

      ' BacNet Secret Auto-Values
      ValueHolderAutoValueRegistrationInfos.Clear()

      ' Registrations are rebuilt from indexed entries AutoValueKey0 to AutoValueKey(count - 1).
      ' If the count is missing, zero or negative, the list stays empty after the Clear above.
      Dim autoValueCount As Integer
      If SerializationTools.TryGetElementInSerializationInfo(info, "AutoValueCount", autoValueCount) Then
        For index As Integer = 0 To autoValueCount - 1
          Dim smartSenseEntityValueHolder As SmartSenseEntityValueHolder = Nothing
          Dim value As Integer = -1
          Dim crc As String = String.Empty
          Dim crcValue As UInteger? = Nothing
          ' An entry whose key cannot be read is skipped. Once the key is read, AutoValueValue
          ' with the same index must exist, because GetInt32 throws if it does not.
          If SerializationTools.TryGetElementInSerializationInfo(info, "AutoValueKey" & index, smartSenseEntityValueHolder) Then
            value = info.GetInt32("AutoValueValue" & index)
            SerializationTools.TryGetElementInSerializationInfo(info, "AutoValueCrc" & index, crc)
            ' A missing or empty CRC is stored as Nothing. A non-empty CRC must parse as an
            ' unsigned integer, or UInteger.Parse throws and the load fails.
            If Not String.IsNullOrEmpty(crc) Then
              crcValue = UInteger.Parse(crc)
            End If
            SetValueHolderAutoValueRegistrationInfos(smartSenseEntityValueHolder, value, crcValue)
          End If
        Next
      End If

    End Sub


    ''' <inheritdoc/>
    Protected Overrides Sub BeginCopyFrom(source As Model.Configuration.AdvancedConfigurableResource)

      MyBase.BeginCopyFrom(source)

      If Not IsShowSchedulesBrowsable() Then
        ' In case of 'Save As' between sites, don't override HT3
        ' schedule when target site doesn't support schedule and 
        ' show schedule is disabled on source site 
        ShowSchedules.KeepDefaultOnClone = True
        ScheduleComponent.KeepDefaultOnClone = True
      End If

    End Sub


    ''' <inheritdoc/>
    Protected Overrides Sub EndCopyFrom(source As Model.Configuration.AdvancedConfigurableResource)

      MyBase.EndCopyFrom(source)

      ' This uses the same check as BeginCopyFrom so the flags set there are reset. The check is
      ' evaluated again here rather than remembered.
      If Not IsShowSchedulesBrowsable() Then
        ' In case of 'Save As' between sites, don't override HT3
        ' schedule when target site doesn't support schedule and 
        ' show schedule is disabled on source site 
        ShowSchedules.KeepDefaultOnClone = False
        ScheduleComponent.KeepDefaultOnClone = False
      End If

    End Sub


    ''' <inheritdoc/>
    Public Overrides Sub Delete()

      ' Handlers and custom images are released before the base deletion runs.
      UnregisterTemperatureSetpointValueEventHandlers(TemperatureSetpointValue.Value)
      UnregisterTemperatureSetpointFeedbackValueEventHandlers(TemperatureSetpointFeedbackValue.Value)
      UnregisterFanSpeedAnalogValueEventHandlers(FanSpeedAnalogValue.Value)
      AutoRemoveCustomImages()

      MyBase.Delete()

    End Sub


    ''' <inheritdoc/>
    Protected Overrides Sub InternalSetupResource()

      MyBase.InternalSetupResource()

      Try
        Me.m_InitializingNewResource = Me.IsNew

        SetupValueHolders()

        ' Configure custom image encoder by default based on the smart sense configuration
        ' Must be done before the image holders creation ...
        SetupCustomImageEncoder()
        SetupLogoEncoder()

        RefreshTemperatureSetpointValueEventHandlers() ' Setup secondary value, related to temperature setpoint value
        RefreshTemperatureSetpointFeedbackValueEventHandlers() ' Setup secondary value, related to temperature setpoint feedback value
        RefreshFanSpeedAnalogValueEventHandlers() ' Setup secondary value, related to analog value registration

        AssignShowLightDefaultValue()
        AssignShowSummaryDefaultValue()

        AssignTemperatureValue()
        AssignHumidityValue()
        AssignCo2Value()
        AssignTemperatureSetpointValue()
        AssignTemperatureSetpointFeedbackValue()
        AssignHeatingCoolingValue()
        AssignFanSpeedOnOffValue()
        AssignFanSpeedOnOffFeedbackValue()
        AssignFanSpeedLevelValue()
        AssignFanSpeedLevelFeedbackValue()
        AssignFanSpeedAnalogValue()
        AssignFanSpeedAnalogFeedbackValue()
        AssignHvacModeValue()
        AssignEcoVueValue()
        AssignOccupancyValue()

        AssignLightGroupDefinition()
        AssignSunblindGroupDefinition()

        AssignCustomImage()
        AssignLogo()

        FixTemperatureSetpointAutoMode()

        Me.FixCustomImageHolders()

        SetupCustomActions()

        SetupSchedules()

        UpdateConfigurationAttributes( ConfigurationAction.Assign)

        ' Save is only reached when every step above succeeds.
        Me.Save()

      Finally
        ' This runs in Finally, so the flag is cleared even when a setup step throws.
        Me.m_InitializingNewResource = False
      End Try

    End Sub


#Region "Initialization"


    ''' <summary>
    ''' Setup default value holders settings (i.e. static value activation by default).
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SetupValueHolders()

      ' Static values are enabled only for temperature, humidity and CO2.
      TemperatureValue.Value.CanUseStaticValue.Value = True
      HumidityValue.Value.CanUseStaticValue.Value = True
      Co2Value.Value.CanUseStaticValue.Value = True

    End Sub

    ''' <summary>
    ''' Configure encoder based on the type of project currently setup
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SetupCustomImageEncoder()

      ' Get the Smart Sense encoder by default (HT3)
      Dim customImageEncoder = SmartSenseCustomImageManager.BuiltInImageEncoders("CustomImage")
      ' Only the size and padding are copied from the built-in encoder, not the encoder itself.
      CustomImage.Value.CustomImageEncoder.TargetImageSize = customImageEncoder.TargetImageSize
      CustomImage.Value.CustomImageEncoder.ImagePadding = customImageEncoder.ImagePadding

    End Sub

    ''' <summary>
    ''' Configure encoder based on the type of project currently setup
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SetupLogoEncoder()

      ' Get the Smart Sense encoder by default (HT3)
      Dim logoEncoder = SmartSenseCustomImageManager.BuiltInImageEncoders("Logo")
      Logo.Value.CustomImageEncoder.TargetImageSize = logoEncoder.TargetImageSize
      Logo.Value.CustomImageEncoder.ImagePadding = logoEncoder.ImagePadding

    End Sub


#End Region


#Region "Custom Actions"

    ''' <summary>
    ''' Setup the initial values of Custom Actions
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SetupCustomActions()

      CustomActionComponent.Value.SetupCustomActionComponent()

    End Sub

#End Region

#Region "Schedules"

    ''' <summary>
    ''' Initialize the slots for Auto Cycle and Time Event components
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SetupSchedules()

      ScheduleComponent.Value.SetupScheduleComponent()

    End Sub


#End Region

End Class

End Namespace
