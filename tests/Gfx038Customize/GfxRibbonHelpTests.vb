Imports System.Windows.Forms
Imports Braretix.Gpl.UI

''' <summary>GFX's (038) About and Customize clicked where its ribbon places them (tab item tools, quick customize drop-down).</summary>
Public Class GfxRibbonHelpTests

    <Fact>
    Public Sub AboutAndCustomizeOpenFromTheRibbon()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim opened As New List(Of Form)
            ' The dialogs are modal: each is noted and closed from inside its own loop.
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
            CType(items.Last(), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "More Commands...").PerformClick()
            timer.Stop()

            Assert.IsType(Of Forms.AboutBox)(opened(0))
            Assert.Equal("Customize", opened(1).Text)
        End Using
    End Sub

End Class
