' Opens the main window, takes its application object from a private field by reflection and runs
' the Customize action, which shows a modal dialog and blocks until that dialog closes. A 100 ms
' timer ticks inside the dialog's message loop and finds the dialog by its title. It records the
' taskbar setting, the categories and the commands listed for Tools, then closes the dialog so the
' action returns and the assertions check what was captured.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) Customize action on its toolbars manager, in-process under Xvfb.</summary>
Public Class GfxCustomizeTests

    <Fact>
    Public Sub CustomizeShowsGfxsCommandsByCategoryOutsideTheTaskbar()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            Dim categories As String() = Nothing
            Dim commands As String() = Nothing
            ' Starts True so the assertion fails if no tick ever reaches the dialog.
            Dim inTaskbar As Boolean = True
            ' The dialog is modal: it is read and closed from inside its own loop.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Customize")
                    If dialog Is Nothing Then Return
                    timer.Stop()
                    inTaskbar = dialog.ShowInTaskbar
                    Dim categoryList = CType(dialog.Controls.Find("lstCategories", True).Single(), ListBox)
                    categories = categoryList.Items.Cast(Of String)().ToArray()
                    ' The commands are read only after this selection, so they are the ones listed
                    ' for Tools.
                    categoryList.SelectedItem = "Tools"
                    commands = CType(dialog.Controls.Find("lstCommands", True).Single(), ListBox).Items.Cast(Of String)().ToArray()
                    dialog.Close()
                End Sub
            timer.Start()
            app.Action("Customize").DynamicInvoke()

            Assert.False(inTaskbar)
            Assert.Contains("Tools", categories)
            Assert.Contains("Customize...", commands)
        End Using
    End Sub

End Class
