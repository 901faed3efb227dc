' Opens the IP resource tree through the Resources Viewer's Configure command on a live main
' window, edits it through its Add and Delete actions, accepts it with OK, and exports and imports
' the project to check what was kept. Process-wide state is prepared first by reflection: the
' EnOcean profiles, the general enumeration folder, the model parts, and the static extension-type
' registries. Entries for the Extensions plug-ins are removed from those registries so that
' loading the folder registers them, and the registries are restored in Finally. The tree window
' is modal, so all editing happens in a poll timer's tick while its loop runs, and a guard timer
' closes any other modal dialog. Results come out through failure, accepted and dialogs.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' GFX's IP resource tree (038, plug-ins from Extensions\) edited as a user edits it: value objects and one resource of each
''' plug-in family added and edited, OK accepted, the project saved to a file and opened again.
''' </summary>
Public Class ResourceTreeIPTests

    <Fact>
    Public Sub ResourcesAddedAndEditedInTheTreeAreInTheReopenedProject()
        ' Covers private instance and static members, used by every reflection call below.
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        ' The EnOcean profiles are read once, from the Config folder beside the program: another test may have read them elsewhere.
        If Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups.Count = 0 Then
            ' The profiles are read only when no group is loaded yet. The later Single on Groups
            ' needs exactly one group.
            GetType(Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager).GetMethod("ReadDeviceProfiles", Flags).Invoke(Nothing, {Path.Combine(ProgramRun.Beside(""), "Config", "WirelessSensors.xml")})
        End If
        Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager.GeneralEnumerationBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
        ' Clearing the cached instance makes the next use create a new one that reads from the
        ' folder just set.
        GetType(Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager).GetField("_Instance", Flags).SetValue(Nothing, Nothing)
        GetType(GplApplicationRuntimeManager).GetMethod("RegisterModelParts", Flags).Invoke(GplApplicationRuntimeManager.Instance, Nothing)
        ' The Extensions folder is found relative to the test output folder. GetFullPath resolves
        ' the three ".." steps.
        Dim extensions = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "038_BraretixGplUI", "src", "bin", "Debug", "Extensions"))
        Dim plugIns = Directory.GetFiles(extensions, "*.dll").Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToList()
        Dim registries = {GetType(Braretix.Gpl.Model.Platforms.Platform), GetType(UIPlatforms.UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        ' ToList makes copies, so Finally can restore each registry to exactly what it held
        ' before.
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        ' Removes every entry whose implementing type comes from an assembly named like a DLL in
        ' Extensions. Only RegisterExtensionsFromFolder adds them back.
        registries.ForEach(Sub(r) r.RemoveAll(Function(e) plugIns.Contains(e.Item2.Assembly.GetName().Name)))
        Dim file = Path.Combine(Path.GetTempPath(), "tree-ip-" & Guid.NewGuid().ToString("N") & ".gfx")
        Try
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", Flags).GetValue(main), GplApplication)
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(extensions, "*.dll")
                IPDeviceTemplateManager.Instance.ReloadTemplates()
                app.CreateNewProject(False)
                Dim device As New DynamicDevice()
                ' The application's private object server is set to the dynamic device before
                ' connecting.
                GetType(GplApplication).GetField("m_ObjectServer", Flags).SetValue(app, device)
                ' ConnectToDevice shows the model selector modally. The queued delegate runs
                ' inside that loop, picks the Emulator template and clicks OK, so the call
                ' returns.
                main.BeginInvoke(New MethodInvoker(
                    Sub()
                        Dim selector = Application.OpenForms.OfType(Of DeviceModelTypeSelector)().Single()
                        CType(selector.Controls.Find("cboModels", True).Single(), ComboBox).SelectedItem = IPDeviceTemplateManager.Instance.GetTemplateForModelType("Emulator")
                        CType(selector.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                    End Sub))
                app.ConnectToDevice(device, True, False, False)

                Dim failure As Exception = Nothing
                Dim accepted As Boolean
                Dim poll As New System.Windows.Forms.Timer() With {.Interval = 100}
                AddHandler poll.Tick,
                    Sub()
                        Dim tree = Application.OpenForms.OfType(Of ObjectTreeDisplayer)().FirstOrDefault(Function(f) f.Visible)
                        If tree Is Nothing Then Return
                        ' Stopping first keeps later ticks from starting the body again while
                        ' DoEvents calls inside it pump messages.
                        poll.Stop()
                        Try
                            ' Recomputed on each call, because Add and Delete change the tree's
                            ' objects.
                            Dim all = Function() AllObjects(tree.TreeManager.DisplayableObjects).ToList()
                            Dim group = Function(t As Type) all().OfType(Of DisplayableResourceGroup)().Single(Function(g) g.ResourceType Is t)
                            Dim add = Sub(g As IDisplayableObject)
                                          g.Actions.GetActionByKey("Add").InvokeAction(g)
                                          Application.DoEvents()
                                      End Sub
                            ' Last picks the resource added most recently of that type.
                            Dim resourceOf = Function(t As Type) all().OfType(Of DisplayableResource)().Last(Function(d) t.IsInstanceOfType(d.Resource))
                            Dim values = group(GetType(BacnetIPAnalogValueResource))
                            add(values)
                            add(values)
                            ' After two Adds, two analog values exist. The first is edited and the
                            ' second deleted, so one value is expected after reopening.
                            Dim kept = all().OfType(Of DisplayableResource)().Where(Function(d) TypeOf d.Resource Is BacnetIPAnalogValueResource).ToList()
                            Assert.Equal(2, kept.Count)
                            Dim av = CType(kept(0).Resource, BacnetIPAnalogValueResource)
                            av.Name = "Supply Temperature"
                            av.Description = "Supply air"
                            ' Compared after reopening as 21.0F, so the value is kept as a Single.
                            av.DefaultValue.Value = 21
                            kept(1).Actions.GetActionByKey("Delete").InvokeAction(kept(1))
                            Application.DoEvents()

                            ' Two EnOcean devices of no type are refused at OK; the first deleted, OK shows the other.
                            Dim ok = CType(tree.Controls.Find("btnOK", True).Single(), Button)
                            add(group(GetType(EnOcean.EnOceanDeviceResource)))
                            Dim untyped = resourceOf(GetType(EnOcean.EnOceanDeviceResource))
                            add(group(GetType(EnOcean.EnOceanDeviceResource)))
                            Dim other = resourceOf(GetType(EnOcean.EnOceanDeviceResource))
                            ' This OK must be refused, because both EnOcean devices have no type.
                            ' After the first is deleted, the second OK must select the remaining
                            ' one, which the assertion checks.
                            ok.PerformClick()
                            untyped.Actions.GetActionByKey("Delete").InvokeAction(untyped)
                            Application.DoEvents()
                            ok.PerformClick()
                            Assert.Equal(New IDisplayableObject() {other}, tree.SelectedObjects.ToArray())
                            other.Actions.GetActionByKey("Delete").InvokeAction(other)
                            Application.DoEvents()
                            add(group(GetType(EnOcean.EnOceanDeviceResource)))
                            Dim enOcean = CType(resourceOf(GetType(EnOcean.EnOceanDeviceResource)).Resource, EnOcean.EnOceanDeviceResource)
                            ' Rocker Switch gets a repeat time of 2. The temperature sensor below
                            ' keeps 0, which gives the {2, 0} check after reopening.
                            enOcean.DeviceType.Value = Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups.Single().Devices.Single(Function(d) d.Name = "Rocker Switch").EquipmentProfileValue
                            enOcean.RepeatTime.Value = 2
                            ' A temperature sensor has no repeat time.
                            add(group(GetType(EnOcean.EnOceanDeviceResource)))
                            Dim sensor = CType(resourceOf(GetType(EnOcean.EnOceanDeviceResource)).Resource, EnOcean.EnOceanDeviceResource)
                            sensor.DeviceId.Value = "1"
                            sensor.DeviceType.Value = Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups.Single().Devices.Single(Function(d) d.Name = "Temperature Sensor").EquipmentProfileValue
                            Application.DoEvents()
                            add(group(GetType(MBus.MBusDeviceResource)))
                            add(group(GetType(ByteLight.ByteLightGroupResource)))
                            ' This group is found by its own displayable type, not through the
                            ' resource-type lookup used for the others.
                            add(all().OfType(Of Braretix.Gpl.UIPlatforms.IP.NLight.NLightDisplayableDeviceResourceGroup)().Single())
                            add(group(GetType(SmartSense.SmartSenseModuleResource)))
                            ' The module left without a type must still pass validation and OK.
                            add(group(GetType(BacnetIPLightAndSunblindModuleResource))) ' left without a type
                            ' The user selects the BLE Room Devices group: its details show.
                            GetType(ObjectTreeDisplayer).GetMethod("DisplayObjects", Flags).Invoke(tree, {all().Where(Function(o) o.DisplayName = "BLE Room Devices").ToArray()})
                            Dim errors As New List(Of String)
                            ' Every validatable object is validated, and each failure is kept with
                            ' its display name, so one assertion reports them all.
                            For Each obj In all().OfType(Of ISupportsValidation)()
                                Try
                                    obj.Validate()
                                Catch ex As Exception
                                    errors.Add(CType(obj, IDisplayableObject).DisplayName & ": " & ex.Message)
                                End Try
                            Next
                            Assert.Empty(errors)
                            ok.PerformClick()
                            ' Accepted only if OK closed the window with DialogResult.OK. A
                            ' refused OK leaves it open.
                            accepted = tree.DialogResult = DialogResult.OK
                        Catch ex As Exception
                            failure = ex
                        Finally
                            ' Cancel closes a window that is still open, so the modal Configure
                            ' call returns even after a failure.
                            If tree.Visible Then CType(tree.Controls.Find("btnCancel", True).Single(), Button).PerformClick()
                        End Try
                    End Sub
                ' A dialog the tree should not open is closed, and named in the failure.
                Dim dialogs As New List(Of String)
                ' Every three seconds, any modal window other than the tree is recorded with its
                ' type and control texts, then closed so the test cannot hang.
                Dim guard As New System.Windows.Forms.Timer() With {.Interval = 3000}
                AddHandler guard.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not TypeOf f Is ObjectTreeDisplayer).ToList().ForEach(Sub(f)
                                                                                                                                               dialogs.Add(f.GetType().Name & " " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                                                                                                                               f.Close()
                                                                                                                                           End Sub)
                guard.Start()
                poll.Start()
                ' The user opens the tree with Configure... on the Resources Viewer's internal variables.
                Dim viewer = app.ResourcesViewer.ResourceViewers.OfType(Of UIPlatforms.ResourceViewers.ResourceViewGrid)().Single(Function(v) v.ViewerName = "Internal Variables")
                ' The private handler runs the Configure item as the context menu would. It
                ' returns only after the tree window has closed.
                GetType(UIPlatforms.ResourceViewers.ResourceViewGrid).GetMethod("OnContextMenuToolClicked", Flags).Invoke(viewer, {viewer.GetContextMenuItem("Configure")})
                poll.Dispose()
                guard.Dispose()
                Assert.Empty(dialogs)
                Assert.Null(failure)
                Assert.True(accepted, "OK was refused")

                Assert.True(app.ExportProjectToFile(file, False)) ' File > Export
                app.CloseProject(False)
                Assert.True(app.ImportProjectFromFile(file, False)) ' File > Import
                Dim resources = app.ProjectManager.Project.ResourceManager
                Dim values2 = resources.GetResources(GetType(BacnetIPAnalogValueResource), True).Cast(Of BacnetIPAnalogValueResource)().ToList()
                Assert.Equal("Supply Temperature", values2.Single().Name)
                Assert.Equal("Supply air", values2.Single().Description)
                Assert.Equal(21.0F, values2.Single().DefaultValue.Value)
                ' RepeatTime values in resource order: 2 for the rocker switch, 0 for the sensor.
                Assert.Equal({2, 0}, resources.GetResources(GetType(EnOcean.EnOceanDeviceResource), True).Cast(Of EnOcean.EnOceanDeviceResource)().Select(Function(d) d.RepeatTime.Value))
                ' Each of these families must come back with exactly one resource. The message
                ' names the missing type.
                For Each resourceType In {GetType(MBus.MBusDeviceResource), GetType(ByteLight.ByteLightGroupResource), GetType(NLight.NLightDeviceResource), GetType(SmartSense.SmartSenseModuleResource)}
                    Assert.True(resources.GetResources(resourceType, True).Count = 1, resourceType.Name & " is not in the reopened project")
                Next
            End Using
        Finally
            ' Restores each registry's original entries, so later tests see the registrations they
            ' started with.
            For i = 0 To registries.Count - 1
                registries(i).Clear()
                registries(i).AddRange(registered(i))
            Next
            IO.File.Delete(file)
        End Try
    End Sub

End Class
