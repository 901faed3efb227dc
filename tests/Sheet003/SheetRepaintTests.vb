Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>A sheet whose blocks lie far apart repainted in GraphEdit, at full size and zoomed out.</summary>
Public Class SheetRepaintTests

    <Fact>
    Public Sub ASheetWithABlockFarOutsideTheWindowRepaintsZoomedOut()
        Dim sheet As New DrawingDocument("Sheet")
        sheet.Shapes.Add(New Absolute() With {.Location = New Point(96, 96)})
        sheet.Shapes.Add(New Absolute() With {.Location = New Point(2600, 1700)})
        Using form As New Form() With {.Size = New Size(800, 600)}, edit As New GraphEdit() With {.Dock = DockStyle.Fill}
            form.Controls.Add(edit)
            form.Show()
            edit.Document = sheet
            Application.DoEvents()
            Dim editor = edit.Controls.OfType(Of Editor)().Single()
            editor.Refresh()
            For Each zoom In {50, 25, 10}
                edit.Zoom = zoom
                Application.DoEvents()
                editor.Refresh()
            Next
        End Using
    End Sub

End Class
