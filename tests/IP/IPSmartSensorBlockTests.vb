Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data

''' <summary>The SmartSensor group's blocks (033) dropped on an IP sheet: two of each take their own modules, create their objects and build, and so does a Duplicate of the pair.</summary>
Public Class IPSmartSensorBlockTests

    <Fact>
    Public Sub TwoComSensorAndTwoMultiSensorBlocksLandWithTheirObjectsAndBuild()
        OnANewIPSheet(Sub(project, sheet)
            For i = 1 To 2
                Dim comSensor As New Shapes.Blocks.IP.IPSmartVueModule(), multiSensor As New Shapes.Blocks.IP.IPMultiSensor()
                sheet.Shapes.Add(comSensor) ' as a drop from the toolbox adds it
                sheet.Shapes.Add(multiSensor)
                Shapes.Blocks.Block.CreateLink(CType(comSensor.OutputPorts("SpaceTemp"), Shapes.Blocks.IOutputPort), multiSensor.SensorZoneInput)
            Next

            Dim resources = project.ResourceManager
            Assert.Equal({0, 1}, resources.GetResources(GetType(IPSmartVueModuleResource), True).Select(Function(r) r.Index))
            Assert.Equal({0, 1}, resources.GetResources(GetType(IPMultiSensorResource), True).Select(Function(r) r.Index))
            Assert.Equal(6, resources.GetResources(GetType(BacnetIPMultiSensorObjectResource), True).Count)
        End Sub)
    End Sub

    <Fact>
    Public Sub DuplicatedComSensorAndMultiSensorTakeTheNextModulesWithTheirOwnObjects()
        OnANewIPSheet(Sub(project, sheet)
            Dim comSensor As New Shapes.Blocks.IP.IPSmartVueModule(), multiSensor As New Shapes.Blocks.IP.IPMultiSensor()
            sheet.Shapes.Add(comSensor)
            sheet.Shapes.Add(multiSensor)
            Shapes.Blocks.Block.CreateLink(CType(comSensor.OutputPorts("SpaceTemp"), Shapes.Blocks.IOutputPort), multiSensor.SensorZoneInput)

            ' as Edit > Duplicate (Ctrl+D) makes one copy, with the toolbar's Auto Increment Number on
            CodeLibrary.CodeSnippetPlaceHolder.BuildFromObjects(New Shapes.GraphicalObjectCollection From {comSensor, multiSensor}, project.DevicePlatform).AddCodeSnippetInDrawingDocument("Copy", sheet, New Drawing.Point(0, 300), True, True, True, New Commands.CompositeCommand(), False, False)

            Dim resources = project.ResourceManager
            Assert.Equal({0, 1}, resources.GetResources(GetType(IPSmartVueModuleResource), True).Select(Function(r) r.Index))
            Assert.Equal({5010, 5020}, resources.GetResources(GetType(BacnetIPSmartVueObjectResource), True).Select(Function(r) r.Index).OrderBy(Function(i) i))
            Assert.Equal({7010, 7011, 7012, 7020, 7021, 7022}, resources.GetResources(GetType(BacnetIPMultiSensorObjectResource), True).Select(Function(r) r.Index).OrderBy(Function(i) i))
        End Sub)
    End Sub

    ''' <summary>Runs a test on the sheet of a new project of GFX's main window on the IP platform, then builds the project: no error.</summary>
    Private Shared Sub OnANewIPSheet(test As Action(Of Project, DrawingDocument))
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim project = app.ProjectManager.Project
            project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
            Dim sheet = project.Documents.OfType(Of DrawingDocument)().Single()
            test(project, sheet)
            Dim compiler = project.DevicePlatform.CreateCompiler()
            compiler.CompileProject(project)
            Assert.All(compiler.Output.Errors, Sub(e) Assert.True(e.Severity = Compilation.ErrorSeverity.Warning OrElse e.Severity = Compilation.ErrorSeverity.Message, e.Message))
        End Using
    End Sub

End Class
