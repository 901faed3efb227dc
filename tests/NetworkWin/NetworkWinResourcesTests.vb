Imports Braretix.Network.Win.Runtime

''' <summary>The embedded images of part 010 (placeholders) that its trees and editors load by name.</summary>
Public Class NetworkWinResourcesTests

    <Fact>
    Public Sub ImagesLoadFromTheEmbeddedResources()
        Assert.IsType(Of Drawing.Bitmap)(ResourceImageManager.GetResourceImage("Folder"))
        Assert.IsType(Of Drawing.Icon)(ResourceImageManager.GetResourceImage("WarningProvider"))
    End Sub

End Class
