Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnumConstantConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.tabHwOutput = New System.Windows.Forms.TabControl
        Me.tabShortStackProps = New System.Windows.Forms.TabPage
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 104)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(359, 7)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(278, 7)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabHwOutput
        '
        Me.tabHwOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 86)
        Me.tabHwOutput.TabIndex = 1
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 60)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(410, 54)
        Me.ObjectFlowLayoutPanel1.TabIndex = 0
        '
        'EnumConstantConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 142)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "803")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "EnumConstantConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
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
