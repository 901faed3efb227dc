' Saves a code snippet from a shown main window, then builds a toolbox project around the
' snippet's file and reads the saved toolbox back with a SoapFormatter. The snippet is saved
' inside the window's Using block, so the window is disposed before the toolbox is built, and the
' toolbox takes only the snippet's path. The test checks two names after the round trip: the
' container keeps the name it was given, and the snippet's name comes from its file name
' (PumpControl), not from the block inside it (Pump1).
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.UI
Imports ToolboxModel = Braretix.Gpl.ToolboxBuilder.Model

''' <summary>A toolbox project of the Toolbox Builder (024) made from a snippet GFX (038) saved.</summary>
Public Class ToolboxBuilderToGfxTests

    <Fact>
    Public Sub ASnippetSavedByGfxMakesAToolboxProjectThatReopens()
        Using folder As New TempFolder()
            Dim snippetFile = Path.Combine(folder.Path, "PumpControl" & Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetSaveExtensions)
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                ' m_MainUI is a private field, so it is read by reflection on Forms.Main after the
                ' window has been shown and its messages processed once.
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                app.CreateNewProject(False)
                ' As Save Selection as Code Snippet does with the selected blocks.
                Dim selection As New Shapes.GraphicalObjectCollection()
                selection.Add(New Shapes.Blocks.Hysteresis() With {.Name = "Pump1"})
                CodeLibraryStreamManager.Instance.SaveSnippet(CodeSnippetPlaceHolder.BuildFromObjects(selection, app.DevicePlatform), snippetFile)
            End Using

            ' The .tbx path is set before Save, because the reopen below reads from toolbox.File.
            Dim toolbox As New ToolboxModel.Component() With {.ProgramaticName = "PumpTools", .File = Path.Combine(folder.Path, "PumpTools.tbx")}
            toolbox.AddNewContainer()
            toolbox.Containers(0).ProgramaticName = "Pumps"
            ' AddNewSnipet needs an existing container, hence AddNewContainer first; index 0 is
            ' the only container added.
            toolbox.AddNewSnipet(toolbox.Containers(0), snippetFile)
            toolbox.Save()

            ' As the builder's File › Open reads a .tbx.
            Using stream = File.OpenRead(toolbox.File)
                ' Deserialize returns Object, so the cast to the toolbox Component throws
                ' InvalidCastException if the file holds another root type.
                Dim reopened = CType(New SoapFormatter().Deserialize(stream), ToolboxModel.Component)
                Assert.Equal("Pumps", reopened.Containers(0).ProgramaticName)
                Assert.Equal("PumpControl", reopened.Containers(0).Snipets(0).ProgramaticName)
            End Using
        End Using
    End Sub

End Class
