Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Panes.CodeLibrary

''' <summary>GFX's (038) code snippet dialog: its folder tree drops down under the folder box.</summary>
Public Class CodeLibraryFolderTests

    <Fact>
    Public Sub AClickOnTheFolderBoxDropsDownTheLibraryTree()
        Using main As New Forms.Main()
            main.Show()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            Using dialog As New CodeLibraryNodeSelection() With {.Application = app}
                dialog.Show()
                Application.DoEvents()
                Dim folderBox = dialog.Controls.Find("uceLibraryFolder", True).Single()
                Dim libraries = dialog.Controls.Find("clmMain", True).Single()

                GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(folderBox, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                Application.DoEvents()

                Assert.True(libraries.Visible)
                Assert.InRange(libraries.RectangleToScreen(libraries.ClientRectangle).Top - folderBox.RectangleToScreen(folderBox.ClientRectangle).Bottom, 0, 4)
            End Using
        End Using
    End Sub

End Class
