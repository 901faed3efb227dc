Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense

''' <summary>
''' IP2 change detection (034, with 037's SmartSense analyzers) against the IP2 controller stand-in (stubs/IP2Rest), with the
''' IP2 plug-ins loaded: what GFX wrote shows no change, a name changed on the controller does; an import writes nothing there.
''' </summary>
Public Class SmartSenseChangeDetectionTests

    Private Shared Function Detect(project As Project) As ChangeDetectionWorkItem
        Dim detection = IP2ChangeDetectionManager.GetOrCreateGlobalInstance(project).RequestDetection()
        detection.WaitForCompletion()
        Assert.Null(detection.Error)
        Return detection
    End Function

    <Fact>
    Public Sub ABleRoomDeviceWrittenToTheControllerShowsNoChangeUntilItsInputIsRenamedThere()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            Dim project = session.App.ProjectManager.Project
            project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(New IP2SmartSenseModule())
            ' What a synchronization writes: the module and its space temperature input.
            Dim writer As New IP2ConfigurationWriter(CType(session.App.DevicePlatform, Platforms.IP.IPPlatform), project)
            writer.AnalyzeConfiguration()
            writer.UpdateConfiguration()
            Assert.All(Detect(project).Results, Sub(r) Assert.Null(r.Change))

            session.RenameOnDevice("/v2/services/bacnet/local/objects/smartsense-object/9011")
            Dim detail = Assert.Single(Assert.Single(Detect(project).Results, Function(r) r.Change IsNot Nothing).Change.Details)
            Assert.Equal({"BLE Room Device 1 SpaceTemp", "Renamed on the controller"}, {detail.ProjectValue, detail.DeviceValue})
        End Using
    End Sub

    <Fact>
    Public Sub AnMBusDeviceImportedFromTheControllerIsNotWrittenThere()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            Using client = session.Client()
                client.UploadString(session.Url & "/v2/services/gfx/mbus-device/Heat%20meter", "PUT", "{""key"":""Heat meter"",""baudrate"":2400,""addressing-mode"":""Primary"",""primary-address"":5,""polling-period"":300,""points"":{}}")
                Dim project = session.App.ProjectManager.Project
                ' What Import From Device...'s selection form runs for the device chosen.
                Dim handler = ImportHandler.CreateImportHandler(GetType(IP2MBusDeviceResource), project)
                handler.ImportObject(handler.ListObjects().Single(), Threading.CancellationToken.None)

                Assert.Equal("Heat meter", project.ResourceManager.GetResources(GetType(IP2MBusDeviceResource), True).Single().Name)
                Assert.Equal("{}", client.DownloadString(session.Url & "/v2/services/gfx/configuration"))
            End Using
        End Using
    End Sub

End Class
