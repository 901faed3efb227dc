Imports System.IO
Imports System.Reflection
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.ToolboxBuilder.Model
Imports Xunit

Public Class ToolboxBuilderBuildTests

    ''' <summary>P7: a toolbox with one snippet is built into a DLL holding ToolBox.xml.</summary>
    <Fact(Skip:="Builder references the parts from Application.StartupPath, the xunit runner's folder here: passes when the runner runs from a folder holding the parts' DLLs")>
    Public Sub BuildsToolboxDllFromSnippet()
        Using folder As New TempFolder()
            Dim snippetFile As String = Path.Combine(folder.Path, "Adder.snp")
            CodeSnippetPlaceHolder.BuildFromObjects(New IGraphicalObject() {New Braretix.Gpl.Model.Shapes.Blocks.Add()}, Nothing).SaveToFile(snippetFile)
            Dim component As New Component()
            component.AddNewContainer()
            component.AddNewSnipet(component.Containers(0), snippetFile)
            Dim builder As New Builder(component)
            Dim output As New Text.StringBuilder()
            AddHandler builder.BuildOutputReceived, Sub(sender, e) output.AppendLine(e.Data)
            GetType(Builder).GetMethod("Start", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(builder, Nothing)
            Assert.True(File.Exists(component.TargetFile), output.ToString())
            Dim toolbox As Assembly = Assembly.Load(File.ReadAllBytes(component.TargetFile))
            Assert.Contains(toolbox.GetManifestResourceNames(), Function(n) n.EndsWith("ToolBox.xml"))
        End Using
    End Sub

End Class
