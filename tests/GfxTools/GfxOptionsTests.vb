' Sets the undo levels to 35 through the modal Options dialog, which a timer fills in and
' confirms. It then pushes 40 commands onto a sheet and reads the sheet's private undo stack,
' where exactly 35 entries must remain. The levels are a global setting, so the Finally sets them
' back to 20 for later tests, even when an assertion fails.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) Options dialog, in-process under Xvfb.</summary>
Public Class GfxOptionsTests

    <Fact>
    Public Sub TheUndoLevelsSetInOptionsBoundTheSheetsUndoHistory()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
            Try
                ' The dialog is modal: it is filled in and confirmed from inside its own loop.
                Dim timer As New Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        Dim options = Application.OpenForms.OfType(Of Forms.Options)().FirstOrDefault()
                        If options Is Nothing Then Return
                        timer.Stop()
                        ' 35 must lie within the control's Minimum and Maximum, or setting Value
                        ' throws.
                        CType(options.Controls.Find("nupNumberUndoLevels", True).Single(), NumericUpDown).Value = 35
                        CType(options.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                    End Sub
                timer.Start()
                app.Action("Options").DynamicInvoke()

                ' Forty is more than the bound, so the bound must take effect: 40 commands are
                ' pushed and 35 are kept.
                For index = 1 To 40
                    sheet.AddCommand(New Commands.AddShape(sheet, New Shapes.Blocks.Hysteresis()))
                Next
                ' The private field is read by reflection and cast to a stack of commands. If the
                ' field is renamed, GetField returns Nothing and this line throws.
                Dim undo = CType(GetType(DrawingDocument).GetField("m_UndoStack", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(sheet), Stack(Of Commands.Command))
                Assert.Equal(35, undo.Count)
            Finally
                GeneralSettings.NumberOfUndoLevels = 20
            End Try
        End Using
    End Sub

End Class
