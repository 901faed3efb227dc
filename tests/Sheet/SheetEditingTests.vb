' Hosts the graph editor in a shown form, binds a sheet of two linked blocks to it and feeds it
' input. Protected mouse handlers are called by reflection, so a drag can be played without real
' input, and messages are pumped after each event. Non-public state is also read by reflection:
' the page origin maps block coordinates to window points, and the base image shows what was
' painted. The second test compares pixel snapshots from before and after a port value is shown.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>A programming sheet edited in 003's GraphEdit as GFX's drawing form shows it: links routed, a block dragged by the mouse, the selection's image for the clipboard.</summary>
Public Class SheetEditingTests

    Private Shared Sub Mouse(editor As Control, handler As String, x As Integer, y As Integer)
        ' The handlers are non-public on Control, so reflection calls them directly with a single
        ' left-button click at the given point.
        GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(editor, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ABlockDraggedOnTheSheetMovesByTheDragAndItsLinkIsRouted()
        Dim sheet As New DrawingDocument("Sheet")
        Dim source As New Absolute() With {.Location = New Point(96, 96)}
        Dim target As New Absolute() With {.Location = New Point(384, 192)}
        sheet.Shapes.Add(source)
        sheet.Shapes.Add(target)
        ' Links the source's first output to the target's first input; CreateLink must report
        ' success.
        Assert.True(Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(target.InputPorts(0), IInputPort)))

        Using form As New Form() With {.Size = New Size(800, 600)}, edit As New GraphEdit() With {.Dock = DockStyle.Fill}
            form.Controls.Add(edit)
            form.Show()
            edit.Document = sheet
            Application.DoEvents()
            Dim editor = edit.Controls.OfType(Of Editor)().Single()
            ' Forces a paint, which is when the link gets routed.
            editor.Refresh()
            Application.DoEvents()

            ' Painting routes the link between the two blocks.
            Assert.True(edit.Links(0).IntersectWith(New Rectangle(200, 100, 180, 120)))

            ' Pressed inside the target block (its window point is the page point less the window's page origin), dragged by (24, 36).
            Dim window = Point.Round(CType(GetType(GraphEdit).GetProperty("GlobalManager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(edit), Edit.GlobalManager).GetLogicPrintingRegion().Location)
            ' A point 40 right and 10 below the target's top-left corner, in window coordinates.
            Dim press = New Point(target.Location.X + 40 - window.X, target.Location.Y + 10 - window.Y)
            Mouse(editor, "OnMouseDown", press.X, press.Y)
            Mouse(editor, "OnMouseMove", press.X + 12, press.Y + 18)
            Mouse(editor, "OnMouseMove", press.X + 24, press.Y + 36)
            Mouse(editor, "OnMouseUp", press.X + 24, press.Y + 36)
            ' 384 + 24 = 408 and 192 + 36 = 228: the block moved by exactly the drag distance.
            Assert.Equal(New Point(408, 228), target.Location)

            Using image = edit.GetImageFromSelection()
                Assert.NotNull(image)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ADebuggedOutputsValueIsPaintedBesideItsPort()
        Dim sheet As New DrawingDocument("Sheet")
        Dim source As New Absolute() With {.Location = New Point(96, 96)}
        Dim target As New Absolute() With {.Location = New Point(384, 192)}
        sheet.Shapes.Add(source)
        sheet.Shapes.Add(target)
        Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(target.InputPorts(0), IInputPort))

        Using form As New Form() With {.Size = New Size(800, 600)}, edit As New GraphEdit() With {.Dock = DockStyle.Fill}
            form.Controls.Add(edit)
            form.Show()
            edit.Document = sheet
            Application.DoEvents()
            Dim manager = CType(GetType(GraphEdit).GetProperty("GlobalManager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(edit), Braretix.Gpl.Graphics.Edit.GlobalManager)
            ' The image manager's private bitmap array, read to get the painted base image.
            Dim images = CType(GetType(Braretix.Gpl.Graphics.Edit.Images.ImageManager).GetField("m_Images", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(manager.ImageManager), Bitmap())
            ' Redraws first and then copies the base bitmap, so later redraws cannot alter the
            ' snapshot.
            Dim imageOf = Function() As Bitmap
                              manager.ImageManager.Redraw(Nothing, manager, Nothing)
                              Return New Bitmap(images(Braretix.Gpl.Graphics.Edit.Enums.Images.Base))
                          End Function
            Using before = imageOf()
                ' As the debugger reports the running program's value of the source's output.
                edit.ShowValue(CType(source.OutputPorts(0), IOutputPort), 7.75, "7.75")
                Using after = imageOf()
                    Dim changed = 0
                    ' Counts every pixel that differs between the two snapshots.
                    For y = 0 To after.Height - 1
                        For x = 0 To after.Width - 1
                            If after.GetPixel(x, y) <> before.GetPixel(x, y) Then changed += 1
                        Next
                    Next
                    ' More than 20 changed pixels counts as painted text; on failure the message
                    ' shows the count.
                    Assert.True(changed > 20, changed.ToString())
                End Using
            End Using
        End Using
    End Sub

End Class
