' Two tests of code snippets. The first runs end to end in the application: a Hysteresis block on
' a new project's first sheet is saved through the modal save dialog into a new folder, inserted
' on a second sheet, then exported and imported back through the Code Library pane. Timers armed
' before each blocking call answer the dialogs, and the pane's private actions are reached by
' reflection. The second test saves a one-block snippet to disk and checks the class text the
' generator writes from it.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Panes.CodeLibrary
Imports Braretix.Network.Data

''' <summary>GFX's (038) code library: a selection saved as a snippet into a chosen folder, inserted on another sheet, exported and imported again; a block class written from a snippet (032's DrawingClassGenerator, as the Toolbox Builder runs it).</summary>
Public Class CodeLibrarySnippetTests

    <Fact>
    Public Sub ASnippetSavedIntoAChosenFolderIsInsertedExportedAndImported()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            ' As connecting to an IP controller gives it.
            Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
            ' The platform is set both on the application, through its private field, and on the
            ' project.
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
            ' A name of its own: the user library, in HOME, may already hold a "Pumps" folder.
            Dim folderName = "Pumps" & Guid.NewGuid().ToString("N").Substring(0, 6)
            ' Set only inside the tick. If the dialog is never found, it stays Nothing and reading
            ' the saved snippet from it throws.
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
                    ' The first root of the dialog's tree is taken as the user library. AddFolder
                    ' creates the folder there, and the model node is fetched back by name.
                    Dim userLibrary = CType(tree.Nodes(0).Tag, CodeLibraryNode)
                    libraries.AddFolder(folderName, userLibrary, True)
                    folder = userLibrary.Nodes(folderName)
                    dialog.Controls.Find("txtName", True).Single().Text = name
                    ' OK closes the modal dialog, so SaveSelectionAsCodeSnippet returns and the
                    ' saved link can be looked up in the folder under the typed name.
                    CType(dialog.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                End Sub
            timer.Start()
            controller.SaveSelectionAsCodeSnippet()

            Dim saved = CType(folder.Nodes(name), CodeLibrarySnippetLink)
            Dim exported = Path.Combine(Path.GetTempPath(), name & Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetSaveExtensions)
            Try
                Assert.True(File.Exists(saved.Path))
                app.ProjectManager.ActivateDocument(second)
                ' The snippet is dropped at the sheet's origin, and exactly one Hysteresis must
                ' then exist on the second sheet.
                app.CopyManager.AddCodeSnippetInDrawing(CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController), saved.Snippet, System.Drawing.Point.Empty, False, False)
                Assert.Single(second.GetShapesOfType(GetType(Shapes.Blocks.Hysteresis), False))

                ' The Code Library pane exports the selected snippet to a file, then imports that file into the folder again.
                Dim pane = app.CodeLibraryManager
                SelectNode(pane, saved)
                ' Armed before the action, since the export blocks in its modal file dialog until
                ' the timer answers it.
                AnswerFileDialog(exported)
                PaneAction(pane, "ExportToFile")
                Assert.True(File.Exists(exported))
                ' Both the file and the node go, so the import must create a new link and file
                ' rather than finding the old ones.
                File.Delete(saved.Path)
                saved.Remove()
                SelectNode(pane, folder)
                AnswerFileDialog(exported)
                PaneAction(pane, "AddCodeSnippetFromFile")
                saved = CType(folder.Nodes(name), CodeLibrarySnippetLink)
                Assert.True(File.Exists(saved.Path))
                Assert.Single(saved.Snippet.Snippet.OfType(Of Shapes.Blocks.Hysteresis)())
            Finally
                ' Cleanup runs even on failure: the snippet file, then the exported copy, then the
                ' folder node.
                If saved IsNot Nothing AndAlso File.Exists(saved.Path) Then File.Delete(saved.Path)
                If File.Exists(exported) Then File.Delete(exported)
                folder.Remove()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AClassWrittenFromASnippetGivesNoDefaultToAnEnumPropertyDescribedWithoutOne()
        Using folder As New TempFolder()
            ' The block's description declares a property of the class, as a user writes it before Build › Build Toolbox.
            Dim block As New Shapes.Blocks.Absolute() With {.Description = "Prop:Name=Mode;DataType=Enum:Mode(Off:0, On:1);LinkType=Direct;TargetName=Mode;"}
            Dim snippetFile = Path.Combine(folder.Path, "ModeBlock" & Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetSaveExtensions)
            ' The snippet holds only this block, built against a fresh IP platform and written to
            ' the temporary folder.
            CodeLibraryStreamManager.Instance.SaveSnippet(CodeSnippetPlaceHolder.BuildFromObjects(New Shapes.GraphicalObjectCollection() From {block}, New IPPlatform(New DynamicDevice(), Nothing)), snippetFile)
            Dim classFile = Path.Combine(folder.Path, "ModeBlock.vb")

            Call New Braretix.Gpl.ToolboxBuilder.ClassLoader.Model.SnippetLoader().GenerateClass(snippetFile, classFile, "ModeBlock", "Tools", "ModeBlock", True, "Nothing", System.Drawing.Color.Empty, Shapes.Blocks.BlockCategory.User, False, Nothing)

            Dim code = File.ReadAllText(classFile)
            ' An enum described this way must come out as an integer property, with neither an
            ' enum member nor an enum default written.
            Assert.Contains("Me.Properties.Add(New IntegerProperty(""Mode""))", code)
            Assert.DoesNotContain("Mode.)", code)
            Assert.DoesNotContain("DefaultValue(GetType(Mode)", code)
        End Using
    End Sub

    ''' <summary>
    ''' Finds the tree node for a model node with the pane's private search, starting at the tree's
    ''' roots. It then makes that node the only selected one, so a following pane action sees just
    ''' it.
    ''' </summary>
    Private Shared Sub SelectNode(pane As CodeLibraryManager, libraryNode As CodeLibraryNode)
        Dim tree = CType(pane.Controls.Find("treeView", True).Single(), Infragistics.Win.UltraWinTree.UltraTree)
        Dim found = CType(GetType(CodeLibraryManager).GetMethod("GetTreeNodeFromLibraryNode", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pane, {libraryNode, tree.Nodes}), Infragistics.Win.UltraWinTree.UltraTreeNode)
        tree.SelectedNodes.Clear()
        found.Selected = True
    End Sub

    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless overload of the named private method. The call
    ''' blocks while any modal dialog it opens stays open.
    ''' </summary>
    Private Shared Sub PaneAction(pane As CodeLibraryManager, name As String)
        GetType(CodeLibraryManager).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing).Invoke(pane, Nothing)
    End Sub

    ' The next (modal) file dialog gets the file name typed into its name box and its Save or Open button clicked.
    Private Shared Sub AnswerFileDialog(fileName As String)
        ' Returns at once. Each tick looks for any open form with a Save or Open button at any
        ' depth, and that form's first DropDown-style combo box is taken as the name box.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) AllControls(f).OfType(Of Button)().Any(Function(b) IsSaveOrOpen(b)))
                If dialog Is Nothing Then Return
                timer.Stop()
                AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                AllControls(dialog).OfType(Of Button)().First(Function(b) IsSaveOrOpen(b)).PerformClick()
            End Sub
        timer.Start()
    End Sub

    Private Shared Function IsSaveOrOpen(button As Button) As Boolean
        ' Mnemonic ampersands are dropped, so "&Save" matches. Any other text, such as a
        ' translated label, does not.
        Dim text = button.Text.Replace("&", "")
        Return text = "Save" OrElse text = "Open"
    End Function

    Private Shared Function AllControls(control As Control) As IEnumerable(Of Control)
        ' Yields the control itself, then each descendant depth first, for example form, panel,
        ' then the panel's button. The sequence is lazy, so it is walked again each time it is
        ' enumerated.
        Return {control}.Concat(control.Controls.OfType(Of Control)().SelectMany(Function(c) AllControls(c)))
    End Function

End Class
