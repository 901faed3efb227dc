Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data

''' <summary>A light/sunblind module added to an IP project (033) through a saved and reopened project file (032).</summary>
Public Class LightSunblindModuleSaveTests

    <Fact>
    Public Sub ALightModuleIsInTheReopenedProjectWithItsTypeAndOutput()
        Dim file = Path.Combine(Path.GetTempPath(), "light-module-" & Guid.NewGuid().ToString("N") & ".gfx")
        Try
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                app.CreateNewProject(False)
                app.ProjectManager.Project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
                ' The tree's Add on Light Sunblind Modules, then the Light Module type chosen.
                Dim added = CType(app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetIPLightAndSunblindModuleResource)), BacnetIPLightAndSunblindModuleResource)
                added.ModuleIdentifier.Value = 1

                app.ProjectManager.Project.SaveToFile(file, True) ' as File > Save > Save To File does
                app.CloseProject(False)
                Assert.True(app.ImportProjectFromFile(file, False)) ' File > Import

                Dim resources = app.ProjectManager.Project.ResourceManager
                Assert.Equal(1, Assert.Single(resources.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True).Cast(Of BacnetIPLightAndSunblindModuleResource)()).ModuleIdentifier.Value)
                Assert.Single(resources.GetResources(GetType(BacnetIPLightOutputResource), True))
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
