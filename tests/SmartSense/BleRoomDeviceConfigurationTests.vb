' Drops a BLE room device on an IP sheet of an emulator session and checks what the default
' configuration gives it. That is English as the default language, whose file is sent on Build And
' Send, and a Temperature Setpoint input and output. It also gives one related configuration
' resource and a setpoint of 21 degrees Celsius limited to 12 to 28. OnEmulator starts each
' session. ModuleOf and ConfigurationOf follow the block's index property to its module resource
' and then to that resource's configuration. DropRoomDevice is shared with the IP2 tests, which
' pass their own block types.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

''' <summary>A BLE Room Device (035) dropped on an IP sheet on the device emulator (-m Emulator) gets the default configuration (036's Simple configuration).</summary>
Public Class BleRoomDeviceConfigurationTests

    <Fact>
    Public Sub TheDefaultConfigurationSpeaksEnglishAndSendsItsLanguageFile()
        Using session = OnEmulator()
            Dim roomDevice = DropRoomDevice(session)
            Assert.Equal("English", ConfigurationOf(roomDevice).DefaultLanguage.Value)
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message))) ' Build And Send
            ' The emulator keeps what it received under the session home's configuration folder.
            ' Single fails if no english.xml or more than one was sent.
            Dim sent = Directory.GetFiles(Path.Combine(session.Home, ".config", "Braretix", "Emulator", "Emulator"), "english.xml", SearchOption.AllDirectories).Single()
            Assert.Contains("displayName=""English""", File.ReadAllText(sent))
        End Using
    End Sub

    <Fact>
    Public Sub TheTemperatureSetpointGivesTheBleRoomDeviceAnInputAndAnOutputOfItsName()
        Using session = OnEmulator()
            Dim roomDevice = DropRoomDevice(session)
            ' The configuration is validated against the platform directly, as a build would do,
            ' before the port checks below.
            ModuleOf(roomDevice).ValidateConfiguration(session.App.DevicePlatform) ' as the build validates it
            Assert.Contains(roomDevice.InputPorts, Function(p) p.Name = "Temperature Setpoint")
            Assert.Contains(roomDevice.OutputPorts, Function(p) p.Name = "Temperature Setpoint")
        End Using
    End Sub

    <Fact>
    Public Sub ADroppedBleRoomDeviceIsRelatedToTheDefaultConfiguration()
        Using session = OnEmulator()
            Dim moduleResource = ModuleOf(DropRoomDevice(session))
            ' Exactly one configuration resource must exist after the drop, or Single throws.
            Dim configuration = session.App.ProjectManager.Project.ResourceManager.GetResources(Of SmartSenseConfigurationResource)(True).Single()
            ' The module refers to the configuration in two ways: by the index in its
            ' Configuration property and by a source relation pointing at the same resource.
            Assert.Equal(configuration.Index, moduleResource.Configuration.Value)
            Assert.Same(configuration, moduleResource.GetRelationsAsSource(GetType(SmartSenseConfigurationResource)).Single().ToResource)
        End Using
    End Sub

    <Fact>
    Public Sub TheDefaultSetpointHasItsTemplatesUnitAndRange()
        Using session = OnEmulator()
            Dim configuration = CType(ConfigurationOf(DropRoomDevice(session)), SmartSenseSimpleConfigurationResource)
            Dim setpoint = configuration.TemperatureSetpointDefault
            Assert.Equal(Network.Data.Units.EngineeringUnits.DegreesCelsius, setpoint.BaseUnits.Id)
            Assert.Equal(21.0F, setpoint.Value)
            Dim range = setpoint.GetAttribute(Of [Shared].Properties.RangeAttribute)()
            Assert.Equal({12.0, 28.0}, {range.MinimumValue, range.MaximumValue})
            ' 30 lies above the range maximum of 28, so assigning it must throw rather than be
            ' accepted.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() setpoint.Value = 30.0F) ' the range check's refusal
        End Using
    End Sub

    Private Shared Function OnEmulator() As EmulatorGfxSession
        ' The emulator listens on 127.0.0.1. The last argument is the file pattern of the
        ' SmartSense plug-in assemblies loaded for the session.
        Return New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}", "RALNEZO.Gpl.*SmartSense*.dll")
    End Function

    Private Shared Function ModuleOf(roomDevice As SmartSenseModule) As SmartSenseModuleResource
        Return CType(roomDevice.IndexProperty.Resource, SmartSenseModuleResource)
    End Function

    Private Shared Function ConfigurationOf(roomDevice As SmartSenseModule) As SmartSenseConfigurationResource
        Return ModuleOf(roomDevice).GetConfigurationResource()
    End Function

    ''' <summary>A room device dropped on the sheet (the drop copies the toolbox's block: IP's, or the one given), linked to an analog value (IP's, or the one given) of its space temperature.</summary>
    Friend Shared Function DropRoomDevice(session As EmulatorGfxSession, Optional toolboxBlock As SmartSenseModule = Nothing, Optional value As Block = Nothing) As SmartSenseModule
        Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
        ' The given block, or a new IP SmartSenseModule, is cloned and only the clone goes on the
        ' sheet, as a drop copies the toolbox's block.
        Dim roomDevice = CType(If(toolboxBlock, New SmartSenseModule()).Clone(), SmartSenseModule)
        ' Without a value block, an IP analog value is used.
        value = If(value, New IP.BacnetIPAnalogValue())
        sheet.Shapes.Add(roomDevice)
        sheet.Shapes.Add(value)
        ' The room device's SpaceTemp output feeds the value's Input port. The IP2 tests that call
        ' this helper depend on the same link.
        Block.CreateLink(roomDevice.OutputPorts("SpaceTemp"), value.InputPorts("Input"))
        Return roomDevice
    End Function

End Class
