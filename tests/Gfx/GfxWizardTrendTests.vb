' Tests the synchronize wizard, live trend log windows, the resources viewer and the BACnet
' resource tree against a device connection made in this process. WithController1 wraps each test:
' trend log settings writes are held, and OnController1 starts a device server process, empties
' the plugin starters and the runtime's connected handlers, connects, builds a new project on a
' shown main window, connects it to Controller1, runs the test's action, then restores what it
' changed. Modal windows are driven by queuing work with main.BeginInvoke before the call that
' opens them, so that work runs inside their modal loop.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Plugin

''' <summary>013's wizard and trend-log chart, the Resources Viewer and the BACnet resource tree of the GFX program (038), in-process under Xvfb.</summary>
Public Class GfxWizardTrendTests

    <Fact>
    Public Sub TheSynchronizeWizardShowsItsFirstPage()
        WithController1(
            Sub(main, app)
                Dim singleDeviceOffered As Boolean
                ' The wizard is modal: it is looked at and cancelled from inside its own loop.
                main.BeginInvoke(New MethodInvoker(
                    Sub()
                        ' Single assumes exactly one wizard is open; this queued call runs only
                        ' once Synchronize has shown the wizard modally.
                        Dim wizard = Application.OpenForms.OfType(Of UIPlatforms.Synchronization.Synchronization)().Single()
                        ' The first page offers the connected (online) device on its own.
                        singleDeviceOffered = FindVisible(Of UIPlatforms.Synchronization.Selection)(wizard).Controls.Find("rbDownload", True).Single().Visible
                        wizard.Close()
                    End Sub))
                ' Synchronize returns only when the wizard closes, so the asserts after it see
                ' what the queued call recorded.
                app.Synchronize(main)

                Assert.True(singleDeviceOffered)
                ' Closing the wizard must also remove it from OpenForms.
                Assert.Empty(Application.OpenForms.OfType(Of UIPlatforms.Synchronization.Synchronization)())
            End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingUploadFromDeviceOnTheSynchronizeWizardsFirstPageListsTheUploadOptions()
        WithController1(
            Sub(main, app)
                Dim options As List(Of String) = Nothing
                ' An exception from the click is kept and asserted afterwards, so the options are
                ' still read and the wizard still closed even when the click throws.
                Dim failure As Exception = Nothing
                main.BeginInvoke(New MethodInvoker(
                    Sub()
                        Dim wizard = Application.OpenForms.OfType(Of UIPlatforms.Synchronization.Synchronization)().Single()
                        Dim page = FindVisible(Of UIPlatforms.Synchronization.Selection)(wizard)
                        Try
                            CType(page.Controls.Find("rbUpload", True).Single(), System.Windows.Forms.RadioButton).PerformClick() ' "Upload from device"
                        Catch ex As Exception
                            failure = ex
                        End Try
                        ' The option texts are read from the panel's direct child controls after
                        ' the click; one upload option must be listed and the backup option must
                        ' not.
                        options = page.Controls.Find("pnlOptions", True).Single().Controls.Cast(Of Control)().Select(Function(c) c.Text).ToList()
                        wizard.Close()
                    End Sub))
                app.Synchronize(main)

                Assert.Null(failure)
                Assert.Contains("Upload PID loops parameters", options)
                Assert.DoesNotContain("Backup code to device", options)
            End Sub)
    End Sub

    <Fact>
    Public Sub SynchronizingSeveralDevicesTakesTheDevicesCheckedInTheNetworkExplorer()
        WithController1(
            Sub(main, app)
                app.DevicePlatform.WorkOffline = True ' Work Offline: the wizard offers several devices, none chosen yet
                Dim taken As List(Of IDevice) = Nothing
                Dim messages As New List(Of String)
                main.BeginInvoke(New MethodInvoker(
                    Sub()
                        Dim wizard = Application.OpenForms.OfType(Of UIPlatforms.Synchronization.Synchronization)().Single()
                        Dim page = FindVisible(Of UIPlatforms.Synchronization.Selection)(wizard)
                        ' The nested BeginInvoke calls follow the nesting of modal loops: the
                        ' wizard's work queues the device dialog's work before clicking the link
                        ' that opens it, and the dialog's work queues the message check before
                        ' pressing OK, so each part runs inside the loop of the window it acts on.
                        main.BeginInvoke(New MethodInvoker(
                            Sub()
                                Dim dialog = Application.OpenForms.OfType(Of SelectDeviceMultiple)().Single()
                                Dim tree = CType(dialog.Controls.Find("utwNetwork", True).Single(), NetworkExplorer)
                                ' Nodes(0).Nodes(0) is the path from the tree's root to the level
                                ' where Controller1 is listed; Single fails unless exactly one
                                ' node there has that text.
                                tree.Nodes(0).Nodes(0).Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Single(Function(n) n.Text = "Controller1").Selected = True
                                ' OnKeyDown is protected, so reflection calls it on the tree with
                                ' Space, reaching the tree's key handling without needing focus.
                                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tree, {New KeyEventArgs(Keys.Space)}) ' checks it
                                main.BeginInvoke(New MethodInvoker(
                                    Sub() ' a message OK shows is closed, and the dialog with it
                                        ' Any modal form other than the device dialog and the
                                        ' wizard is a message shown by OK; its title is recorded
                                        ' and it is closed together with the dialog so the test
                                        ' does not stay in its loop. With no such message nothing
                                        ' is closed here.
                                        For Each shown In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal AndAlso f IsNot dialog AndAlso f IsNot wizard).ToList()
                                            messages.Add(shown.Text)
                                            shown.Close()
                                            dialog.Close()
                                        Next
                                    End Sub))
                                CType(dialog.Controls.Find("OK_Button", True).Single(), System.Windows.Forms.Button).PerformClick()
                            End Sub))
                        Dim link = CType(page.Controls.Find("lnkSelectDevices", True).Single(), LinkLabel)
                        ' OnLinkClicked is protected; raising it with the first link opens the
                        ' device dialog modally, so this call returns only after that dialog
                        ' closes.
                        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))}) ' "Select Devices..."
                        ' m_SelectedDevices is read after the dialog has closed, so it holds what
                        ' the dialog handed back to the page.
                        taken = CType(GetType(UIPlatforms.Synchronization.Selection).GetField("m_SelectedDevices", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(page), List(Of IDevice))
                        wizard.Close()
                    End Sub))
                app.Synchronize(main)

                Assert.Empty(messages) ' no "No device has been selected."
                Assert.Equal({"Controller1"}, taken.Select(Function(d) d.Name))
            End Sub)
    End Sub

    <Fact>
    Public Sub ALiveTrendLogBlockShowsItsChart()
        WithController1(
            Sub(main, app)
                Dim block As New Shapes.Blocks.LiveTrendLog()
                CType(app.ProjectManager.Project.Documents(0), DrawingDocument).Shapes.Add(block)
                ' The UI platform's "Live Trend Log" action on the block.
                app.UIPlatform.GetType().GetMethod("OnViewLiveTrendLog", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app.UIPlatform, {Nothing, block})
                Application.DoEvents()

                Dim trendLog = Application.OpenForms.OfType(Of Forms.TrendLogView)().Single()
                Assert.True(trendLog.Controls.Find("TrendLogControl1", True).Single().Visible)
                ' One series per block input is expected, so the series count must equal
                ' NumberOfInputs.
                Assert.Equal(block.NumberOfInputs, trendLog.TrendLogManager.Series.Count)
                trendLog.Close()
                ' Close must dispose the window, not only hide it.
                Assert.True(trendLog.IsDisposed)
            End Sub)
    End Sub

    <Fact>
    Public Sub ALiveTrendLogOpensWithAutoRangeSavedOffAndItsFirstValueWindowShowsTheValues()
        WithController1(
            Sub(main, app)
                ' Each 250 ms pause below outlasts this LogInterval, so the three values are
                ' expected as three separate points, which is the Series(0).Count of 3 asserted
                ' later.
                Dim block As New Shapes.Blocks.LiveTrendLog() With {.LogInterval = 201}
                CType(app.ProjectManager.Project.Documents(0), DrawingDocument).Shapes.Add(block)
                ' The opening call is kept as a lambda so the window can be opened twice: the
                ' second window must read the AutoRange value the first one stored when it closed.
                Dim view = Sub() app.UIPlatform.GetType().GetMethod("OnViewLiveTrendLog", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app.UIPlatform, {Nothing, block})
                view()
                Dim first = Application.OpenForms.OfType(Of Forms.TrendLogView)().Single()
                first.TrendLogManager.AutoRange = False ' Auto Range unchecked, kept when the window closes
                first.Close()
                view()
                Dim trendLog = Application.OpenForms.OfType(Of Forms.TrendLogView)().Single()
                Assert.False(trendLog.TrendLogManager.AutoRange)
                Dim axis = trendLog.TrendLogManager.VerticalAxis(0)
                For Each value In {20.0, 30.0, 10.0}
                    Threading.Thread.Sleep(250) ' past the block's log interval
                    ' All values go to input port 0, so they all land in Series(0); DoEvents lets
                    ' the window take each update before the next pause.
                    block.UpdateDebugValue(CType(block.InputPorts(0), Shapes.Blocks.IInputPort), value) ' as the debugger hands it on
                    Application.DoEvents()
                Next
                Assert.Equal(3, trendLog.TrendLogManager.Series(0).Count)
                ' Each value is drawn within the chart's plot area.
                Dim bounds = trendLog.TrendLogManager.TargetBounds
                ' SourceToTarget maps a value to a screen coordinate; with auto range off, each of
                ' 10, 20 and 30 must still map between the plot area's top and bottom edges.
                Assert.All({20.0F, 30.0F, 10.0F}, Sub(v) Assert.InRange(axis.MappingInfo.SourceToTarget(v), bounds.Top, bounds.Bottom))
                trendLog.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub AClickAboveTheVerticalScrollBarOfAZoomedLiveTrendLogMovesTheBarAndTheValuesUp()
        WithController1(
            Sub(main, app)
                Dim block As New Shapes.Blocks.LiveTrendLog() With {.LogInterval = 201}
                CType(app.ProjectManager.Project.Documents(0), DrawingDocument).Shapes.Add(block)
                app.UIPlatform.GetType().GetMethod("OnViewLiveTrendLog", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app.UIPlatform, {Nothing, block})
                Dim trendLog = Application.OpenForms.OfType(Of Forms.TrendLogView)().Single()
                trendLog.TrendLogManager.AutoRange = False
                For Each value In {20.0, 30.0, 10.0}
                    Threading.Thread.Sleep(250) ' past the block's log interval
                    block.UpdateDebugValue(CType(block.InputPorts(0), Shapes.Blocks.IInputPort), value)
                    Application.DoEvents()
                Next
                ' Eight zoom steps shrink the shown range to part of the whole, which is what
                ' makes the axis scroll bar visible.
                For i = 1 To 8 ' Zoom In on the value axes until only part of their range shows
                    trendLog.TrendLogManager.ZoomInAllVerticalAxis()
                Next
                Dim axis = trendLog.TrendLogManager.VerticalAxis(0)
                Dim bar = axis.ScrollBar
                Assert.True(bar.Visible)
                Dim chart = trendLog.Controls.Find("TrendLogControl1", True).Single()
                ' Bounds is non-public on the scroll bar, so it is read by reflection each time
                ' the function is called, giving the bar's position after each refresh.
                Dim barBounds = Function() CType(bar.GetType().GetProperty("Bounds", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(bar), Drawing.RectangleF)
                ' Centring the bar leaves room to move in both directions, so a move up can be
                ' seen.
                bar.Value = bar.Maximum / 2
                chart.Refresh()
                Dim before = barBounds()
                ' SourceLocation is the lowest value in view; a larger one after the click means
                ' the view moved to higher values.
                Dim lowestShown = axis.MappingInfo.SourceLocation
                Assert.InRange(before.Top, axis.Location.Y, CSng(chart.Height)) ' on the axis, below its top

                ' The click is 4 units right of the bar's left edge and 10 above its top, so it
                ' falls on the track just above the bar.
                bar.Click(New Drawing.PointF(before.X + 4, before.Top - 10))
                chart.Refresh()

                Assert.True(axis.MappingInfo.SourceLocation > lowestShown, "the chart shows higher values")
                Assert.True(barBounds().Top < before.Top, "the bar moves up, toward the click")
                ' The bar's new top must lie between the axis top and its old top: it moves up
                ' without leaving the axis.
                Assert.InRange(barBounds().Top, axis.Location.Y, before.Top)
                trendLog.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub ALiveTrendLogWindowClosedAfterItsMenuWasLeftWithEscapeLeavesNoDisposedMenuBarToTheNextClick()
        WithController1(
            Sub(main, app)
                Dim block As New Shapes.Blocks.LiveTrendLog()
                Dim sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
                sheet.Shapes.Add(block)
                app.UIPlatform.GetType().GetMethod("OnViewLiveTrendLog", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app.UIPlatform, {Nothing, block})
                Application.DoEvents()
                Dim trendLog = Application.OpenForms.OfType(Of Forms.TrendLogView)().Single()
                Dim menuBar = trendLog.MainMenuStrip
                Dim tools = menuBar.Items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "Tools")
                ' The strip Mono's message loop hands the next key or click to (and asks for its handle).
                Dim keyboardCapture = Function() CType(GetType(Application).GetProperty("KeyboardCapture", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Control)
                ' One left click at 4 pixels inside the Tools item's top-left corner; the three
                ' protected handlers are called on the strip in the order a real click raises
                ' them, opening the Tools menu.
                Dim at As New MouseEventArgs(MouseButtons.Left, 1, tools.Bounds.X + 4, tools.Bounds.Y + 4, 0)
                For Each handler In {"OnMouseMove", "OnMouseDown", "OnMouseUp"} ' a click on Tools
                    GetType(ToolStrip).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(menuBar, {at})
                Next
                ' &H100 is the Windows WM_KEYDOWN message; it is built for the capturing control's
                ' handle and given to that control's pre-processing, as a key press from the
                ' message loop would be.
                keyboardCapture().PreProcessControlMessage(Message.Create(keyboardCapture().Handle, &H100, CType(Keys.Escape, IntPtr), IntPtr.Zero)) ' then Escape
                ' After Escape the menu bar itself still holds the capture, so removing the block
                ' below disposes the very control the capture points at.
                Assert.Same(menuBar, keyboardCapture())

                sheet.Shapes.Remove(block) ' closes its window
                Application.DoEvents()

                Assert.True(trendLog.IsDisposed)
                ' Either no capture or a live control is accepted; a disposed menu bar left in the
                ' capture fails.
                Assert.True(keyboardCapture() Is Nothing OrElse Not keyboardCapture().IsDisposed)
            End Sub)
    End Sub

    <Fact>
    Public Sub AfterAReconnectTheResourcesViewerShowsTheNewProjectsResources()
        WithController1(
            Sub(main, app)
                ' The device is kept before disconnecting so the same one can be reconnected.
                Dim controller = app.DevicePlatform.Device
                app.ConnectToDevice(Nothing, True, False, False) ' disconnected: the platform's viewers are disposed
                app.ConnectToDevice(controller, True, False, True)
                app.CreateNewProject(False)
                ' CreateNextResource returns the new resource, which is looked up in the BACnet
                ' objects viewer; a null wrapper means the viewer still follows the project from
                ' before the reconnect.
                Dim resource = app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetAnalogValueResource))

                Assert.NotNull(app.ResourcesViewer.ResourceViewers.OfType(Of UIPlatforms.ResourceViewers.Bacnet.ObjectsViewer)().Single().GetResourceWrapperFromResource(resource))
            End Sub)
    End Sub

    <Fact>
    Public Sub ValuesReleasedTogetherAllLeaveAViewerThatShowsNoWholeRow()
        WithController1(
            Sub(main, app)
                Dim values As New List(Of Configuration.ResourceUsageInfo)
                For i = 1 To 3 ' as three blocks dropped on the sheet take them
                    values.Add(app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetAnalogValueResource)))
                    values.Last().Active = True
                Next
                app.ShowResourceViewer()
                Dim viewer = app.ResourcesViewer.ResourceViewers.OfType(Of UIPlatforms.ResourceViewers.Bacnet.ObjectsViewer)().Single()
                app.ResourcesViewer.SelectResource(values(0)) ' the first row current
                ' Shrinking the pane after the first row is made current leaves only part of a row
                ' in view before the values are released.
                viewer.Parent.Height = 30 ' the pane's height at GFX's start: a row only in part
                Application.DoEvents()
                For Each value In values ' as deleting their blocks releases them
                    value.Active = False
                Next
                ' Releasing all three values with the first row current and only part of a row in
                ' view must leave zero rows, and any exception on the way fails the test.
                Assert.Equal(0, viewer.RowCount)
            End Sub)
    End Sub

    <Fact>
    Public Sub AnAnalogValueRenamedInTheResourceTreeKeepsItsNameInTheReopenedProject()
        WithController1(
            Sub(main, app)
                ' A unique temp file name keeps runs apart; the Finally deletes it whether the
                ' export, import or asserts pass or fail.
                Dim file = Path.Combine(Path.GetTempPath(), "tree-bacnet-" & Guid.NewGuid().ToString("N") & ".gfx")
                Try
                    Using tree As New UIPlatforms.Bacnet.BacnetResourceConfigurationTreeManager(app)
                        tree.InitChanges(True) ' as the tree's window does when shown
                        Dim group = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().First(Function(g) g.ResourceType Is GetType(BacnetAnalogValueResource))
                        ' Invoking the analog value group's Add action on itself adds one analog
                        ' value, which the Single on the next line requires to be the only one in
                        ' the tree.
                        group.Actions.GetActionByKey("Add").InvokeAction(group)
                        ' Renamed in the details of the value chosen in the tree (the name its node shows).
                        Dim value = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResource)().Single(Function(d) TypeOf d.Resource Is BacnetAnalogValueResource)
                        CType(value.Container, Braretix.Gpl.Model.Configuration.Common.ViewModel.ComponentViewModel).Name.Value = "SupplyTemp"
                        tree.SaveChanges(True) ' OK
                    End Using
                    ' Export, close and import round-trip the project through the file; the name
                    ' survives only if SaveChanges wrote the rename into the project before the
                    ' export.
                    Assert.True(app.ExportProjectToFile(file, False))
                    app.CloseProject(False)
                    Assert.True(app.ImportProjectFromFile(file, False))

                    Assert.Equal("SupplyTemp", app.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetAnalogValueResource), True).Cast(Of BacnetAnalogValueResource)().Single().Name)
                Finally
                    IO.File.Delete(file)
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub BackupToDeviceThenImportFromDeviceBringsTheProjectBack()
        WithController1(
            Sub(main, app)
                ' The resource added before the backup is the one looked for in the project read
                ' back; Single fails if that project holds no analog value or more than one.
                Dim added = app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetAnalogValueResource))
                app.DevicePlatform.ExportProjectToDevice(app.ProjectManager.Project, False) ' Backup To Device, answered Yes
                Dim back = app.DevicePlatform.ImportProjectFromDevice() ' Import From Device
                Assert.Equal(added.Name, back.ResourceManager.GetResources(GetType(BacnetAnalogValueResource), True).Single().Name)
            End Sub)
    End Sub

    ''' <summary>
    ''' GFX's main window with a new project, connected (as in tests/Devices/BacnetAXConnectionTests) to the BCP stand-in's
    ''' Controller1, so that the window has its BACnet device platform; the trend log settings its windows write are held (HeldWrites).
    ''' </summary>
    Private Shared Sub WithController1(action As Action(Of Form, GplApplication))
        ' The trend log settings stay held around the whole connection, its set-up and tear-down
        ' included.
        WithTrendLogSettingsHeld(Sub() OnController1(action))
    End Sub

    Private Shared Sub OnController1(action As Action(Of Form, GplApplication))
        Dim port As Integer
        ' StartBcpStandIn returns the started process and sets port, which the handler's fields
        ' below point at on 127.0.0.1.
        Dim standIn = StartBcpStandIn(port)
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        ' PluginStartupManager's static starter list is emptied so no plugin starters run during
        ' start-up; a copy is kept to put back in Finally.
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear()
        ' The runtime's ObjectServerConnectedEvent field holds the connected handlers; its value
        ' is saved here, cleared before connecting and set back in Finally.
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        Try
            ' OnStartingApplication runs the runtime's non-public start-up step before any form is
            ' made.
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            Using handler As New BacnetAXConnectionHandler(), explorer As New NetworkExplorer(), main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                connected.SetValue(runtime, Nothing) ' the window takes Controller1 below, without asking which device
                CType(handler, IDirectConnectionHandler).Initialize()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime)
                explorer.RootObject = server
                explorer.LoadTreeView()
                ' m_MainUI is the main form's application object, whose non-public m_ObjectServer
                ' field is then set directly to the server just connected.
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                app.CreateNewProject(False)
                GetType(GplApplication).GetField("m_ObjectServer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, server) ' as its connection context gives it
                ' Single fails unless the explorer finds exactly one device named Controller1 on
                ' the server.
                app.ConnectToDevice(explorer.GetAllEntitiesOfType(Of IDevice)(server).Single(Function(d) d.Name = "Controller1"), True, False, True)
                action(main, app)
                app.ConnectToDevice(Nothing, False, False, False) ' the device's platform off, which else reports the lost connection to the window after it is gone
                server.CloseConnection() ' while the window is open
                server = Nothing
            End Using
        Finally
            ' Restoring sits in Finally so a failing action still leaves the starter list,
            ' connected handlers and plugin starter as they were and stops the server process;
            ' server is Nothing when the normal path already closed it, so the ?. call skips it
            ' then.
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            server?.CloseConnection()
            standIn.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first search in control order: a control of type T is returned only if Visible is
    ''' true, otherwise its children are searched before its next sibling, and Nothing comes back
    ''' when none matches. Visible is false when any parent is hidden, so a wizard page that is not
    ''' shown is skipped.
    ''' </summary>
    Private Shared Function FindVisible(Of T As Control)(parent As Control) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso child.Visible Then Return CType(child, T)
            Dim found = FindVisible(Of T)(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Class
