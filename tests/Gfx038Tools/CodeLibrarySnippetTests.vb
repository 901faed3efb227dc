Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Panes.CodeLibrary
Imports Braretix.Network.Data

''' <summary>GFX's (038) code library: a selection saved as a snippet into a chosen folder and inserted on another sheet.</summary>
Public Class CodeLibrarySnippetTests

    <Fact>
    Public Sub ASelectionSavedIntoAChosenFolderIsInsertedOnAnotherSheet()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            ' As connecting to an IP controller gives it.
            Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
            GetType(GplApplication).GetField("m_DevicePlatform", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, platform)
            app.ProjectManager.Project.SetDevicePlatform(platform)
            Dim first = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
            Dim second As New DrawingDocument("Second Sheet")
            app.ProjectManager.Project.Documents.Add(second)
            Dim block As New Shapes.Blocks.Hysteresis() With {.Name = "Pump1"}
            first.Shapes.Add(block)
            app.ProjectManager.ActivateDocument(first)
            Dim controller = CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)
            controller.SelectedObjects = New Object() {block}
            Application.DoEvents()

            Dim name = "PumpControl" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim folder As CodeLibraryNode = Nothing
            ' The save dialog is modal: a folder is made and chosen in its library tree, the name typed, OK clicked.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.OfType(Of CodeLibraryNodeSelection)().FirstOrDefault()
                    If dialog Is Nothing Then Return
                    timer.Stop()
                    Dim libraries = CType(dialog.Controls.Find("clmMain", True).Single(), CodeLibraryManager)
                    Dim tree = CType(libraries.Controls.Find("treeView", True).Single(), Infragistics.Win.UltraWinTree.UltraTree)
                    Dim userLibrary = CType(tree.Nodes(0).Tag, CodeLibraryNode)
                    libraries.AddFolder("Pumps", userLibrary, True)
                    folder = userLibrary.Nodes("Pumps")
                    dialog.Controls.Find("txtName", True).Single().Text = name
                    CType(dialog.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                End Sub
            timer.Start()
            controller.SaveSelectionAsCodeSnippet()

            Dim saved = CType(folder.Nodes(name), CodeLibrarySnippetLink)
            Try
                Assert.True(File.Exists(saved.Path))
                app.ProjectManager.ActivateDocument(second)
                app.CopyManager.AddCodeSnippetInDrawing(CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController), saved.Snippet, System.Drawing.Point.Empty, False, False)
                Assert.Single(second.GetShapesOfType(GetType(Shapes.Blocks.Hysteresis), False))
            Finally
                File.Delete(saved.Path)
                folder.Remove()
            End Try
        End Using
    End Sub

End Class
