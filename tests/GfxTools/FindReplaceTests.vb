' Opens the Replace dialog through its action on a sheet that holds blocks Pump1 and Pump2. It
' checks that Find All and Replace All sit inside the dialog's client area, then replaces Pump
' with Fan. The dialog is not modal here: the test reads it straight after the action and pumps
' messages until it hides itself.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) Replace dialog as Home › Replace opens it, in-process under Xvfb.</summary>
Public Class FindReplaceTests

    <Fact>
    Public Sub ReplaceAllRenamesTheBlocksAndClosesTheDialogWithAllButtonsInside()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
            Dim first As New Shapes.Blocks.Hysteresis() With {.Name = "Pump1"}
            Dim second As New Shapes.Blocks.Hysteresis() With {.Name = "Pump2"}
            sheet.Shapes.Add(first)
            sheet.Shapes.Add(second)
            app.ProjectManager.ActivateDocument(sheet)

            app.Action("Replace").DynamicInvoke()
            Dim dialog = app.SearchWindow
            Application.DoEvents()
            Dim find = Function(name As String) dialog.Controls.Find(name, True).Single()
            For Each button In {find("btnFindAll"), find("btnReplaceAll")}
                ' Each button's area is taken to screen coordinates, then to the dialog's client
                ' coordinates. A button reaching x 420 in a 400-wide client fails with its text in
                ' the message.
                Assert.True(dialog.ClientRectangle.Contains(dialog.RectangleToClient(button.RectangleToScreen(button.ClientRectangle))), button.Text & " lies outside the dialog")
            Next

            find("cboSearchText").Text = "Pump"
            find("cboReplaceText").Text = "Fan"
            CType(find("btnReplaceAll"), Button).PerformClick()
            ' A ten-second limit keeps the loop from hanging when the dialog stays open, and the
            ' Visible assertion then reports it.
            Dim until = Date.Now.AddSeconds(10)
            While dialog.Visible AndAlso Date.Now < until
                Application.DoEvents()
            End While

            ' Replacement is by substring, so "Pump1" becomes "Fan1" and "Pump2" becomes "Fan2".
            Assert.Equal({"Fan1", "Fan2"}, {first.Name, second.Name})
            Assert.False(dialog.Visible)
        End Using
    End Sub

End Class
