Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.UI
Imports ToolboxModel = Braretix.Gpl.ToolboxBuilder.Model

''' <summary>The Toolbox Builder (024) laying out the toolbox project of snippets GFX (038) saved, and the references it takes for them.</summary>
Public Class ToolboxBuildTests

    <Fact>
    Public Sub TwoSnippetsLayOutTheToolboxProject()
        Using folder As New TempFolder()
            Dim files As New List(Of String)
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                app.CreateNewProject(False)
                For Each name In {"PumpControl", "FanControl"}
                    Dim selection As New Shapes.GraphicalObjectCollection()
                    selection.Add(New Shapes.Blocks.Hysteresis() With {.Name = name & "1"})
                    files.Add(Path.Combine(folder.Path, name & Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetSaveExtensions))
                    CodeLibraryStreamManager.Instance.SaveSnippet(CodeSnippetPlaceHolder.BuildFromObjects(selection, app.DevicePlatform), files.Last())
                Next
            End Using

            Dim toolbox As New ToolboxModel.Component() With {.ProgramaticName = "PumpTools"}
            toolbox.AddNewContainer()
            For Each snippetFile In files
                toolbox.AddNewSnipet(toolbox.Containers(0), snippetFile)
            Next
            ' As Build › Build Toolbox lays out the project (the build of its DLL resolves the parts beside the program).
            Dim output = Path.Combine(folder.Path, "project")
            Directory.CreateDirectory(Path.Combine(output, "Resources"))
            CType(toolbox.Containers(0), ToolboxModel.IGenerator).GenerateStructure(New ToolboxModel.Builder(toolbox), output)
            For Each name In {"PumpControl", "FanControl"}
                Assert.Contains("Class " & name, File.ReadAllText(Path.Combine(output, toolbox.Containers(0).ProgramaticName, name & ".vb")))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AnIP2ValueSnippetReferencesTheAssemblyOfItsBlocksBaseType()
        Using folder As New TempFolder()
            Dim snippetFile = Path.Combine(folder.Path, "Setpoint" & Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetSaveExtensions)
            Dim selection As New Shapes.GraphicalObjectCollection()
            selection.Add(New Shapes.Blocks.IP2.IP2BacnetAnalogValue())
            CodeLibraryStreamManager.Instance.SaveSnippet(CodeSnippetPlaceHolder.BuildFromObjects(selection, New Platforms.IP2.IP2Platform(New Braretix.Network.Data.DynamicDevice(), Nothing)), snippetFile)
            ' As Build › Build Toolbox generates the snippet's class and takes the references of its toolbox project.
            Using parser As New ToolboxModel.SnippetParser(snippetFile) With {.ClassFilename = Path.Combine(folder.Path, "Setpoint.vb"), .ClassName = "Setpoint", .ClassNamespace = "Tools", .ProgrammaticName = "Setpoint"}
                parser.GenerateClass()
                Dim references = CType(GetType(ToolboxModel.SnippetParser).GetProperty("References", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(parser), List(Of String))
                Assert.Contains("RALNEZO.Gpl.Model.IP.dll", references) ' BacnetIPAnalogValue, the base of the IP2 block
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AToolboxProjectWhoseFileIsGoneIsOfferedForSaving()
        Using folder As New TempFolder()
            Dim toolbox As New ToolboxModel.Component() With {.File = Path.Combine(folder.Path, "PumpTools.tbx")}
            toolbox.Save()
            File.Delete(toolbox.File)
            ' As closing the toolbox asks whether to save it: the file to compare with is gone, so the edits are not dropped.
            Assert.True(toolbox.HasChanged())
        End Using
    End Sub

End Class
