Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI
Imports Braretix.Shared.Runtime

''' <summary>The skin plug-in (025) loaded by the GFX main window (038) as an application extension restyles the window.</summary>
Public Class SkinExtensionTests

    <Fact>
    Public Sub TheSkinExtensionLoadsAndRunsItsWholePass()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), "RALNEZO.Gpl.Skin.Actions.dll")
            Dim skin = Assert.Single(app.ApplicationExtensionManager.RegisteredExtensions, Function(e) e.GetType().FullName = "Braretix.Gpl.Skin.SkinApplication")
            Try
                Assert.Equal(Drawing.Color.White, CustomizablePropertyManager.GetPropertyValue(GetType(Forms.TrendLogBaseForm), "HeadForeColor"))
            Finally
                skin.Unregister()
            End Try
            Assert.False(CustomizablePropertyManager.Exists(GetType(Forms.TrendLogBaseForm), "HeadForeColor"))
        End Using
    End Sub

End Class
