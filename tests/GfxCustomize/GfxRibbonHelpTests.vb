Imports System.Windows.Forms
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) About clicked where its ribbon places it (tab item tools).</summary>
Public Class GfxRibbonHelpTests

    <Fact>
    Public Sub AboutOpensFromTheRibbon()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim opened As New List(Of Form)
            ' The dialog is modal: it is noted and closed from inside its own loop.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                    If dialog Is Nothing Then Return
                    opened.Add(dialog)
                    dialog.Close()
                End Sub
            timer.Start()
            Dim items = main.MainMenuStrip.Items.Cast(Of ToolStripItem)()
            items.Single(Function(i) i.Text = "About").PerformClick()
            timer.Stop()

            Assert.IsType(Of Forms.AboutBox)(opened(0))
        End Using
    End Sub

End Class
