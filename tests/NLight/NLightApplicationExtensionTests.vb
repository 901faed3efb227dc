Imports System.Reflection
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP.NLight

''' <summary>The nLight plug-in (007) registered as GFX (038) loads it: its UI extension joins the IP UI platform (039).</summary>
Public Class NLightApplicationExtensionTests

    <Fact>
    Public Sub RegistrationPutsTheNLightUIExtensionOnTheIPUIPlatform()
        Using main As New Forms.Main()
            main.Show()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            DirectCast(New NLightApplicationExtension(app), IApplicationExtension).Register()

            Using platform As New IPUIPlatform(app)
                Assert.Contains(platform.GetPlatformExtensions(), Function(extension) TypeOf extension Is NLightUIPlatformExtension)
            End Using
        End Using
    End Sub

End Class
