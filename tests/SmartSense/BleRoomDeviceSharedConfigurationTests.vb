' Drops two IP2 room devices of the same configuration. It removes the first device's value and
' block, then deletes its resource through the tree node's Delete action. Build And Send must then
' succeed, and the controller's record for module 2 must still name configuration 1, with no
' dialog shown.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

''' <summary>Two BLE Room Devices (037) of one configuration on the IP2 controller stand-in, one of them deleted in GFX's resource tree.</summary>
Public Class BleRoomDeviceSharedConfigurationTests

    <Fact>
    Public Sub TheOtherDeviceKeepsTheConfigurationAndIsSentWithIt()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            Dim value As New IP2.IP2BacnetAnalogValue()
            Dim deleted = BleRoomDeviceConfigurationTests.DropRoomDevice(session, New IP2SmartSenseModule(), value)
            BleRoomDeviceConfigurationTests.DropRoomDevice(session, New IP2SmartSenseModule(), New IP2.IP2BacnetAnalogValue()) ' BRD2, of the same configuration
            ' The module resource is read from the block now, while it is still on the sheet, so
            ' its tree node can be found after the block is removed.
            Dim device = deleted.IndexProperty.Resource
            value.Remove()
            deleted.Remove() ' its block deleted first
            SmartSenseTreeTests.InTree(session.App, Sub(tree)
                                                        ' Single requires exactly one node among all tree
                                                        ' objects whose resource is this very instance.
                                                        Dim node = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResource)().Single(Function(d) d.Resource Is device)
                                                        node.Actions.GetActionByKey("Delete").InvokeAction(node) ' Devices > BRD1 > Delete
                                                    End Sub)
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message))) ' Build And Send
            Using client = session.Client()
                ' The remaining device is module 2, so its record is fetched by that number and
                ' must still carry configuration 1.
                Assert.Equal("1", Newtonsoft.Json.Linq.JObject.Parse(client.DownloadString(session.Url & "/v2/services/gfx/smartsense-module/2")).Value(Of String)("configuration"))
            End Using
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
