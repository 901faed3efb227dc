' Saves a project holding a layout document with an 8x4 banner to an XmlZip stream, opens it
' again, and checks the name, explorer bar and banner size. A second test raises a mouse-up on a
' group header's label and checks the handler gets the negative Y.
Imports System.IO
Imports Braretix.Gpl.Layout.Default.Documents
Imports Braretix.Gpl.Model

''' <summary>A configuration-assistant sheet (004) kept in a project that is saved and opened again, with its banner image; the header of its property groups.</summary>
Public Class LayoutDocumentTests

    <Fact>
    Public Sub SavedProjectOpensWithItsLayoutDocument()
        Dim project As New Project()
        Dim document As New DefaultLayoutDocument("New Configuration Assistant Sheet")
        Using png As New MemoryStream()
            Using picture As New Drawing.Bitmap(8, 4)
                picture.Save(png, Drawing.Imaging.ImageFormat.Png)
            End Using
            ' Image.FromStream needs its stream kept open for the image's lifetime. The image is
            ' therefore loaded from its own copy of the bytes, which is not disposed when png is.
            document.LayoutTree.Banner.Image = Drawing.Image.FromStream(New MemoryStream(png.ToArray()))
        End Using
        project.Documents.Add(document)

        Using stream As New MemoryStream()
            ProjectStreamManager.Instance.SaveProject(stream, project, Compatibility.SerializationFormat.XmlZip, False)
            ' The save leaves the stream at its end, so it is rewound before opening.
            stream.Position = 0
            Dim opened As Project = ProjectStreamManager.Instance.OpenProject(stream)

            Dim sheet = Assert.IsType(Of DefaultLayoutDocument)(Assert.Single(opened.Documents))
            Assert.Equal("New Configuration Assistant Sheet", sheet.Name)
            Assert.NotNull(sheet.LayoutTree.ExplorerBar)
            Assert.Equal(New Drawing.Size(8, 4), sheet.LayoutTree.Banner.Image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub AGroupHeaderReleasedAboveItsLabelGivesTheNegativeY()
        Using header = New Braretix.Gpl.Layout.Default.Views.Template.UIGeneration.DefaultLayoutLabelUIStyler().StyleGroup(Nothing, New Windows.Forms.Panel(), New Braretix.Shared.Properties.PropertyGroup("Settings"))
            Dim panel = Assert.IsType(Of Braretix.Gpl.Layout.Default.Views.Template.UIGeneration.DefaultLayoutGroupHeaderPanel)(header)
            Dim y As Integer = 0
            ' y starts at 0, so the -5 check fails if the event is never raised.
            AddHandler panel.LabelMouseUp, Sub(sender, e) y = e.Y

            ' The mouse, captured by the label, is released 5 pixels above it.
            Dim label = panel.Controls.OfType(Of Windows.Forms.Label)().Single()
            ' OnMouseUp is Protected on Control and is invoked by reflection. The arguments are
            ' the left button, one click, x 10, y -5 and wheel delta 0.
            GetType(Windows.Forms.Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(label, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 10, -5, 0)})
            Assert.Equal(-5, y)
        End Using
    End Sub

End Class
