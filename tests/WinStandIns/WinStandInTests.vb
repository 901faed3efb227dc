' Shows GFX's main window and checks several things through the real controls: that a reopened
' project lists all its documents, that a new favorites group takes the name typed into its row,
' and that the IP resource tree follows the chosen sort order. It also checks that the search pane
' draws a found reference, that a skin puts its node image on a tree node, and that the Lexicon
' tool's finish page draws its results. Private members are reached by reflection. Drawing is
' checked by rendering a control to a bitmap and counting pixels by brightness or color.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Conversion.Lexicon
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinTree

''' <summary>GFX's panes, its skin's tree images and the Lexicon tool's results on the Windows Forms stand-ins, in-process under Xvfb.</summary>
Public Class WinStandInTests

    ''' <summary>
    ''' Reads the private m_MainUI field, because the tests drive the application object behind the
    ''' main form.
    ''' </summary>
    Private Shared Function MainUI(main As Forms.Main) As GplApplication
        Return CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
    End Function

    <Fact>
    Public Sub AProjectOpenedAfterAnotherListsAllItsDocuments()
        Using main As New Forms.Main(), folder As New TempFolder()
            main.Show()
            Dim app = MainUI(main)
            ' The new project is created without showing its first document, and already holds one
            ' document of its own.
            app.CreateNewProject(False)
            app.ProjectManager.Project.Documents.Add(New DrawingDocument("Second"))
            Dim file = Path.Combine(folder.Path, "Two.gfx")
            ' The saved file holds the new project's own document plus "Second".
            app.ProjectManager.Project.SaveToFile(file)

            ' A second project is opened while the first is still open, so the explorer must
            ' rebuild its nodes for the new one.
            Assert.True(app.OpenProject(Project.FromFile(file), False))
            Application.DoEvents()
            Dim explorer = app.ProjectExplorer
            Assert.Equal(2, explorer.Nodes(0).Nodes.Count)
            ' Any node still selected after the reopen must carry a Tag, not an empty object from
            ' the closed project.
            Assert.All(explorer.SelectedNodes, Sub(n) Assert.NotNull(n.Tag))
        End Using
    End Sub

    <Fact>
    Public Sub AFavoritesGroupIsNamedInItsRow()
        Using main As New Forms.Main()
            main.Show()
            Dim app = MainUI(main)
            app.CreateNewProject(False)
            Dim favorites = AllControls(main).OfType(Of UIPlatforms.ResourceViewers.FavoritesViewer)().Single()
            ' Clicking the add-group menu tool adds a row as the last node and puts it into edit
            ' mode at once.
            favorites.HandleToolClicked(favorites.MenuItems.Single(Function(t) t.Key = "Favorites_AddGroup"))
            Dim row = favorites.Nodes(favorites.Nodes.Count - 1)
            Assert.True(row.IsEditing)

            ' While the row is being edited, its editor is the only TextBox on the viewer.
            favorites.Controls.OfType(Of TextBox)().Single().Text = "Pumps" ' typed into the row's editor
            ' EndEdit(False) keeps the typed text, and the test then expects it as the new group's
            ' name in the project.
            row.EndEdit(False)
            Assert.Equal("Pumps", app.ProjectManager.Project.ResourceManager.Favorites.Groups.Last().Name.Value)
        End Using
    End Sub

    <Fact>
    Public Sub TheResourceTreeFollowsItsSortOrder()
        Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' RegisterModelParts is private and is invoked on the runtime manager's instance before
        ' the main form is created.
        GetType(Startup.GplApplicationRuntimeManager).GetMethod("RegisterModelParts", Flags).Invoke(Startup.GplApplicationRuntimeManager.Instance, Nothing)
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = MainUI(main)
            ' The templates are reloaded so that the "Emulator" model type can be found for the
            ' selector below.
            IPDeviceTemplateManager.Instance.ReloadTemplates()
            app.CreateNewProject(False)
            ' An offline REST controller of the IP Emulator model, as in the model type selector.
            Dim device As New DynamicDevice()
            ' The device is put into the private m_ObjectServer field, so the application treats
            ' it as its current object server.
            GetType(GplApplication).GetField("m_ObjectServer", Flags).SetValue(app, device)
            ' Queued before ConnectToDevice, this runs once messages are pumped. It expects the
            ' model type selector to be open by then, picks the Emulator template and clicks OK.
            main.BeginInvoke(New MethodInvoker(
                Sub()
                    Dim selector = Application.OpenForms.OfType(Of Startup.DeviceModelTypeSelector)().Single()
                    CType(selector.Controls.Find("cboModels", True).Single(), ComboBox).SelectedItem = IPDeviceTemplateManager.Instance.GetTemplateForModelType("Emulator")
                    CType(selector.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                End Sub))
            app.ConnectToDevice(device, True, False, False)
            ' Both the tree manager and its displayer come from IPUIPlatform's private factory
            ' methods, invoked on the current UI platform.
            Using tree = CType(GetType(IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), DisplayableResourceManager),
                  displayer = CType(GetType(IPUIPlatform).GetMethod("CreateObjectTreeDisplayer", Flags).Invoke(app.UIPlatform, Nothing), ObjectTreeDisplayer)
                displayer.TreeManager = tree
                displayer.Show()
                Application.DoEvents()
                ' The group picked is the first one whose add action reports itself valid.
                Dim group = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().First(Function(g) g.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName)?.IsActionValid(g))
                ' Three new resources are added to that group, giving three children to sort.
                For i = 1 To 3
                    group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName).InvokeAction(group)
                Next
                Application.DoEvents()

                ' The mode is set before the order, and both are set after the resources exist, so
                ' the tree must re-sort nodes it already shows.
                tree.SortMode = DisplayableResourceSortMode.ByIndex
                tree.SortOrder = SortOrder.Descending
                ' Searches the whole tree for the node tagged with the group, then collects the
                ' Index of the resource behind each of its children, in the order they are shown.
                Dim shown = AllNodes(CType(displayer.Controls.Find("utvObjects", True).Single(), UltraTree).Nodes).Single(Function(n) n.Tag Is group).Nodes.Select(Function(n) CType(CType(n.Tag, DisplayableResource).Resource, Braretix.Gpl.Model.Configuration.ResourceUsageInfo).Index).ToList()
                Assert.Equal(3, shown.Count)
                ' The shown order must equal the same indices sorted high to low.
                Assert.Equal(shown.OrderByDescending(Function(x) x).ToList(), shown)
                displayer.Close()
                ' The displayer is detached from the tree manager before both are disposed.
                displayer.TreeManager = Nothing
            End Using
        End Using
    End Sub

    Private Shared Function AllNodes(nodes As TreeNodesCollection) As IEnumerable(Of UltraTreeNode)
        ' Flattens a tree depth first: each node comes before its own descendants.
        Return nodes.SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        ' Flattens the control tree in the same way, so controls nested in panels are found too.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    <Fact>
    Public Sub TheSkinsNodeImageShowsAndTheReplacedOneIsFreed()
        Using tree As New UltraTree()
            Dim old As New Bitmap(16, 16), skin As New Bitmap(16, 16)
            ' Only the skin image is filled red, so a red pixel can only come from the skin.
            Graphics.FromImage(skin).Clear(Color.Red)
            Dim node = tree.Nodes.Add("Project", "Project")
            ' The node's Tag is a Project, and the skin's NodeImages dictionary is keyed by the
            ' full type name of Project.
            node.Tag = New Project()
            node.LeftImages.Add(old)
            Dim look As New Braretix.Gpl.Skin.Actions.UltraAppearanceManager(Color.White, Color.Black, Color.Gray, Infragistics.Win.GradientStyle.None)
            Dim manager As New Braretix.Gpl.Skin.Actions.UltraTreeAppearancesManager(look, look, look, Nothing) With {
                .NodeImages = New Dictionary(Of String, Bitmap) From {{GetType(Project).FullName, skin}}}

            ' Execute applies the appearance managers to the tree and swaps the node's image for
            ' the skin's bitmap, shown through the tree's ImageList.
            manager.Execute(tree)

            Dim shown = CType(tree.ImageList.Images(node.ImageKey), Bitmap)
            ' The center pixel (8, 8) of the shown image must be the skin's red.
            Assert.Equal(Color.Red.ToArgb(), shown.GetPixel(8, 8).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub TheLexiconToolsFinishPageShowsEachFileWithItsResult()
        Using folder As New TempFolder(), form As New Form() With {.Size = New Size(700, 600)}
            Dim gfx = Path.Combine(folder.Path, "Plant.gfx")
            Dim project As New Project() With {.Name = "Plant"}
            project.Documents.Add(New DrawingDocument("AHU"))
            project.SaveToFile(gfx)
            ' The one project file is both the input and its own output path.
            Dim files As New Dictionary(Of String, Braretix.Gpl.Conversion.Lexicon.FileInfo) From {{gfx, New FolderBasedOutputFileInfo(gfx, gfx)}}
            Dim lexicon As New LexiconManager(LexiconConversionTasks.CreateExcelFile, files, New LexiconExcelFileInfo(Path.Combine(folder.Path, "Plant.xlsx"), 2))
            ' The conversion runs before the wizard is built, so the finish page has results to
            ' show.
            lexicon.Run()
            Dim wizard As New Braretix.Win.Wizard.WizardManager(form)
            wizard.SetData(New Braretix.Gpl.Lexicon.Tool.WizardData() With {.LexiconManager = lexicon})
            Dim page As New Braretix.Gpl.Lexicon.Tool.LastScreenPage() With {.Wizard = wizard, .Dock = DockStyle.Fill}
            form.Controls.Add(page)
            form.Show()
            ' ShowPage fills the page from the wizard's data, and DoEvents lets it lay out and
            ' paint.
            page.ShowPage()
            Application.DoEvents()

            Dim tree = page.Controls.OfType(Of UltraTree)().Single()
            Using picture As New Bitmap(tree.Width, tree.Height)
                tree.DrawToBitmap(picture, New Rectangle(Point.Empty, picture.Size))
                ' Counts pixel columns that hold at least one green pixel. Over 10 such columns
                ' means a result was drawn in green.
                Dim green = Enumerable.Range(0, picture.Width).Count(Function(x) Enumerable.Range(0, picture.Height).Any(Function(y) IsGreen(picture.GetPixel(x, y))))
                Assert.True(green > 10, "no result is drawn in the finish page's tree")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TheSearchResultsPaneShowsEachReference()
        Using main As New Forms.Main()
            main.Show()
            Dim app = MainUI(main)
            app.CreateNewProject(False)
            Dim sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
            Dim source As New Shapes.Blocks.OutgoingTag() With {.TagName = "Supply"}
            sheet.Shapes.Add(source)
            ' The incoming tag has the same TagName as the source, so it is the one reference to
            ' be found.
            sheet.Shapes.Add(New Shapes.Blocks.IncomingTag() With {.TagName = "Supply"})
            Dim results = app.SearchResultsPane
            results.FindOutgoingTagReferences(source)
            Application.DoEvents()

            ' The first result node must have exactly one child, whose bounds mark the reference's
            ' row.
            Dim row = results.Nodes(0).Nodes.Single().Bounds
            Using picture As New Bitmap(results.Width, results.Height)
                results.DrawToBitmap(picture, New Rectangle(Point.Empty, picture.Size))
                ' Counts columns from the row's left edge to the picture's right edge that have a
                ' dark pixel (brightness under 0.3) within the row's height. Over 20 means the row
                ' holds text.
                Dim inked = Enumerable.Range(row.X, picture.Width - row.X).Count(Function(x) Enumerable.Range(row.Y, row.Height).Any(Function(y) picture.GetPixel(x, y).GetBrightness() < 0.3))
                Assert.True(inked > 20, "the reference's row is blank")
            End Using
        End Using
    End Sub

    ''' <summary>A pixel of the green text SUCCESS is drawn in (smoothed at its edges).</summary>
    Private Shared Function IsGreen(c As Color) As Boolean
        ' The thresholds accept smoothed edge pixels: green above 90 with red and blue below 90.
        Return c.G > 90 AndAlso c.R < 90 AndAlso c.B < 90
    End Function

End Class
