Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PidLoopConfiguration
    Inherits ShortStackResourceConfiguration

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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.PidLoopConfigurator1 = New PidLoopConfigurator()
        Me.SuspendLayout()
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'PidLoopConfigurator1
        '
        Me.PidLoopConfigurator1.Location = New System.Drawing.Point(13, 13)
        Me.PidLoopConfigurator1.Name = "PidLoopConfigurator1"
        Me.PidLoopConfigurator1.Size = New System.Drawing.Size(424, 329)
        Me.PidLoopConfigurator1.TabIndex = 1
        '
        'PidLoopConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 385)
        Me.Controls.Add(Me.PidLoopConfigurator1)
        Me.HelpButton = True
        Me.Name = "PidLoopConfiguration"
        Me.Text = "Pid Loop Configuration"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents PidLoopConfigurator1 As PidLoopConfigurator
End Class
End Namespace
