' Creates light and sunblind module resources in an IP project the way the resource tree does,
' then checks their addresses in three ways: through validation, through a save-and-import round
' trip, and in the module configuration panel. Each test shows a main window, reads its private
' application object by reflection, and sets an IP platform before creating any resource. The
' first test gives two modules the same identifier with numbers 0 and 1 and expects both back
' after reopening. The second binds a second module to the panel and expects validation to refuse
' the clashing address until its number is changed.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data

''' <summary>Light/sunblind modules added to an IP project (033), given their addresses, through a saved and reopened project file (032).</summary>
Public Class LightSunblindModuleSaveTests

    <Fact>
    Public Sub TwoLightModulesAtAddressesZeroAndOneAreValidAndInTheReopenedProject()
        ' A unique temporary name keeps parallel or repeated runs apart. Finally deletes the file
        ' whether or not the test passed.
        Dim file = Path.Combine(Path.GetTempPath(), "light-module-" & Guid.NewGuid().ToString("N") & ".gfx")
        Try
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                app.CreateNewProject(False)
                app.ProjectManager.Project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
                Dim resources = app.ProjectManager.Project.ResourceManager
                For address = 0 To 1
                    ' The tree's Add on Light Sunblind Modules, the Light Module type chosen, then its address, which it now shows.
                    Dim added = CType(app.ProjectManager.Project.DevicePlatform.CreateResource(GetType(BacnetIPLightAndSunblindModuleResource), resources.GetFirstResourceIndex(GetType(BacnetIPLightAndSunblindModuleResource), True)), BacnetIPLightAndSunblindModuleResource)
                    resources.AddResourceInfo(added)
                    ' Both modules share identifier 1, so only Number tells them apart, giving the
                    ' addresses 1:0 and 1:1.
                    added.ModuleIdentifier.Value = 1
                    ' The Number property must carry a Browsable attribute set to true, meaning
                    ' the property editor shows it.
                    Assert.True(CType(added.Number.GetAttribute(GetType(System.ComponentModel.BrowsableAttribute)), System.ComponentModel.BrowsableAttribute).Browsable)
                    added.Number.Value = address
                Next
                Dim modules = Function() app.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True).Cast(Of BacnetIPLightAndSunblindModuleResource)()
                For Each added In modules()
                    ' Any exception thrown by validation fails the test, as a refused OK would.
                    added.ValidateConfiguration(app.ProjectManager.Project.DevicePlatform) ' as the tree's OK does
                Next

                app.ProjectManager.Project.SaveToFile(file, True) ' as File > Save > Save To File does
                ' The project is closed before import, so the assertions below read what came from
                ' disk, not from memory.
                app.CloseProject(False)
                Assert.True(app.ImportProjectFromFile(file, False)) ' File > Import

                ' Each module becomes "identifier:number", sorted so that load order does not
                ' matter. For example, identifier 1 with number 0 gives "1:0".
                Assert.Equal({"1:0", "1:1"}, modules().Select(Function(m) m.ModuleIdentifier.Value & ":" & m.Number.Value).OrderBy(Function(t) t))
                ' No light output is created directly here, yet two must exist after reopening
                ' alongside the two modules.
                Assert.Equal(2, app.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetIPLightOutputResource), True).Count)
            End Using
        Finally
            ' File.Delete does not throw for a missing file, so this is harmless when saving
            ' failed before the file existed.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ASecondModuleShowsItsAddressOnceTypedAndTheClashOnIt()
        ' The panel is placed on a throwaway form so that its controls are created and bound when
        ' the form is shown.
        Using main As New Forms.Main(), form As New Form()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            app.ProjectManager.Project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
            Dim resources = app.ProjectManager.Project.ResourceManager
            Dim add = Function()
                          Dim added = CType(app.ProjectManager.Project.DevicePlatform.CreateResource(GetType(BacnetIPLightAndSunblindModuleResource), resources.GetFirstResourceIndex(GetType(BacnetIPLightAndSunblindModuleResource), True)), BacnetIPLightAndSunblindModuleResource)
                          resources.AddResourceInfo(added)
                          Return added
                      End Function
            ' The first module gets identifier 1 and keeps the Number it was created with.
            add().ModuleIdentifier.Value = 1
            ' The tree shows the second module's panel while it has no type, then Light Module is chosen in it.
            Dim second = add()
            Dim panel As New UIPlatforms.IP.BacnetIPLightAndSunblindModuleConfiguration(app)
            form.Controls.Add(panel)
            form.Show()
            ' The panel is bound while the second module has no identifier yet. The identifier is
            ' set afterwards, as when the user chooses Light Module in the panel.
            panel.PropertyContainer = second
            second.ModuleIdentifier.Value = 1
            Application.DoEvents()
            ' The address editor must exist once the type is chosen and pending messages are
            ' processed.
            Dim address = Braretix.Network.Win.ObjectBindingHelper.FindPropertyEditorControl(panel, second.Number)
            Assert.NotNull(address)
            ' Both modules have identifier 1 and their Numbers as created, so the addresses clash
            ' and Validate must throw. The editor shows the clash message.
            Assert.ThrowsAny(Of Exception)(Sub() CType(panel, Braretix.Network.Win.ObjectTree.ISupportsValidation).Validate()) ' OK refused
            Assert.Equal("More than one light and sunblind module shares the same address.", address.CustomError)
            ' Number 1 makes the second address differ from the first, so this Validate must not
            ' throw.
            second.Number.Value = 1
            CType(panel, Braretix.Network.Win.ObjectTree.ISupportsValidation).Validate()
        End Using
    End Sub

End Class
