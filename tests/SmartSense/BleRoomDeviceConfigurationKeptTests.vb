' Drops a BLE room device, linked to an IP2 analog value, on an IP2 sheet, runs Build And Send and
' reads the module back through the session's REST client. One test checks that the module record
' holds configuration 1. The other deletes the blocks, then the device in the resource tree. It
' checks that none of the device's inputs is still used, that a second build succeeds and that the
' module record is gone. DropOnIP2 reuses BleRoomDeviceConfigurationTests' drop helper with IP2
' block types.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

''' <summary>What Build And Send of a BLE Room Device (037) leaves on the IP2 controller stand-in, also after the device is deleted in the resource tree.</summary>
Public Class BleRoomDeviceConfigurationKeptTests

    <Fact>
    Public Sub TheIP2ControllerKeepsTheModulesConfiguration()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            DropOnIP2(session)
            Assert.True(session.App.CompileProject(True, True, True)) ' Build And Send
            Using client = session.Client()
                ' The module record is parsed as JSON, and its configuration field, read as a
                ' string, must be "1".
                Assert.Equal("1", Newtonsoft.Json.Linq.JObject.Parse(client.DownloadString(session.Url & "/v2/services/gfx/smartsense-module/1")).Value(Of String)("configuration"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ADeviceDeletedInTheTreeLeavesNoInputAndIsDeletedFromTheIP2Controller()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            ' The block's index property leads to its module resource. Its input resources are
            ' captured now, before the deletion, so the test can later check that none is still in
            ' use.
            Dim device = CType(CType(DropOnIP2(session), ILimitedResource).IndexProperty.Resource, SmartSenseModuleResource)
            Dim inputs = device.GetInputResources()
            Assert.True(session.App.CompileProject(True, True, True)) ' Build And Send
            ' ToList copies the blocks first, because Remove changes the Shapes collection that
            ' would otherwise be enumerated.
            For Each shape In session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.OfType(Of Block)().ToList()
                shape.Remove() ' the blocks deleted first
            Next
            SmartSenseTreeTests.InTree(session.App, Sub(tree) CType(AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResource)().Single(Function(d) d.Resource Is device), Braretix.Network.Win.ObjectTree.IRemovableObject).Remove(True)) ' Devices > BRD1 > Delete, OK to its question
            ' TryCast yields Nothing for resources of other types, so only SmartSense object
            ' resources can match one of the captured inputs.
            Assert.DoesNotContain(session.App.ProjectManager.Project.ResourceManager.UsedResources, Function(r) inputs.Contains(TryCast(r, SmartSenseObjectResource)))
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message))) ' Build And Send
            Using client = session.Client()
                ' After the device's deletion the second Build And Send must leave no module 1, so
                ' the request fails with a WebException.
                Assert.Throws(Of Net.WebException)(Function() client.DownloadString(session.Url & "/v2/services/gfx/smartsense-module/1")) ' 404
            End Using
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    Private Shared Function DropOnIP2(session As EmulatorGfxSession) As Block
        Return BleRoomDeviceConfigurationTests.DropRoomDevice(session, New IP2SmartSenseModule(), New IP2.IP2BacnetAnalogValue())
    End Function

End Class
