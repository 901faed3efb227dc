Imports System.Resources
Imports System.Windows.Forms

''' <summary>The resources of part 038 (placeholders) that its forms' designers and its code load by name.</summary>
Public Class GplUIResourcesTests

    Private Shared ReadOnly UIAssembly As Reflection.Assembly = GetType(Braretix.Gpl.UI.UIPlatforms.UpgradeResultDisplay).Assembly

    <Fact>
    Public Sub FormResourcesLoadUnderTheDesignersNames()
        Assert.IsType(Of Drawing.Icon)(New ResourceManager("Braretix.Gpl.UI.Forms.Main", UIAssembly).GetObject("$this.Icon"))
        Assert.IsType(Of Drawing.Bitmap)(New ResourceManager("Braretix.Gpl.UI.Forms.Main", UIAssembly).GetObject("Appearance23.Image"))
        ' The network explorer's designer names five images of its list, so its stream holds five.
        Using images As New ImageList()
            images.ImageStream = CType(New ResourceManager("Braretix.Gpl.UI.Utils.NetworkExplorer", UIAssembly).GetObject("m_ImageList.ImageStream"), ImageListStreamer)
            Assert.Equal(5, images.Images.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationImagesAndStringsLoadByName()
        Assert.IsType(Of Drawing.Bitmap)(New ResourceManager("Braretix.Gpl.UI.ApplicationImages", UIAssembly).GetObject("LedGreen"))
        Assert.Equal("Layout", New ResourceManager("Braretix.Gpl.UI.UI_Strings", UIAssembly).GetString("General_CategoryAttribute_Layout"))
    End Sub

End Class
