Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManualTimeSyncConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ObjectGroupBox1 = New Braretix.Network.Win.ObjectGroupBox()
        Me.bpeTimeZone = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rcRecipient = New Braretix.Gpl.UI.UIPlatforms.Bacnet.RecipientConfigurator()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ObjectGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(8, 208)
        Me.Panel1.Size = New System.Drawing.Size(386, 33)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(308, 7)
        Me.btnCancel.TabIndex = 36
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(227, 7)
        Me.btnOK.TabIndex = 35
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ObjectGroupBox1)
        Me.Panel2.Controls.Add(Me.rcRecipient)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(386, 233)
        Me.Panel2.TabIndex = 0
        '
        'ObjectGroupBox1
        '
        Me.ObjectGroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectGroupBox1.Controls.Add(Me.Label1)
        Me.ObjectGroupBox1.Controls.Add(Me.bpeTimeZone)
        Me.ObjectGroupBox1.Location = New System.Drawing.Point(3, 6)
        Me.ObjectGroupBox1.Name = "ObjectGroupBox1"
        Me.ObjectGroupBox1.Size = New System.Drawing.Size(380, 46)
        Me.ObjectGroupBox1.TabIndex = 0
        Me.ObjectGroupBox1.TabStop = False
        Me.ObjectGroupBox1.Text = "Recipient Time Zone"
        '
        'bpeTimeZone
        '
        Me.bpeTimeZone.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeTimeZone.Location = New System.Drawing.Point(126, 15)
        Me.bpeTimeZone.Name = "bpeTimeZone"
        Me.bpeTimeZone.ObjectQuery = "UtcTimeSync"
        Me.bpeTimeZone.OffText = "Local"
        Me.bpeTimeZone.OnText = "UTC"
        Me.bpeTimeZone.PropertyNameVisible = False
        Me.bpeTimeZone.Size = New System.Drawing.Size(177, 23)
        Me.bpeTimeZone.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Time Zone:"
        '
        'rcRecipient
        '
        Me.rcRecipient.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rcRecipient.Location = New System.Drawing.Point(3, 58)
        Me.rcRecipient.MinimumSize = New System.Drawing.Size(375, 135)
        Me.rcRecipient.Name = "rcRecipient"
        Me.rcRecipient.Size = New System.Drawing.Size(380, 139)
        Me.rcRecipient.TabIndex = 1
        '
        'ManualTimeSyncConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 249)
        Me.Controls.Add(Me.Panel2)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "ManualTimeSyncConfiguration"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.Text = "Manual Time Sync Configuration"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ObjectGroupBox1.ResumeLayout(False)
        Me.ObjectGroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rcRecipient As Braretix.Gpl.UI.UIPlatforms.Bacnet.RecipientConfigurator
    Friend WithEvents ObjectGroupBox1 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents bpeTimeZone As Braretix.Network.Win.BooleanPropertyEditor
End Class
End Namespace
