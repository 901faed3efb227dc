Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI

''' <summary>GFX (038): a text document's lines over save and reopen, closing the main window.</summary>
Public Class GfxTextExportExitTests

    <Fact>
    Public Sub ATextTypedWithAFinalReturnKeepsItsLinesWhenReopened()
        Using main As New Forms.Main(), box As New RichTextBox() With {.Text = "Line 1" & vbLf & "Line 2" & vbLf}
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim text As New TextDocument("Notes") With {.Text = box.Rtf} ' as the text document's view saved it
            app.ProjectManager.Project.Documents.Add(text)
            app.ProjectManager.ActivateDocument(text)
            Dim view = CType(app.ProjectManager.ActiveDocument.View, Control).Controls.Find("rtbText", True).Single()
            Assert.Equal(box.Text, view.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindowAfterAChangeOfToolsRaisesNoError()
        Dim errors As New List(Of Exception)
        Dim handler As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, handler
        Try
            Using main As New Forms.Main()
                AddHandler main.Shown, Sub()
                                           Dim app = ProjectPrintTests.StartWithNewProject(main)
                                           ' A change of tools while the window closes, as closing the server's connection makes.
                                           AddHandler main.FormClosing, Sub() app.ToolBars.Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool("Closing"))
                                           main.BeginInvoke(New MethodInvoker(Sub() app.Quit(False))) ' File › Exit, not saving the project
                                       End Sub
                Application.Run(main) ' as GFX runs its main window
            End Using
        Finally
            RemoveHandler Application.ThreadException, handler
        End Try
        Assert.Empty(errors)
    End Sub

End Class
