' Builds hidden reset input ports for a SmartSense module block from its module resource, and
' records each port with the values it resets in a shared creation info object. CreateDynamicPorts
' is the only public entry. It reads the module's configuration resource and, for a simple
' configuration, tries temperature setpoint, fan, light and sunblind ports in that order,
' appending each to CreationInfo.InputPorts. A step adds a port only when at least one of its
' values exists. Each port carries a list of reset entries whose identifier is encoded from the
' module index and the value index. A missing configuration, or any other configuration type,
' produces no ports.
#Region "Imports directives"

Imports System.Drawing
Imports Braretix.Gpl.Info.IP
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Shapes.Blocks

#End Region

Namespace Model.Shapes.Blocks.IP.SmartSense.Default

  Public Class DefaultSmartSenseModuleDynamicPortCreator

    Private m_Block As SmartSenseModule
    ''' <summary>
    ''' Receives every port description made by this creator; the two-argument constructor lets a
    ''' caller pass in the object that collects them.
    ''' </summary>
    Private m_CreationInfo As SmartSenseModuleDymanicPortsCreationInfo


    Public ReadOnly Property Block As SmartSenseModule
      Get
        Return m_Block
      End Get
    End Property

    Private ReadOnly Property CreationInfo As SmartSenseModuleDymanicPortsCreationInfo
      Get
        Return m_CreationInfo
      End Get
    End Property


    Public Sub New(ByVal moduleBlock As SmartSenseModule)
      ' Uses a fresh, empty creation info, so the ports land in an object created for this creator
      ' alone.
      Me.New(moduleBlock, New SmartSenseModuleDymanicPortsCreationInfo())
    End Sub

    Public Sub New(ByVal moduleBlock As SmartSenseModule, ByVal portsCreationInfo As SmartSenseModuleDymanicPortsCreationInfo)
      MyBase.New()

      m_Block = moduleBlock
      m_CreationInfo = portsCreationInfo

    End Sub


    ''' <summary>
    ''' Every port goes through CreationInfo and nothing is returned, so a caller reads the results
    ''' from the creation info it supplied.
    ''' </summary>
    Public Sub CreateDynamicPorts(ByVal resource As SmartSenseModuleResource)
      CreateDynamicResetInputPorts(resource)
    End Sub

    Private Sub CreateDynamicResetInputPorts(ByVal resource As SmartSenseModuleResource)

      Dim configurationResource As SmartSenseConfigurationResource = resource.GetConfigurationResource()

      If (configurationResource Is Nothing) Then
        Exit Sub
      End If

      ' Select Case True runs the first case whose test is true. TypeOf also matches subclasses of
      ' the simple configuration resource, and any other resource type adds nothing.
      Select Case True

        Case TypeOf configurationResource Is SmartSenseSimpleConfigurationResource
          CreateSimpleConfigurationDynamicResetInputPorts(resource, CType(configurationResource, SmartSenseSimpleConfigurationResource))

      End Select

    End Sub

    Private Sub CreateSimpleConfigurationDynamicResetInputPorts(ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)
      CreateSimpleConfigurationDynamicTemperatureSetpointResetInputPort([module], simpleConfig)
      CreateSimpleConfigurationDynamicFanResetInputPort([module], simpleConfig)
      CreateSimpleConfigurationDynamicLightResetInputPort([module], simpleConfig)
      CreateSimpleConfigurationDynamicSunblindResetInputPort([module], simpleConfig)
    End Sub

    Private Sub CreateSimpleConfigurationDynamicLightResetInputPort(ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

      ' Both casts are CType, so a holder that yields Nothing passes through to the check below,
      ' while a definition of another type would throw InvalidCastException.
      Dim lightGroupDefinitionResource As SmartSenseLightGroupDefinition = CType(CType(simpleConfig.LightGroupDefinition.Value, SmartSenseGroupDefinitionHolder).GetGroupDefinition(), SmartSenseLightGroupDefinition)

      If (lightGroupDefinitionResource Is Nothing) Then
        Exit Sub
      End If

      Dim lightValueStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(lightGroupDefinitionResource.GlobalLightValue.Value, SmartSenseValueHolder).GetValue()

      If (lightValueStateResource Is Nothing) Then
        Exit Sub
      End If

      ' The port is created hidden. Its hybrid type and False flag follow the same pattern as
      ' every reset port here; only the name differs.
      Dim resetInputPort As InputPort = New InputPort(Me.Block, "ResetLightOverrides", PortType.Hybrid, False)
      resetInputPort.Visible = False

      Dim resetInfos As IPMemoryElementResetInfoCollection = New IPMemoryElementResetInfoCollection()

      ' One entry per value: the identifier combines the module index with the value's index
      ' through EncodeModuleValueIdentifier, and the reset value is Single.NaN.
      resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, lightValueStateResource.Index), Single.NaN))

      CreationInfo.InputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(resetInputPort, New SmartSenseModuleDynamicResetPortBindingInfo(resetInfos)))

    End Sub

    Private Sub CreateSimpleConfigurationDynamicSunblindResetInputPort(ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

      Dim sunblindGroupDefinitionResource As SmartSenseSunblindGroupDefinition = CType(CType(simpleConfig.SunblindGroupDefinition.Value, SmartSenseGroupDefinitionHolder).GetGroupDefinition(), SmartSenseSunblindGroupDefinition)

      If (sunblindGroupDefinitionResource Is Nothing) Then
        Exit Sub
      End If

      Dim sunblindTranslationValueStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(sunblindGroupDefinitionResource.GlobalSunblindTranslationValue.Value, SmartSenseValueHolder).GetValue()
      Dim sunblindRotationValueStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(sunblindGroupDefinitionResource.GlobalSunblindRotationValue.Value, SmartSenseValueHolder).GetValue()

      ' The port is skipped only when both the translation and rotation values are missing. If one
      ' exists, the port gets a single entry; if both exist, it gets two.
      If (sunblindTranslationValueStateResource Is Nothing AndAlso sunblindRotationValueStateResource Is Nothing) Then
        Exit Sub
      End If

      Dim resetInputPort As InputPort = New InputPort(Me.Block, "ResetSunblindOverrides", PortType.Hybrid, False)
      resetInputPort.Visible = False

      Dim resetInfos As IPMemoryElementResetInfoCollection = New IPMemoryElementResetInfoCollection()

      If (sunblindTranslationValueStateResource IsNot Nothing) Then
        resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, sunblindTranslationValueStateResource.Index), Single.NaN))
      End If

      If (sunblindRotationValueStateResource IsNot Nothing) Then
        resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, sunblindRotationValueStateResource.Index), Single.NaN))
      End If

      CreationInfo.InputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(resetInputPort, New SmartSenseModuleDynamicResetPortBindingInfo(resetInfos)))

    End Sub

    Private Sub CreateSimpleConfigurationDynamicTemperatureSetpointResetInputPort(ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

      ' Unlike the other steps, this port is first gated on auto mode support for the temperature
      ' setpoint, and only then on the setpoint value existing.
      If (simpleConfig.IsTemperatureSetpointSupportAutoModeAvailable() = False) Then
        Exit Sub
      End If

      Dim temperatureSetpointStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(simpleConfig.TemperatureSetpointValue.Value, SmartSenseValueHolder).GetValue()

      If (temperatureSetpointStateResource Is Nothing) Then
        Exit Sub
      End If

      Dim resetInputPort As InputPort = New InputPort(Me.Block, "ResetTemperatureSetpointOverride", PortType.Hybrid, False)
      resetInputPort.Visible = False

      Dim resetInfos As IPMemoryElementResetInfoCollection = New IPMemoryElementResetInfoCollection()
      resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, temperatureSetpointStateResource.Index), Single.NaN))

      CreationInfo.InputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(resetInputPort, New SmartSenseModuleDynamicResetPortBindingInfo(resetInfos)))

    End Sub

    Private Sub CreateSimpleConfigurationDynamicFanResetInputPort(ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

      Dim fanSpeedAnalogStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(simpleConfig.FanSpeedAnalogValue.Value, SmartSenseValueHolder).GetValue()
      Dim fanSpeedLevelStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(simpleConfig.FanSpeedLevelValue.Value, SmartSenseValueHolder).GetValue()
      Dim fanSpeedOnOffStateResource As Configuration.IP.SmartSense.SmartSenseValue = CType(simpleConfig.FanSpeedOnOffValue.Value, SmartSenseValueHolder).GetValue()

      ' Any one of the three fan values is enough to create the port.
      If (fanSpeedAnalogStateResource Is Nothing AndAlso fanSpeedLevelStateResource Is Nothing AndAlso fanSpeedOnOffStateResource Is Nothing) Then
        Exit Sub
      End If

      Dim resetInputPort As InputPort = New InputPort(Me.Block, "ResetFanSpeedOverride", PortType.Hybrid, False)
      resetInputPort.Visible = False

      Dim resetInfos As IPMemoryElementResetInfoCollection = New IPMemoryElementResetInfoCollection()

      ' Reset values differ by kind: the analog value resets to Single.NaN, while the level and
      ' on/off values reset to 1. For example, with only the level and on/off values present, the
      ' port carries two entries, both with value 1.
      If (fanSpeedAnalogStateResource IsNot Nothing) Then
        resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, fanSpeedAnalogStateResource.Index), Single.NaN))
      End If


      If (fanSpeedLevelStateResource IsNot Nothing) Then
        resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, fanSpeedLevelStateResource.Index), 1))
      End If

      If (fanSpeedOnOffStateResource IsNot Nothing) Then
        resetInfos.Add(New IPMemoryElementResetInfo(267, SmartSenseCompilation.EncodeModuleValueIdentifier([module].Index, fanSpeedOnOffStateResource.Index), 1))
      End If

      ' The fan port is appended after the temperature port and before the light port, following
      ' the call order in CreateSimpleConfigurationDynamicResetInputPorts.
      CreationInfo.InputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(resetInputPort, New SmartSenseModuleDynamicResetPortBindingInfo(resetInfos)))

    End Sub


  End Class

End Namespace
