
' Dialog for the low and high limits of a SmartVue scene, edited through the embedded
' configurator. Loading saves the limits panel as a restore point, and every close calls Cancel on
' it. OK is refused while an enabled limit group is in error; otherwise it saves the panel and
' refreshes the scene's limits text. Because OK saves before closing, the Cancel on close then
' drops nothing.
Namespace UIPlatforms.ShortStack
Public Class SmartVueLimitsConfiguration

#Region " Form Declarations "

    Private m_Scene As Braretix.Gpl.Model.Configuration.Common.SmartVueScene
    Public Property Scene() As Braretix.Gpl.Model.Configuration.Common.SmartVueScene
        Get
            Return Me.m_Scene
        End Get
        Set(ByVal value As Braretix.Gpl.Model.Configuration.Common.SmartVueScene)
            Me.m_Scene = value
            ' The configurator gets the same scene, so Scene must be set before the form loads.
            Me.SmartVueLimitsConfigurator1.Scene = value
        End Set
    End Property

#End Region

#Region " Form Event Handlers "

    Private Sub SmartVueLimitsConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.SmartVueLimitsConfigurator1.pnlLimits.Save()
    End Sub

    Private Sub SmartVueLimitsConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.SmartVueLimitsConfigurator1.pnlLimits.Cancel()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only an enabled limit is checked, so a disabled limit group in error does not block OK.
        If Me.m_Scene.EnableLowLimit.Value Then
            If Me.SmartVueLimitsConfigurator1.ogbLowLimit.IsInError Then
                Exit Sub
            End If
        End If

        If Me.m_Scene.EnableHighLimit.Value Then
            If Me.SmartVueLimitsConfigurator1.ogbHighLimit.IsInError Then
                Exit Sub
            End If
        End If

        Me.SmartVueLimitsConfigurator1.pnlLimits.Save()

        ' Runs after the save, so the text reflects the limits just stored.
        Me.m_Scene.UpdateTextLimitsValue()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

End Class
End Namespace
