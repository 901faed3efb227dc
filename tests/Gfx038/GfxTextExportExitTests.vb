Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI

''' <summary>GFX (038): a text document's lines over save and reopen, closing the main window, a custom block's exported inputs.</summary>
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

    <Fact>
    Public Sub EachExportedInputOfACustomBlockIsDrawnInItsOwnPlace()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim add As Add = Nothing, multiply As Multiply = Nothing
            Dim controller = GfxCustomBlockTests.OpenCustomBlockOfAddAndMultiply(main, add, multiply)
            controller.CreateExportedInput(CType(add.InputPorts(0), IInputPort))
            controller.CreateExportedInput(CType(add.InputPorts(1), IInputPort))
            Application.DoEvents()
            Dim view = CType(CType(controller.View, Control).Controls.Find("editor", True).Single(), Braretix.Gpl.Graphics.GraphEdit)
            Dim drawn = view.Shapes.OfType(Of Braretix.Gpl.Graphics.Shapes.Blocks.SinglePort)().Select(Function(s) s.GetBounds()).ToArray()
            Assert.Equal(2, drawn.Length)
            Assert.False(drawn(0).IntersectsWith(drawn(1)))
        End Using
    End Sub

End Class
