Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShortStackGenericLonMarkObjectConfiguration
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
        Me.tabHwOutput = New System.Windows.Forms.TabControl()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 386)
        Me.Panel1.Size = New System.Drawing.Size(569, 38)
        Me.Panel1.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(1074, 3)
        Me.btnCancel.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(993, 3)
        Me.btnOK.TabIndex = 0
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabHwOutput
        '
        Me.tabHwOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(548, 368)
        Me.tabHwOutput.TabIndex = 0
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(540, 342)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.AutoScroll = True
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.InheritObject = False
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(534, 336)
        Me.ObjectFlowLayoutPanel1.TabIndex = 3
        '
        'ShortStackLonMarkObjectConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(569, 424)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1112")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "ShortStackLonMarkObjectConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents ObjectFlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
End Class
End Namespace
