Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimerConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackResourceConfiguration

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
        Me.tabTimer = New System.Windows.Forms.TabControl()
        Me.tabConfiguration = New System.Windows.Forms.TabPage()
        Me.peDirection = New Braretix.Network.Win.EnumPropertyEditor()
        Me.peTimeBase = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tabTimer.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 124)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabTimer
        '
        Me.tabTimer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabTimer.Controls.Add(Me.tabConfiguration)
        Me.tabTimer.Location = New System.Drawing.Point(12, 12)
        Me.tabTimer.Name = "tabTimer"
        Me.tabTimer.SelectedIndex = 0
        Me.tabTimer.Size = New System.Drawing.Size(424, 109)
        Me.tabTimer.TabIndex = 1
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.peDirection)
        Me.tabConfiguration.Controls.Add(Me.peTimeBase)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Size = New System.Drawing.Size(416, 83)
        Me.tabConfiguration.TabIndex = 2
        Me.tabConfiguration.Text = "Configuration"
        Me.tabConfiguration.UseVisualStyleBackColor = True
        '
        'peDirection
        '
        Me.peDirection.Location = New System.Drawing.Point(3, 13)
        Me.peDirection.Name = "peDirection"
        Me.peDirection.ObjectQuery = "Direction"
        Me.peDirection.PropertyName = "Timer direction:"
        Me.peDirection.Size = New System.Drawing.Size(388, 25)
        Me.peDirection.TabIndex = 0
        '
        'peTimeBase
        '
        Me.peTimeBase.Location = New System.Drawing.Point(3, 44)
        Me.peTimeBase.Name = "peTimeBase"
        Me.peTimeBase.ObjectQuery = "TimeBase"
        Me.peTimeBase.PropertyName = "Time base:"
        Me.peTimeBase.Size = New System.Drawing.Size(374, 21)
        Me.peTimeBase.TabIndex = 1
        '
        'TimerConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 162)
        Me.Controls.Add(Me.tabTimer)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "616")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "TimerConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Timer Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabTimer, 0)
        Me.tabTimer.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabTimer As System.Windows.Forms.TabControl
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents peDirection As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents peTimeBase As Braretix.Network.Win.EnumPropertyEditor
End Class
End Namespace
