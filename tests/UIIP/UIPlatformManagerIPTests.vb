Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI.UIPlatforms

''' <summary>The IP controller's device platform finds its UI platform (039) through 038's UIPlatformManager.</summary>
Public Class UIPlatformManagerIPTests

    <Fact>
    Public Sub IPDevicePlatformGetsTheIPUIPlatform()
        Assert.Equal("Braretix.Gpl.UI.UIPlatforms.IP.IPUIPlatform", UIPlatformManager.GetUIPlatformType(GetType(IPPlatform))?.FullName)
    End Sub

End Class
