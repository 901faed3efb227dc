' Keeps a light and sunblind module input resource in Resource and, when the control loads, calls
' DisplayInterface to show it.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Namespace UIPlatforms.ShortStack
Public Class LightAndSunblindModuleInputConfigurator

    Public Property Resource As ShortStackLightAndSunblindModuleInputResource

    Private Sub LightAndSunblindModuleInputConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DisplayInterface()

    End Sub

    Private Sub DisplayInterface()

    End Sub

End Class
End Namespace
