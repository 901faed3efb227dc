Imports System.Reflection
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.NLight
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP.NLight

''' <summary>The nLight plug-in (007) registered as GFX (038) loads it: its UI extension joins the IP UI platform (039).</summary>
Public Class NLightApplicationExtensionTests

    Private Shared ReadOnly RegistrationLock As New Object()

    ''' <summary>Registers the plug-in once per test run: a second registration would give the IP platform two nLight extensions.</summary>
    Friend Shared Sub EnsureRegistered()
        SyncLock RegistrationLock
            If Not Platform.GetExtensionsForPlatformType(GetType(IPPlatform)).Contains(GetType(NLightPlatformExtension)) Then
                DirectCast(New NLightApplicationExtension(Nothing), IApplicationExtension).Register()
            End If
        End SyncLock
    End Sub

    <Fact>
    Public Sub RegistrationPutsTheNLightUIExtensionOnTheIPUIPlatform()
        EnsureRegistered()
        Using main As New Forms.Main()
            main.Show()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)

            Using platform As New IPUIPlatform(app)
                Assert.Contains(platform.GetPlatformExtensions(), Function(extension) TypeOf extension Is NLightUIPlatformExtension)
            End Using
        End Using
    End Sub

End Class
