' Adds a uniquely named folder to the application's first code library, shows the save-snippet
' dialog non-modally and drives it with simulated mouse input. A press on its folder box drops the
' library tree, a click on the root's expansion indicator must expand it, and a press on the
' folder's text must put the folder's name into the box. The tree is first given the skin's
' settings, since without root lines the indicator comes only from the creation filter. The folder
' is removed again even when an assertion fails.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Panes.CodeLibrary

''' <summary>GFX's (038) save-snippet dialog: an existing folder picked in its dropped-down library tree.</summary>
Public Class CodeLibraryFolderPickTests

    ''' <summary>
    ''' Calls the control's protected mouse handler by reflection, as real input would reach it. A
    ''' move without a button counts 0 clicks and a press or release counts 1. DoEvents then lets
    ''' whatever the handler queued run before the next step.
    ''' </summary>
    Private Shared Sub Mouse(control As Control, name As String, button As MouseButtons, at As Drawing.Point)
        GetType(Control).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, New Object() {New MouseEventArgs(button, If(button = MouseButtons.None, 0, 1), at.X, at.Y, 0)})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub AClickOnTheLibrarysIndicatorExpandsItAndAFolderIsPicked()
        Using main As New Forms.Main()
            main.Show()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            ' ToString("N") gives 32 hex digits without dashes, and the first six, as in
            ' "Pumps3fa9c1", keep the name from clashing with a folder the library already holds.
            Dim name = "Pumps" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim folder As New CodeLibraryFolder(name)
            app.CodeLibraries(0).Nodes.Add(folder)
            Try
                Using dialog As New CodeLibraryNodeSelection() With {.Application = app}
                    dialog.Show()
                    Application.DoEvents()
                    Dim folderBox = dialog.Controls.Find("uceLibraryFolder", True).Single()
                    Dim tree = CType(dialog.Controls.Find("treeView", True).Single(), Infragistics.Win.UltraWinTree.UltraTree)
                    ' As GFX's skin sets its trees: no root lines, its creation filter adding the roots' expansion indicators.
                    tree.FullRowSelect = True
                    tree.ShowLines = False
                    tree.ShowRootLines = False
                    tree.CreationFilter = New Braretix.Gpl.Skin.Actions.UltraTreeRootExpansionIndicatorPatcher()
                    Mouse(folderBox, "OnMouseDown", MouseButtons.Left, New Drawing.Point(5, 5))
                    Dim root = tree.Nodes(0)
                    ' The indicator sits in the first indent, left of the library's image and name.
                    Dim indicator As New Drawing.Point(tree.Indent \ 2, root.Bounds.Top + root.Bounds.Height \ 2)
                    Mouse(tree, "OnMouseMove", MouseButtons.None, indicator)
                    Mouse(tree, "OnMouseDown", MouseButtons.Left, indicator)
                    Mouse(tree, "OnMouseUp", MouseButtons.Left, indicator)
                    Assert.True(root.Expanded)
                    Dim folderNode = root.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Single(Function(n) n.Tag Is folder)
                    ' For node bounds at left 40, top 20 and height 18, the point is (44, 29),
                    ' just inside the node's start.
                    Dim text As New Drawing.Point(folderNode.Bounds.Left + 4, folderNode.Bounds.Top + folderNode.Bounds.Height \ 2)
                    Mouse(tree, "OnMouseMove", MouseButtons.None, text)
                    Mouse(tree, "OnMouseDown", MouseButtons.Left, text)

                    Assert.Equal(name, CType(folderBox, Infragistics.Win.UltraWinEditors.UltraComboEditor).NullText)
                End Using
            Finally
                folder.Remove()
            End Try
        End Using
    End Sub

End Class
