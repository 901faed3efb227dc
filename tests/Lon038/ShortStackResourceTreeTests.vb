Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' GFX on the LNS stand-in's ShortStack controller (Controller2): a network variable added in the resource tree, opened with
''' Configure... in the Resources Viewer's network variables, is kept in the project saved to the device and opened again;
''' the save writes the toolbox reference information to the device too.
''' </summary>
Public Class ShortStackResourceTreeTests

    <Fact>
    Public Sub ANetworkVariableAddedInTheTreeIsKeptInTheSavedProject()
        GfxLonBuildTests.WithGfxOn("Controller2",
            Sub(app, main, dialogs)
                Dim failure As Exception = Nothing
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
                            CType(tree.Controls.Find("btnOK", True).Single(), Button).PerformClick()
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
                Assert.Null(failure)
                Assert.Equal(1, app.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackNetworkVariableInputResource), True).Count)

                Assert.True(app.SaveProject(), "save") ' File > Save
                Dim files = CType(app.DevicePlatform.Device, Braretix.Network.Data.Device).DatabaseFiles
                files.Reinitialize() ' read again from the network database
                Assert.True(files.Contains("GPI_References"), "the toolbox reference information on the device")
                Assert.True(app.CloseProject(False), "close")
                Assert.True(app.OpenProject(), "open")
                Application.DoEvents()
                Assert.Empty(dialogs)
                Assert.Equal(1, app.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackNetworkVariableInputResource), True).Count)
            End Sub)
    End Sub

    Private Shared Iterator Function AllObjects(objects As IEnumerable(Of IDisplayableObject)) As IEnumerable(Of IDisplayableObject)
        For Each obj In objects
            Yield obj
            For Each child In AllObjects(obj.DisplayableObjects)
                Yield child
            Next
        Next
    End Function

End Class
