Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Plugin

''' <summary>
''' GFX on the stand-ins' ShortStack controller (Controller2), over LNS and over LonWorks AX: a network variable added in the
''' resource tree, opened with Configure... in the Resources Viewer's network variables, renamed in its details' Name field and given a value, is accepted
''' by OK (which writes its configuration properties to the device) and kept in the project saved to the device and opened
''' again; the save writes the toolbox reference information to the device too. A project backed up to the device comes back
''' by Import From Device. A status variable not yet given a type is saved; a copied floating output keeps its reverse action.
''' </summary>
Public Class ShortStackResourceTreeTests

    <Fact>
    Public Sub ANetworkVariableAddedInTheTreeIsKeptInTheSavedProject()
        AddRenameAndSave(Nothing)
    End Sub

    <Fact>
    Public Sub ANetworkVariableAddedInTheTreeIsKeptOverLonWorksAX()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, "LonStandIn.xml")
        Try
            AddRenameAndSave(ShortStackPidLoopTests.LonWorksAX(port))
        Finally
            standIn.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub BackupToDeviceThenImportFromDeviceBringsTheProjectBack()
        GfxLonBuildTests.WithGfxOn("Controller2", Nothing,
            Sub(app, main, dialogs)
                Dim added = app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(ShortStackNetworkVariableInputResource))
                app.DevicePlatform.ExportProjectToDevice(app.ProjectManager.Project, False) ' Backup To Device, answered Yes
                Dim back = app.DevicePlatform.ImportProjectFromDevice() ' Import From Device
                Assert.Equal(added.Name, back.ResourceManager.GetResources(GetType(ShortStackNetworkVariableInputResource), True).Single().Name)
            End Sub)
    End Sub

    <Fact>
    Public Sub AStatusVariableNotYetGivenATypeIsSaved()
        Dim status As New ShortStackNetworkVariableStatusResource(0)
        Using stream As New MemoryStream()
            Call New Braretix.Shared.Serialization.Xml.XmlFormatter(False).Serialize(stream, status)
            Assert.True(stream.Length > 0)
        End Using
    End Sub

    <Fact>
    Public Sub ACopiedFloatingOutputKeepsItsReverseAction()
        Dim source As New ShortStackFloatingOutputResource(0)
        Dim copy As New ShortStackFloatingOutputResource(1)
        source.Options.Bits(0).Value = True ' ReverseAction
        source.CopyTo(copy)
        Assert.True(copy.Options.Bits(0).Value)
    End Sub

    ''' <summary>A project whose version has a build number above 32767 is backed up, its program properties holding that build.</summary>
    <Fact>
    Public Sub BackupToDeviceWritesAVersionBuildAbove32767()
        GfxLonBuildTests.WithGfxOn("Controller2", Nothing,
            Sub(app, main, dialogs)
                app.ProjectManager.Project.Version = "2.1.40000"
                app.DevicePlatform.ExportProjectToDevice(app.ProjectManager.Project, False) ' Backup To Device, answered Yes
                Dim entry = CType(app.DevicePlatform, Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform).DeviceTemplate.GetComponent(Of Braretix.Gpl.Model.Platforms.Common.DeviceTemplates.MemoryMapComponent)().GetEntry("ProgramProperties")
                Dim properties = app.DevicePlatform.Device.GetService(Of Braretix.Network.Data.Lon.ILonService)().ReadFtpFile(entry.FileId, entry.FileOffset, 42)
                Assert.Equal(New Byte() {2, 1, &H9C, &H40}, properties.Skip(31).Take(4).ToArray()) ' major, minor, then build 40000 big-endian
            End Sub)
    End Sub

    Private Shared Sub AddRenameAndSave(connection As Func(Of IDirectConnectionHandler))
        GfxLonBuildTests.WithGfxOn("Controller2", connection,
            Sub(app, main, dialogs)
                Dim failure As Exception = Nothing
                Dim stayedOpen As Boolean
                Dim poll As New Timer() With {.Interval = 100}
                AddHandler poll.Tick,
                    Sub()
                        Dim tree = Application.OpenForms.OfType(Of ObjectTreeDisplayer)().FirstOrDefault(Function(f) f.Visible)
                        If tree Is Nothing Then Return
                        poll.Stop()
                        Try
                            Dim group = AllObjects(tree.TreeManager.DisplayableObjects).OfType(Of DisplayableResourceGroup)().Single(Function(g) g.ResourceType Is GetType(ShortStackNetworkVariableInputResource))
                            group.Actions.GetActionByKey("Add").InvokeAction(group)
                            Application.DoEvents()
                            Dim node = AllObjects(group.DisplayableObjects).OfType(Of DisplayableResource)().Single()
                            Dim added = CType(node.Resource, ShortStackNetworkVariableInputResource)
                            CType(node.Container, Braretix.Gpl.Model.Configuration.Common.ViewModel.ComponentViewModel).Name.Value = "SupplyTemp" ' its details' Name field
                            added.CovPeriod.Value = 30
                            CType(tree.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                            Application.DoEvents()
                            stayedOpen = tree.Visible
                        Catch ex As Exception
                            failure = ex
                        Finally
                            If tree.Visible Then CType(tree.Controls.Find("btnCancel", True).Single(), Button).PerformClick()
                        End Try
                    End Sub
                poll.Start()
                Dim viewer = app.ResourcesViewer.ResourceViewers.OfType(Of UIPlatforms.ResourceViewers.ResourceViewGrid)().Single(Function(v) v.ViewerName = "Network Variables")
                GetType(UIPlatforms.ResourceViewers.ResourceViewGrid).GetMethod("OnContextMenuToolClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(viewer, {viewer.GetContextMenuItem("Configure")})
                poll.Dispose()
                Dim tasks = app.ProjectManager.Project.TaskManager ' the rename, sent to the device in the background
                Dim waited = Stopwatch.StartNew()
                While tasks.IsProcessingTasks AndAlso waited.ElapsedMilliseconds < 20000
                    Application.DoEvents()
                End While
                Assert.Null(failure)
                Assert.False(stayedOpen, "OK closes the resource tree")
                Assert.Empty(dialogs)

                Assert.True(app.SaveProject(), "save") ' File > Save
                Dim files = CType(app.DevicePlatform.Device, Braretix.Network.Data.Device).DatabaseFiles
                files.Reinitialize() ' read again from the network database
                Assert.True(files.Contains("GPI_References"), "the toolbox reference information on the device")
                Assert.True(app.CloseProject(False), "close")
                Assert.True(app.OpenProject(), "open")
                Application.DoEvents()
                Assert.Empty(dialogs)
                Dim kept = CType(app.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackNetworkVariableInputResource), True).Single(), ShortStackNetworkVariableInputResource)
                Assert.Equal("SupplyTemp", kept.Name)
                Assert.Equal(30.0, CDbl(kept.CovPeriod.Value))
            End Sub)
    End Sub

End Class
