' Drives the main window through OpenSheet, which creates a new project on an IPPlatform over a
' blank DynamicDevice. That platform is placed in both the application's non-public
' m_DevicePlatform field and the project, and the helper leaves two linked Absolute blocks
' selected on the active sheet. The tests use the sheet's DrawingDocumentController, the
' CopyManager and the undo stack for delete, cut, relink and paste. Others click the Work Offline
' menu items and route an NLog logger into the Output pane. Undo is checked one command at a time,
' so the steps before each UndoLastCommand decide what it restores.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>GFX's (038) main window editing a sheet as a user does: delete, cut, copy and paste, work offline, and the Output pane.</summary>
Public Class GfxSheetTests

    ''' <summary>The main window with a new project whose sheet holds two linked blocks, both selected.</summary>
    Private Shared Function OpenSheet(main As Forms.Main, ByRef sheet As DrawingDocument) As GplApplication
        main.Show()
        Application.DoEvents()
        Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
        app.CreateNewProject(False)
        ' As connecting to an IP controller gives it.
        Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
        ' The platform is set both by reflection on the application and through SetDevicePlatform,
        ' so the application and the project see the same one.
        GetType(GplApplication).GetField("m_DevicePlatform", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, platform)
        app.ProjectManager.Project.SetDevicePlatform(platform)
        sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
        Dim source As New Absolute() With {.Location = New Drawing.Point(96, 96)}
        Dim target As New Absolute() With {.Location = New Drawing.Point(384, 192)}
        sheet.Shapes.Add(source)
        sheet.Shapes.Add(target)
        ' One link from source's output to target's input, which the delete and relink tests
        ' check.
        Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(target.InputPorts(0), IInputPort))
        app.ProjectManager.ActivateDocument(sheet)
        ' Both blocks are selected so that delete, cut and copy act on them without further setup.
        CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController).SelectedObjects = New Object() {source, target}
        Application.DoEvents()
        Return app
    End Function

    <Fact>
    Public Sub DeleteAndCutRemoveTheSelectedBlocksAndUndoBringsThemBack()
        Using main As New Forms.Main()
            Dim sheet As DrawingDocument = Nothing
            Dim app = OpenSheet(main, sheet)
            Dim controller = CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)
            Dim blocks = sheet.Shapes.ToArray()

            ' Deleting both blocks takes the link with them; a single undo must bring back both
            ' blocks and the link.
            controller.DeleteSelectedObjects()
            Assert.Empty(sheet.Shapes)
            app.UndoLastCommand()
            Assert.Equal(2, sheet.Shapes.Count)
            Assert.Single(CType(blocks(0), Block).OutgoingLinks)

            ' The blocks are selected again before cutting, so the cut acts on exactly these two.
            controller.SelectedObjects = blocks
            app.CopyManager.CutSelectedShapes(controller)
            Assert.Empty(sheet.Shapes)
        End Using
    End Sub

    <Fact>
    Public Sub OneUndoTakesBackALinkMovedToAnotherBlock()
        Using main As New Forms.Main()
            Dim sheet As DrawingDocument = Nothing
            Dim app = OpenSheet(main, sheet)
            Dim controller = CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)
            Dim blocks = sheet.Shapes.OfType(Of Block)().ToArray()
            Dim other As New Absolute() With {.Location = New Drawing.Point(384, 384)}
            Dim deleted As New Absolute() With {.Location = New Drawing.Point(96, 384)}
            sheet.Shapes.Add(other)
            sheet.Shapes.Add(deleted)
            Application.DoEvents()
            ' Deleting a block puts a command on the undo stack before the relink, so the second
            ' undo shows that the relink took only one.
            controller.SelectedObjects = New Object() {deleted}
            controller.DeleteSelectedObjects()

            ' The link's input end dragged from the target onto the other block, as the sheet's editor reports it.
            Dim edit = CType(controller.View.GetType().GetProperty("editor", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(controller.View), Braretix.Gpl.Graphics.GraphEdit)
            Dim manager = CType(GetType(Braretix.Gpl.Graphics.GraphEdit).GetProperty("GlobalManager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(edit), Braretix.Gpl.Graphics.Edit.GlobalManager)
            ' RelinkItems holds the links being dragged; clearing it first leaves just this one
            ' link.
            manager.RelinkItems.Clear()
            manager.RelinkItems.Add(edit.Links(0))
            ' ReconnectedLink gets the old and new input ports, as when a link end is dropped; the
            ' link must now end at other.
            GetType(Braretix.Gpl.Graphics.Edit.GlobalManager).GetMethod("ReconnectedLink", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(manager, {manager.GetInputPort(CType(blocks(1).InputPorts(0), IInputPort)), manager.GetInputPort(CType(other.InputPorts(0), IInputPort))})
            Assert.Same(other, Assert.Single(blocks(0).OutgoingLinks).ToPort.Block)

            ' The first undo returns the link to target; the second restores the deleted block and
            ' must leave the link where it is.
            app.UndoLastCommand()
            Assert.Same(blocks(1), Assert.Single(blocks(0).OutgoingLinks).ToPort.Block)
            app.UndoLastCommand()
            Assert.Contains(deleted, sheet.Shapes)
            Assert.Same(blocks(1), Assert.Single(blocks(0).OutgoingLinks).ToPort.Block)
        End Using
    End Sub

    <Fact>
    Public Sub CopiedBlocksArePastedEveryTime()
        ' The runtime's non-public m_MainForm is set to this window and reset in Finally, so it
        ' does not keep a disposed window.
        Dim runtime As ApplicationRuntimeManager = GplApplicationRuntimeManager.Instance
        Dim mainForm = GetType(ApplicationRuntimeManager).GetField("m_MainForm", BindingFlags.Instance Or BindingFlags.NonPublic)
        Using main As New Forms.Main()
            mainForm.SetValue(runtime, main) ' the program's main window, as its start gives it
            Try
                Dim sheet As DrawingDocument = Nothing
                Dim app = OpenSheet(main, sheet)
                Dim controller = CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)
                app.CopyManager.CopySelectedShapes(controller)
                ' Each pass waits up to 10 seconds for the clipboard, then pastes; each paste adds
                ' two blocks, so after n pastes there are 2 + 2n shapes, for example 8 after the
                ' third.
                For pasted = 1 To 10
                    Dim until = DateTime.Now.AddSeconds(10)
                    ' DoEvents lets the clipboard notification be handled, and Sleep(50) keeps the
                    ' loop from spinning.
                    While Not ClipboardMonitor.IsSomethingCopied AndAlso DateTime.Now < until
                        Application.DoEvents()
                        Threading.Thread.Sleep(50)
                    End While
                    app.CopyManager.PasteShapes(controller)
                    Assert.Equal(2 + 2 * pasted, sheet.Shapes.Count)
                Next
            Finally
                mainForm.SetValue(runtime, Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WorkOfflineClickedOnTheRibbonTakesThePlatformOfflineAndBack()
        Using main As New Forms.Main()
            Dim sheet As DrawingDocument = Nothing
            Dim app = OpenSheet(main, sheet)
            Dim platform = app.DevicePlatform
            Dim popup = app.WorkOfflineManager.WorkOfflinePopupTool
            ' The Home menu's items of the ribbon group's two tools.
            Dim items As New List(Of ToolStripItem)
            ' collect is declared before it is assigned so that the lambda can call itself for
            ' each drop-down's items.
            Dim collect As Action(Of ToolStripItemCollection) = Nothing
            collect = Sub(c)
                          For Each i As ToolStripItem In c
                              items.Add(i)
                              If TypeOf i Is ToolStripDropDownItem Then collect(CType(i, ToolStripDropDownItem).DropDownItems)
                          Next
                      End Sub
            collect(main.MainMenuStrip.Items)
            ' Menu items are matched by their Tag to the popup's tools.
            Dim withTracking = items.First(Function(i) i.Tag Is popup.Tools("WorkOfflineWithTracking"))
            Dim withoutTracking = items.First(Function(i) i.Tag Is popup.Tools("WorkOfflineWithoutTracking"))

            ' Going offline with tracking, then without tracking, keeps the platform offline and
            ' unchecks the tracking tool; clicking without tracking again brings it back online.
            withTracking.PerformClick()
            Assert.True(platform.WorkOffline)
            withoutTracking.PerformClick()
            Assert.True(platform.WorkOffline)
            Assert.False(CType(popup.Tools("WorkOfflineWithTracking"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked)
            withoutTracking.PerformClick()
            Assert.False(platform.WorkOffline)
        End Using
    End Sub

    <Fact>
    Public Sub TheLogIsWrittenIntoTheOutputPane()
        ' The current NLog configuration is kept and put back in Finally, so the replacement does
        ' not outlive the test.
        Dim before = NLog.LogManager.Configuration
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            ' GFX's own NLog configuration, from the configuration file beside the program.
            NLog.LogManager.Configuration = New NLog.Config.XmlLoggingConfiguration(ProgramRun.Beside("RALNEZO.Gpl.UI.exe.config"))
            Try
                ' A message logged under PlatformTraceSource must appear in rtbOutput once events
                ' are pumped.
                NLog.LogManager.GetLogger("PlatformTraceSource").Info("Build succeeded.")
                Application.DoEvents()
                Assert.Contains("Build succeeded.", main.Controls.Find("rtbOutput", True).Single().Text)
            Finally
                NLog.LogManager.Configuration = before
            End Try
        End Using
    End Sub

End Class
