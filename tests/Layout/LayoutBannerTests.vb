Imports System.Drawing
Imports System.IO
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

''' <summary>The layout's banner image (004) goes out with the layout's files and comes back from them.</summary>
Public Class LayoutBannerTests

    <Fact>
    Public Sub BannerImageComesBackFromTheLayoutFiles()
        Dim saved As New DefaultLayoutTree()
        Using png As New MemoryStream()
            Using picture As New Bitmap(8, 4)
                picture.Save(png, Imaging.ImageFormat.Png)
            End Using
            saved.Banner.Image = Image.FromStream(New MemoryStream(png.ToArray()))
        End Using

        Dim files = saved.GetFiles()
        Dim opened As New DefaultLayoutTree()
        opened.Banner.Id.Value = saved.Banner.Id.Value
        opened.SetFiles(files)

        Assert.Equal(1, files.Count)
        Assert.Equal(New Size(8, 4), opened.Banner.Image.Size)
    End Sub

End Class
