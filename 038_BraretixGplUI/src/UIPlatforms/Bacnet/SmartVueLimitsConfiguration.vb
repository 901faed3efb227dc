' Hosts the limits configurator for one scene in a fixed dialog and forwards the scene to it. The
' limits panel is saved when the form loads and saved again on a valid OK. Cancel is called on the
' panel at every close, including right after the OK path's save.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.Bacnet
''' <summary>
''' Dialog hosting the Bacnet SmartVueLimitsConfigurator for one scene's alarm limits (as 039's
''' IPSmartVueLimitsConfiguration). Scene must be set before the dialog is shown.
''' </summary>
Public Class SmartVueLimitsConfiguration
    Inherits System.Windows.Forms.Form

    Private m_Scene As SmartVueScene
    Friend WithEvents SmartVueLimitsConfigurator1 As New SmartVueLimitsConfigurator()
    Friend WithEvents OK_Button As New System.Windows.Forms.Button()
    Friend WithEvents Cancel_Button As New System.Windows.Forms.Button()

    ''' <summary>
    ''' The OK button gets no DialogResult here. A click only closes the form when OK_Button_Click
    ''' sets the result, so a limit in error keeps the dialog open.
    ''' </summary>
    Public Sub New()
        Me.SuspendLayout()
        Me.SmartVueLimitsConfigurator1.Location = New System.Drawing.Point(3, 2)
        Me.SmartVueLimitsConfigurator1.Size = New System.Drawing.Size(400, 260)
        Me.OK_Button.Text = "OK"
        Me.OK_Button.Location = New System.Drawing.Point(247, 268)
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.Location = New System.Drawing.Point(328, 268)
        ' Cancel closes the dialog directly with DialogResult.Cancel and skips the OK validation
        ' and save.
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(406, 300)
        Me.Controls.Add(Me.SmartVueLimitsConfigurator1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Limits Configuration"
        Me.ResumeLayout(False)
    End Sub

    Public Property Scene() As SmartVueScene
        Get
            Return Me.m_Scene
        End Get
        Set(ByVal value As SmartVueScene)
            ' The field and the configurator take the same scene. OK_Button_Click reads the field,
            ' and the configurator edits its own copy of the reference.
            Me.m_Scene = value
            Me.SmartVueLimitsConfigurator1.Scene = value
        End Set
    End Property

    ''' <summary>
    ''' The panel is saved as soon as the form loads, before the user edits anything.
    ''' </summary>
    Private Sub SmartVueLimitsConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.SmartVueLimitsConfigurator1.pnlLimits.Save()
    End Sub

    ''' <summary>
    ''' FormClosed also fires after OK, so Cancel runs after the save in OK_Button_Click as well.
    ''' </summary>
    Private Sub SmartVueLimitsConfiguration_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me.SmartVueLimitsConfigurator1.pnlLimits.Cancel()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A group box in error only blocks OK while its limit is enabled on the scene. For
        ' example, with the low limit disabled, an invalid low value does not stop the save.
        If Me.m_Scene.EnableLowLimit.Value AndAlso Me.SmartVueLimitsConfigurator1.ogbLowLimit.IsInError Then Exit Sub
        If Me.m_Scene.EnableHighLimit.Value AndAlso Me.SmartVueLimitsConfigurator1.ogbHighLimit.IsInError Then Exit Sub
        Me.SmartVueLimitsConfigurator1.pnlLimits.Save()
        ' The scene's limits text is rebuilt only after the panel has saved, so it reflects the
        ' saved values.
        Me.m_Scene.UpdateTextLimitsValue()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
