Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PidLoopConfiguration
    Inherits BacnetResourceConfiguration

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.PidLoopConfigurator1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.PidLoopConfigurator
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 353)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(361, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(280, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'PidLoopConfigurator1
        '
        Me.PidLoopConfigurator1.Location = New System.Drawing.Point(9, 9)
        Me.PidLoopConfigurator1.Name = "PidLoopConfigurator1"
        Me.PidLoopConfigurator1.Size = New System.Drawing.Size(427, 338)
        Me.PidLoopConfigurator1.TabIndex = 1
        '
        'PidLoopConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 391)
        Me.Controls.Add(Me.PidLoopConfigurator1)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1226")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "PidLoopConfiguration"
        Me.Text = "Pid Loop Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.PidLoopConfigurator1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents PidLoopConfigurator1 As Braretix.Gpl.UI.UIPlatforms.Bacnet.PidLoopConfigurator
End Class
End Namespace
