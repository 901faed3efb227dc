Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data

''' <summary>The SmartSensor group's blocks (033) dropped on an IP sheet: each module creates its objects.</summary>
Public Class IPSmartSensorBlockTests

    <Fact>
    Public Sub ComSensorAndMultiSensorBlocksLandWithTheirObjects()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            app.ProjectManager.Project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
            Dim sheet = app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().Single()

            sheet.Shapes.Add(New Shapes.Blocks.IP.IPSmartVueModule()) ' as a drop from the toolbox adds it
            sheet.Shapes.Add(New Shapes.Blocks.IP.IPMultiSensor())

            Dim resources = app.ProjectManager.Project.ResourceManager
            Assert.NotEmpty(resources.GetResources(GetType(BacnetIPSmartVueObjectResource), True))
            Assert.Equal(3, resources.GetResources(GetType(BacnetIPMultiSensorObjectResource), True).Count)
        End Using
    End Sub

End Class
