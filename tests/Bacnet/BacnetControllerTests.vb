Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Plugin

''' <summary>
''' GFX's main window (038) on the BCP stand-in's Controller1 (BACnet platform, 032's "Controller" device template):
''' a program is built and its blocks' resources are configured in the controller; the Resources Viewer's BACnet
''' viewers open the resource tree, whose analog values are added, renamed, given a default and deleted, and the
''' saved project holds them. A light and sunblind input's state texts leave its object's COV increment without units,
''' and a light output's object shows the object type of its output.
''' </summary>
Public Class BacnetControllerTests

    <Fact>
    Public Sub AProgramOfHardwareIOsIsBuiltAndItsIOsAreConfiguredInTheController()
        WithGfxOnController1(
            Sub(app, dialogs)
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
                Dim input1 As New BacnetHardwareInput(), input2 As New BacnetHardwareInput(), output As New BacnetHardwareOutput()
                Dim add As New Add(), multiply As New Multiply(), analogValue As New BacnetAnalogValue()
                For Each block As Block In {input1, input2, add, multiply, output, analogValue}
                    sheet.Shapes.Add(block)
                Next
                Block.CreateLink(input1.OutputPorts("Output"), add.InputPorts("Input1"))
                Block.CreateLink(input2.OutputPorts("Output"), add.InputPorts("Input2"))
                Block.CreateLink(add.OutputPorts("Output"), multiply.InputPorts("Input1"))
                Block.CreateLink(analogValue.OutputPorts("Output"), multiply.InputPorts("Input2"))
                Block.CreateLink(multiply.OutputPorts("Output"), output.InputPorts("Input"))
                ' Messages are pumped until the project's task queue is empty, so the configure
                ' tasks have finished before File 0 is read and the project is compiled.
                WaitForTasks(app)
                ' The configure tasks wrote the first hardware input's configuration at the start of the controller's File 0 (blank: 0xFF).
                Dim file0 = app.DevicePlatform.Device.GetService(Of IBacnetService)().GetObject(Of DeviceFile)(0)
                ' Any byte other than 0xFF in the range read shows that something was written over
                ' the blank file.
                Assert.Contains(file0.ReadFile(0, 16, True), Function(b) b <> &HFF)

                ' The assertion message joins the compiler's errors, one per line, so a failed
                ' compile reports why.
                Assert.True(app.CompileProject(False, False), String.Join(Environment.NewLine, app.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.ToString())))
                ' The statistics list is a private field of GplApplication, reached by reflection;
                ' after the compile its first two rows must hold code space and RAM usage.
                Dim stats = CType(GetType(GplApplication).GetField("m_StatsListView", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app), ListView)
                Assert.StartsWith("Code space usage:", stats.Items(0).Text)
                Assert.StartsWith("RAM usage:", stats.Items(1).Text)
                ' The guard timer records every modal window it closes, so an empty list means no
                ' dialog or message box appeared during the run.
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheResourceTreeOpensFromAViewerAndItsAnalogValuesAreSavedWithTheProject()
        WithGfxOnController1(
            Sub(app, dialogs)
                app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(New BacnetAnalogValue())
                WaitForTasks(app)
                Dim viewers = app.ResourcesViewer.ResourceViewers
                Assert.Contains("Hardware IOs", viewers.Select(Function(v) v.ViewerName))
                ' The user's Configure on a row of the BACnet objects opens the resource tree (a modal window, closed here).
                Dim objects = viewers.OfType(Of Braretix.Gpl.UI.UIPlatforms.ResourceViewers.Bacnet.ObjectsViewer)().Single()
                ' A row is selected as the user would before choosing Configure from the context
                ' menu.
                objects.Rows(0).Selected = True
                ' The context menu handler is private in ResourceViewGrid, so it is invoked by
                ' reflection with the Configure item, as a click on it would.
                GetType(ResourceViewGrid).GetMethod("OnContextMenuToolClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(objects, {objects.GetContextMenuItem("Configure")})
                ' The guard timer closed the modal resource window, so its title is the only one
                ' recorded.
                Assert.Equal({"Resources Configuration"}, dialogs)

                ' The tree as the platform builds it: two analog values added, one renamed and given a default, the other deleted.
                Using tree As New BacnetResourceConfigurationTreeManager(app)
                    Dim group = Find(Of DisplayableResourceGroup)(tree.DisplayableObjects, Function(g) g.ResourceType Is GetType(BacnetAnalogValueResource))
                    group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName).InvokeAction(group)
                    group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName).InvokeAction(group)
                    ' Ordered by resource index; the group already holds one analog value before
                    ' the two Adds, which is why three are counted.
                    Dim added = group.DisplayableObjects.OfType(Of DisplayableResource)().OrderBy(Function(r) r.Resource.Index).ToList()
                    Assert.Equal(3, added.Count)
                    ' added(1) is renamed and given 21.5 and added(2) is deleted; after the reload
                    ' these show as values(1), with that name and default, and a count of two.
                    added(1).Rename("Supply setpoint")
                    CType(added(1).Resource, BacnetAnalogValueResource).DefaultValue.Value = 21.5F
                    CType(added(1).Resource, BacnetAnalogValueResource).DefaultValue.Save()
                    added(2).Actions.GetActionByKey("Delete").InvokeAction(added(2))
                    ' The tree's changes are saved inside the Using block, before the tree is
                    ' disposed.
                    tree.SaveChanges(True)
                End Using
                ' Any tasks queued by the save run to their end before the project is written out.
                WaitForTasks(app)

                Using saved As New MemoryStream()
                    ProjectStreamManager.Instance.SaveProject(saved, app.ProjectManager.Project, Compatibility.SerializationFormat.Xml, False)
                    ' Writing left the stream at its end, so it is rewound before the project is
                    ' read back from it.
                    saved.Position = 0
                    Dim reopened = ProjectStreamManager.Instance.OpenProject(saved, Compatibility.SerializationFormat.Xml)
                    reopened.SetDevicePlatform(app.DevicePlatform)
                    Dim values = reopened.ResourceManager.GetResources(Of BacnetAnalogValueResource)(True).OrderBy(Function(r) r.Index).ToList()
                    Assert.Equal(2, values.Count)
                    Assert.Equal("Supply setpoint", values(1).Name)
                    Assert.Equal(21.5F, CSng(values(1).DefaultValue.Value))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ANotificationRecipientShowsItsAddressTypeAndStoresTheChosenNotifications()
        WithGfxOnController1(
            Sub(app, dialogs)
                Dim project = app.ProjectManager.Project
                Dim notificationClass = CType(project.DevicePlatform.CreateResource(GetType(BacnetNotificationClassResource), project.ResourceManager.GetFirstResourceIndex(GetType(BacnetNotificationClassResource), True)), BacnetNotificationClassResource)
                project.ResourceManager.AddResourceInfo(notificationClass)
                ' The tree's Add on the class's recipients.
                Dim view = CType(project.ViewModelManager.GetViewModelObject(notificationClass), BacnetNotificationClassViewModel)
                ' CreateObject on the recipients list adds a recipient to the view model and a
                ' destination to the class; Last picks the new one from each.
                view.CreateObject(view.Recipients.Value)
                Dim recipient = view.Recipients.Value.Last()
                Dim destination = CType(notificationClass.Destinations.Elements.Last(), BacnetDestinationProperty)

                ' The view model's notification type writes through to the destination:
                ' Unconfirmed gives IssueConfirmedNotifications False, Confirmed gives True.
                recipient.NotificationType.Value = BacnetNotificationType.Unconfirmed
                Assert.False(CBool(destination.IssueConfirmedNotifications.Value))
                recipient.NotificationType.Value = BacnetNotificationType.Confirmed
                Assert.True(CBool(destination.IssueConfirmedNotifications.Value))

                ' A MAC of six octets is an IP address, one octet an MS/TP address.
                destination.Recipient.MacAddressLength.Value = 6
                ' The address type is derived in the other direction, from the destination's MAC
                ' length into the view model.
                Assert.Equal(BacnetRecipientAddressType.IP, recipient.Recipient.Value.AddressType.Value)
                destination.Recipient.MacAddressLength.Value = 1
                Assert.Equal(BacnetRecipientAddressType.MSTP, recipient.Recipient.Value.AddressType.Value)
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    <Fact>
    Public Sub ALightAndSunblindInputsStateTextLeavesItsObjectsCovIncrementWithoutUnits()
        WithGfxOnController1(
            Sub(app, dialogs)
                Dim project = app.ProjectManager.Project
                Dim input = CType(project.DevicePlatform.CreateResource(GetType(BacnetLightAndSunblindModuleInputResource), 0), BacnetLightAndSunblindModuleInputResource)
                project.ResourceManager.AddResourceInfo(input)
                Dim inputObject = input.GetObjectResource()

                ' The input's format chosen as the state texts of key 3, which its object holds as its enumeration.
                input.ResourceFormat = New EnumFormat("ST", "3")

                ' ObjectUnit is compared as a Double, so the key "3" from the format is checked as
                ' the number 3.0.
                Assert.Equal(3.0, CDbl(inputObject.ObjectUnit.Value))
                Assert.Null(inputObject.CovIncrement.BaseUnits)
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    <Fact>
    Public Sub ALightOutputsObjectShowsTheObjectTypeOfItsOutput()
        WithGfxOnController1(
            Sub(app, dialogs)
                Dim project = app.ProjectManager.Project
                Dim output = CType(project.DevicePlatform.CreateResource(GetType(BacnetLightOutputResource), 0), BacnetLightOutputResource)
                project.ResourceManager.AddResourceInfo(output)
                ' The output type is set before the object's view model is fetched; for Light230V
                ' that view model must report BinaryOutput.
                output.OutputType.Value = Braretix.Gpl.Model.Configuration.Common.LightAndSunblindOutputType.Light230V

                ' The object's view model, as the BACnet objects' tree shows it.
                Dim view = CType(project.ViewModelManager.GetViewModelObject(output.GetObjectResource()), BacnetLightOutputResourceViewModel)

                Assert.Equal(ObjectType.BinaryOutput, view.BacnetObjectTypeProperty.Value)
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    <Fact>
    Public Sub AFirmwareUpgradeReportSavedToFileKeepsAnAdditionalInfoOfTwoLinesInItsColumn()
        ' This test needs no device or window: the wizard data only writes its list of results to
        ' a CSV file.
        Dim data As New FirmwareUpgrade.UpgradeFirmwareWizardData()
        Dim result As New FirmwareUpgrade.UpgradeFirmwareResults(Nothing, "Station/Controller1", "Controller1", Date.Now)
        ' The note an extension module's upgrade leaves.
        result.AdditionnalInfo = "The IO Module upgrade file is stored on the Controller1." & Environment.NewLine &
            "Only when the IO Module is connected to the Controller1 is it upgraded with this file."
        data.DeviceUpdateInfo.Add(result)
        Using folder As New TempFolder()
            Dim report = Path.Combine(folder.Path, "Upgrade results.csv")
            data.SaveUpgradeResultsToFile(report)
            ' The report's columns are separated by the current culture's list separator, so the
            ' expected text is built with the same one.
            Dim separator = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator
            ' The two-line note must appear whole, in double quotes and between separators, which
            ' shows the line break stays inside one field rather than starting a new row.
            Assert.Contains(separator & """" & result.AdditionnalInfo & """" & separator, File.ReadAllText(report))
        End Using
    End Sub

    ''' <summary>
    ''' Depth-first search of the display tree: each object is tested before its children, and the
    ''' first match in that order is returned, or Nothing when none matches.
    ''' </summary>
    Private Shared Function Find(Of T As Class)(objects As IEnumerable(Of Braretix.Network.Win.ObjectTree.IDisplayableObject), match As Func(Of T, Boolean)) As T
        For Each obj In objects
            Dim candidate = TryCast(obj, T)
            If candidate IsNot Nothing AndAlso match(candidate) Then Return candidate
            Dim inner = Find(obj.DisplayableObjects, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>The configure tasks the project queued for the device, run to their end; none may fail.</summary>
    Private Shared Sub WaitForTasks(app As GplApplication)
        Dim taskManager = app.ProjectManager.Project.TaskManager
        Dim failed As New List(Of String)
        ' A task that reaches ErrorOccured is recorded by name while the loop runs, because the
        ' loop itself only checks whether the queue is empty.
        Dim onStateChanged As TaskManager.TaskStateChangedEventHandler = Sub(sender, e)
                                                                            If e.Task.TaskState = TaskState.ErrorOccured Then failed.Add(e.Task.Name)
                                                                        End Sub
        AddHandler taskManager.TaskStateChanged, onStateChanged
        ' The wait ends when the queue is empty and nothing is processing, or after 60 seconds; if
        ' time runs out, the assertion on Tasks fails and lists the tasks left.
        Dim until = Date.Now.AddSeconds(60)
        Do While (taskManager.Tasks.Count > 0 OrElse taskManager.IsProcessingTasks) AndAlso Date.Now < until
            ' DoEvents lets the test thread handle the window messages queued meanwhile; the sleep
            ' keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
        ' The handler is removed before the assertions, so a failure does not leave it attached to
        ' the project's task manager.
        RemoveHandler taskManager.TaskStateChanged, onStateChanged
        Assert.Empty(taskManager.Tasks)
        Assert.Empty(failed)
    End Sub

    ''' <summary>
    ''' GFX's main window, connected to a BCP stand-in as through the server connection dialog, with Controller1 chosen;
    ''' a window the program opens (a dialog, a message) is closed and its title handed to the action.
    ''' </summary>
    Private Shared Sub WithGfxOnController1(action As Action(Of GplApplication, List(Of String)))
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        Dim runtime = GplApplicationRuntimeManager.Instance
        ' The plugin starter types are a private static list; it is emptied for the run and
        ' refilled from the copy in Finally, so the window starts with no plugin starters and
        ' later tests find the list as before.
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear()
        ' The ObjectServerConnected event's delegate field is saved here and set to Nothing below,
        ' so connecting raises the event to no handler; Finally puts the saved delegate back.
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        Dim server As IObjectServer = Nothing
        Try
            ' The runtime's private OnStartingApplication is invoked by reflection before the main
            ' window is shown.
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            connected.SetValue(runtime, Nothing) ' the device is chosen below as the device selection does, with a new project
            ' All four are disposed when the Using ends, the guard timer included, which then
            ' stops closing windows.
            Using handler As New BacnetAXConnectionHandler(), explorer As New NetworkExplorer(), main As New Forms.Main(), guard As New System.Windows.Forms.Timer() With {.Interval = 500}
                Dim dialogs As New List(Of String)
                ' Every 500 ms the guard closes each open modal form and records its title; the
                ' tick still fires while ShowDialog blocks, because a modal dialog's own message
                ' loop dispatches timer messages, so no dialog can hang the test.
                AddHandler guard.Tick, Sub()
                                           For Each dialog In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                               dialogs.Add(dialog.Text)
                                               dialog.Close()
                                           Next
                                       End Sub
                guard.Start()
                main.Show()
                Application.DoEvents()
                CType(handler, IDirectConnectionHandler).Initialize()
                ' Fills the connection handler's address, port, user and password text boxes by
                ' control name, searching nested controls; Single throws if a name is missing or
                ' repeated.
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime)
                dialogs.Remove("Select Device") ' the window's own device selection, made below instead
                explorer.RootObject = server
                explorer.LoadTreeView()
                ' The GplApplication behind the window is read from its private m_MainUI field.
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                ' Exactly one device named Controller1 must be found in the explorer tree, else
                ' Single throws.
                app.ConnectToDevice(explorer.GetAllEntitiesOfType(Of IDevice)(server).Single(Function(d) d.Name = "Controller1"), True, True, False)
                Application.DoEvents()
                ' BacnetUIPlatform shows the device chose the BACnet platform before the test body
                ' runs.
                Assert.IsType(Of BacnetUIPlatform)(app.UIPlatform)
                action(app, dialogs)
                ' The application leaves the device before the server connection is closed.
                app.ConnectToDevice(Nothing, False, False, False)
                ' The connection ends while the window that hears of it still runs its messages.
                server.CloseConnection()
                ' Clearing server keeps Finally from closing the connection a second time.
                server = Nothing
                standIn.Kill()
                standIn.WaitForExit()
                ' A one-second loop of DoEvents, without sleeping, runs before the Using disposes
                ' the window.
                Dim until = Date.Now.AddSeconds(1)
                Do While Date.Now < until
                    Application.DoEvents()
                Loop
            End Using
        Finally
            ' Runs whether the action passed or threw: the starter list and the connection event
            ' are restored, and the runtime's private m_PluginStarter field is cleared.
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            ' The connection is still open here only when the Try stopped before it was closed.
            server?.CloseConnection()
            If Not standIn.HasExited Then standIn.Kill()
        End Try
    End Sub

End Class
