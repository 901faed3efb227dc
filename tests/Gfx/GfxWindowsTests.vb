' Drives the program's own windows in this process: each test builds the main form, gives it a new
' project through ProjectPrintTests.StartWithNewProject, then acts as a user would by setting
' controls, tool states or dialog buttons and pumping Application.DoEvents so the form reacts
' before the asserts. Private members such as the splash factory and the find window's current
' search are reached by reflection rather than through the UI. Each main form is created and
' disposed within its own test's Using block.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup

''' <summary>Windows of the GFX program (038) opened as the program opens them, in-process under Xvfb.</summary>
Public Class GfxWindowsTests

    <Fact>
    Public Sub TheProgramsSplashScreenShowsItsImage()
        ' CreateSplashScreenForm is a non-public instance method, so it is looked up with these
        ' binding flags and invoked on the runtime manager's shared Instance; the cast fails if it
        ' returns anything but a Form.
        Dim create = GetType(GplApplicationRuntimeManager).GetMethod("CreateSplashScreenForm", BindingFlags.Instance Or BindingFlags.NonPublic)
        Using splash = CType(create.Invoke(GplApplicationRuntimeManager.Instance, Nothing), Form)
            splash.Show()
            ' DoEvents lets the pending layout and paint from Show run, so Visible and Size
            ' describe the shown window; the size check holds only if the form takes its
            ' background image's size.
            Application.DoEvents()

            Assert.True(splash.Visible)
            Assert.Equal(splash.BackgroundImage.Size, splash.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ThePropertiesPaneShowsAndEditsTheSelectedBlock()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim block As New Shapes.Blocks.Hysteresis()
            CType(app.ProjectManager.Project.Documents(0), DrawingDocument).Shapes.Add(block)
            app.ProjectManager.ActivateDocument(app.ProjectManager.Project.Documents(0))
            ' Setting SelectedObjects is what the properties pane follows; DoEvents lets that
            ' update reach the grid before the grid is searched.
            CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController).SelectedObjects = New Object() {block}
            Application.DoEvents()

            ' The pane's grid wraps a standard PropertyGrid in InternalGrid; SelectedGridItem may
            ' be any item, so the loop climbs to the root, whose children are categories and whose
            ' grandchildren are properties. Single fails if Name appears in no category or in two.
            Dim grid = CType(app.PropertyEditor.Controls.Find("propertyGrid", True).OfType(Of VisualHint.SmartPropertyGrid.PropertyGrid)().Single().InternalGrid, PropertyGrid)
            Dim root As GridItem = grid.SelectedGridItem
            While root.Parent IsNot Nothing
                root = root.Parent
            End While
            Dim nameItem = root.GridItems.Cast(Of GridItem)().SelectMany(Function(category) category.GridItems.Cast(Of GridItem)()).Single(Function(item) item.Label = "Name")
            Assert.Equal(block.Name, nameItem.Value)

            ' The descriptor writes to the block passed to it, so the block's own Name changes,
            ' not just the grid's display.
            nameItem.PropertyDescriptor.SetValue(block, "Boiler")
            Assert.Equal("Boiler", block.Name)
        End Using
    End Sub

    <Fact>
    Public Sub TheEnumerationsDialogOpenedOnAProjectEnumerationSelectsIt()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim speed As New CustomEnumerations.Enumeration("Speed")
            app.ProjectManager.Project.CustomEnumerations.Enumerations.Add(speed) ' a manager that holds enumerations and no group
            Using dialog As New UIPlatforms.ConfigureCustomEnumerations() With {.Application = app, .SelectedEnumeration = speed}
                dialog.AllowedEnumerationManagers.Add(app.ProjectManager.Project.CustomEnumerations) ' as the BACnet state texts' editor gives its own
                dialog.Show()
                Application.DoEvents()

                ' The selector is found by its control name; its selected node's parent must hold
                ' exactly one node tagged with speed, so the enumeration is neither missing nor
                ' listed twice.
                Dim tree = CType(dialog.Controls.Find("esTreeView", True).Single(), UIPlatforms.EnumerationSelector)
                Assert.Same(speed, tree.SelectedEnumeration)
                Assert.Single(tree.SelectedNode.Parent.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)(), Function(n) n.Tag Is speed)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FullScreenShowsTheWindowWithoutBorderAndLeavingItGivesTheBorderBack()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim fullScreen = CType(app.ToolBars.Tools("FullScreen"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
            ' The border before full screen is kept so leaving full screen is checked against it
            ' rather than against an assumed style.
            Dim border = main.FormBorderStyle

            fullScreen.Checked = True ' View › Full Screen
            Application.DoEvents()
            Assert.Equal(FormBorderStyle.None, main.FormBorderStyle)

            fullScreen.Checked = False
            Application.DoEvents()
            Assert.Equal(border, main.FormBorderStyle)
        End Using
    End Sub

    <Fact>
    Public Sub ANewProjectWaitsForTheRunningSearchOfTheOldOneToEnd()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
            ' Two hundred blocks give the search enough work to still be running when the project
            ' is replaced.
            For i = 1 To 200
                sheet.Shapes.Add(New Shapes.Blocks.Hysteresis())
            Next
            app.FindSymbol() ' Home › Find
            Dim window = app.SearchWindow
            window.Controls.Find("cboSearchText", True).Single().Text = "Hysteresis"
            CType(window.Controls.Find("btnFindAll", True).Single(), Button).PerformClick()
            ' The search runs on a thread of its own and hands each of its events to this thread, which takes none until the project changes.
            Dim search = CType(GetType(Forms.FindSymbol).GetProperty("m_CurrentSearch", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(window), Utils.SearchManager)
            ' Waits up to 30 seconds, polling every 20 ms, for the search to report itself
            ' running; the assert after it fails if it never started.
            Dim until = DateTime.Now.AddSeconds(30)
            While Not search.Running AndAlso DateTime.Now < until
                Threading.Thread.Sleep(20)
            End While
            Assert.True(search.Running)

            ' Replacing the project must end the search before it returns, so Running is checked
            ' straight after the call with no wait.
            app.CreateNewProject(False)

            Assert.False(search.Running)
        End Using
    End Sub

    <Fact>
    Public Sub PageSetupFitsASheetOnAPortraitPageBetweenItsSideMarginsAcrossAndItsTopAndBottomMarginsDown()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim sheet = CType(app.ProjectManager.ActiveDocument.Document, IDrawingDocument) ' 1100 x 850
            sheet.PageSetup.PrintZoomOption = PrintZoomOptions.FitToOnePage
            ' A4 portrait on the machine's printer (the README's CUPS PDF printer), narrow side margins and wide top and bottom ones.
            Dim setup = app.DefaultPrintDocument.DefaultPageSettings
            setup.PaperSize = app.DefaultPrintDocument.PrinterSettings.PaperSizes.Cast(Of Drawing.Printing.PaperSize)().First(Function(p) p.PaperName = "A4")
            setup.Landscape = False
            setup.Margins = New Drawing.Printing.Margins(25, 25, 100, 100)
            ' Page Setup is modal, so ShowPageSetup returns only once the dialog closes; a timer
            ' ticking inside that dialog's loop finds it, stops itself so it acts once, clicks OK,
            ' and closes the dialog directly if OK left it visible.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.OfType(Of Printing.PageSetupDialog)().FirstOrDefault()
                    If dialog Is Nothing Then Return
                    timer.Stop()
                    CType(dialog.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                    If dialog.Visible Then dialog.Close()
                End Sub
            timer.Start()
            app.ShowPageSetup() ' File › Print › Page Setup, OK
            ' Sizes and margins are in hundredths of an inch, so A4 portrait is 827 wide and 1169
            ' high; the smaller of the two ratios below decides the zoom.
            timer.Dispose()

            ' Across (827 - 25 - 25) / 1100 = 70 %, down (1169 - 100 - 100) / 850 = 114 %: the sheet fits at 70 %.
            Assert.Equal(70, sheet.PageSetup.PrintZoomValue)
        End Using
    End Sub
End Class
