' Builds model sheets in code, hands each to a GraphEdit docked in a shown form, and checks the
' view objects GraphEdit makes from them. The first test follows one link from model ports to view
' ports, hit-tests the centre of a port and paints the control. It then calls a private
' region-drawing routine by reflection and checks that drawing leaves the block's output regions
' unchanged. The second test collapses a block after it is shown and checks that the view's shape
' order still follows the sheet's order. Application.DoEvents runs after each change, so pending
' window messages are processed before the asserts.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>A programming sheet with two linked blocks shown in GraphEdit.</summary>
Public Class GraphEditTests

    <Fact>
    Public Sub LinkedBlocksOfASheetShowInGraphEdit()
        Dim sheet As New DrawingDocument("Sheet")
        Dim source As New Absolute() With {.Location = New Point(100, 100)}
        Dim target As New Absolute() With {.Location = New Point(400, 160)}
        sheet.Shapes.Add(source)
        sheet.Shapes.Add(target)
        ' CreateLink returns whether the link was made; it joins the first output of one block to
        ' the first input of the other, giving the single link counted below.
        Assert.True(Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(target.InputPorts(0), IInputPort)))

        Using form As New Form() With {.Size = New Size(800, 600)}, edit As New GraphEdit() With {.Dock = DockStyle.Fill}
            form.Controls.Add(edit)
            form.Show()
            ' The document is assigned after the form is shown, and DoEvents then lets the pending
            ' layout and paint run before the view is inspected.
            edit.Document = sheet
            Application.DoEvents()

            Assert.Equal(1, edit.Links.Count)
            Dim link = edit.Links(0)
            Assert.Same(target.InputPorts(0), link.InputPort.LogicPort)
            Assert.Same(source.OutputPorts(0), link.OutputPort.LogicPort)

            Dim bounds = edit.GetPortFromLogicalPort(CType(target.InputPorts(0), IPort)).GetBounds()
            ' Integer division gives the port's centre; for example, X=10 and Width=7 give 13.
            ' GetPortAt returns the model port, hence Assert.Same against target.InputPorts(0).
            Assert.Same(target.InputPorts(0), edit.GetPortAt(New Point(bounds.X + bounds.Width \ 2, bounds.Y + bounds.Height \ 2)))

            Using image As New Bitmap(edit.Width, edit.Height)
                ' Drawing into a bitmap runs the control's paint path once, so the region count
                ' read below is taken after a full draw.
                edit.DrawToBitmap(image, New Rectangle(Point.Empty, image.Size))
            End Using

            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            ' OutputRegionCollection and GlobalManager are non-public, so they are read by
            ' reflection on the base Shape type. edit.Shapes(0) is the source block's view, since
            ' the source was added to the sheet first.
            Dim outputRegions = CType(GetType(Braretix.Gpl.Graphics.Shapes.Shape).GetProperty("OutputRegionCollection", flags).GetValue(edit.Shapes(0)), Braretix.Gpl.Graphics.Edit.Links.Regions.RegionCollection)
            Dim count = outputRegions.Count
            Assert.True(count > 0)
            Dim manager = CType(GetType(Braretix.Gpl.Graphics.Shapes.Shape).GetProperty("GlobalManager", flags).GetValue(edit.Shapes(0)), Braretix.Gpl.Graphics.Edit.GlobalManager)
            ' The regions below the source block's outputs are drawn; the block keeps the regions its links route through.
            Using image As New Bitmap(edit.Width, edit.Height), g = System.Drawing.Graphics.FromImage(image)
                ' The graphics and the shape are the two arguments of DrawBottomOutputRegions; the
                ' image is thrown away, and only the effect on outputRegions matters.
                GetType(Braretix.Gpl.Graphics.Edit.Links.Regions.RegionManager).GetMethod("DrawBottomOutputRegions", flags).Invoke(manager.RegionManager, {g, edit.Shapes(0)})
            End Using
            ' The count taken before this extra draw must still hold, so drawing adds or drops no
            ' regions.
            Assert.Equal(count, outputRegions.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ABlockCollapsedUnderAnotherKeepsItsPlaceInTheDrawingOrder()
        Dim sheet As New DrawingDocument("Sheet")
        Dim variable As New InternalVariable() With {.Location = New Point(96, 96)}
        Dim other As New Absolute() With {.Location = New Point(384, 96)}
        sheet.Shapes.Add(variable)
        sheet.Shapes.Add(other)

        Using form As New Form() With {.Size = New Size(800, 600)}, edit As New GraphEdit() With {.Dock = DockStyle.Fill}
            form.Controls.Add(edit)
            form.Show()
            edit.Document = sheet
            Application.DoEvents()

            ' Collapsing happens after the view exists, so the block's shape is replaced while
            ' shown; DoEvents lets that replacement finish before the checks.
            variable.Collapsed = True
            Application.DoEvents()

            ' The collapsed view takes the block's place, behind the block added after it.
            Assert.Equal(2, edit.Shapes.Count)
            ' Index 0 is the place the variable held before collapsing, because it was added to
            ' the sheet before the other block.
            Assert.Same(variable, edit.Shapes(0).LogicObject)
            Assert.Same(other, edit.Shapes(1).LogicObject)
        End Using
    End Sub

End Class
