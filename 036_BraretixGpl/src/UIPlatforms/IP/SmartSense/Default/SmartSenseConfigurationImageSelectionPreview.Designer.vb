Namespace UIPlatforms.IP.SmartSense.Default

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmartSenseConfigurationImageSelectionPreview
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      CustomImageHolder = Nothing

      Try
        If disposing Then
          m_ResetIcon = Nothing
          If components IsNot Nothing Then
            components.Dispose()
          End If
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
      Dim appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Me.lblImage = New System.Windows.Forms.Label
      Me.btnBrowse = New System.Windows.Forms.Button
      Me.pnlImageConfiguration = New System.Windows.Forms.Panel
      Me.fplImageSelectionPreview = New System.Windows.Forms.FlowLayoutPanel
      Me.pnlImagePreview = New System.Windows.Forms.Panel
      Me.upbLogo = New Infragistics.Win.UltraWinEditors.UltraPictureBox
      Me.OpenImageFileDialog = New System.Windows.Forms.OpenFileDialog
      Me.pnlImageConfiguration.SuspendLayout()
      Me.fplImageSelectionPreview.SuspendLayout()
      Me.pnlImagePreview.SuspendLayout()
      Me.SuspendLayout()
      '
      'lblImage
      '
      Me.lblImage.AutoSize = True
      Me.lblImage.Location = New System.Drawing.Point(3, 7)
      Me.lblImage.Name = "lblImage"
      Me.lblImage.Size = New System.Drawing.Size(39, 13)
      Me.lblImage.TabIndex = 1
      Me.lblImage.Text = "Image:"
      '
      'btnBrowse
      '
      Me.btnBrowse.Location = New System.Drawing.Point(45, 3)
      Me.btnBrowse.Name = "btnBrowse"
      Me.btnBrowse.Size = New System.Drawing.Size(104, 23)
      Me.btnBrowse.TabIndex = 0
      Me.btnBrowse.Text = "Load From File ..."
      Me.btnBrowse.UseVisualStyleBackColor = True
      '
      'pnlImageConfiguration
      '
      Me.pnlImageConfiguration.Controls.Add(Me.lblImage)
      Me.pnlImageConfiguration.Controls.Add(Me.btnBrowse)
      Me.pnlImageConfiguration.Location = New System.Drawing.Point(0, 0)
      Me.pnlImageConfiguration.Margin = New System.Windows.Forms.Padding(0)
      Me.pnlImageConfiguration.Name = "pnlImageConfiguration"
      Me.pnlImageConfiguration.Size = New System.Drawing.Size(275, 30)
      Me.pnlImageConfiguration.TabIndex = 0
      '
      'fplImageSelectionPreview
      '
      Me.fplImageSelectionPreview.Controls.Add(Me.pnlImageConfiguration)
      Me.fplImageSelectionPreview.Controls.Add(Me.pnlImagePreview)
      Me.fplImageSelectionPreview.Location = New System.Drawing.Point(0, 0)
      Me.fplImageSelectionPreview.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
      Me.fplImageSelectionPreview.Name = "fplImageSelectionPreview"
      Me.fplImageSelectionPreview.Size = New System.Drawing.Size(280, 245)
      Me.fplImageSelectionPreview.TabIndex = 135
      '
      'pnlImagePreview
      '
      Me.pnlImagePreview.Controls.Add(Me.upbLogo)
      Me.pnlImagePreview.Location = New System.Drawing.Point(3, 33)
      Me.pnlImagePreview.Name = "pnlImagePreview"
      Me.pnlImagePreview.Size = New System.Drawing.Size(272, 208)
      Me.pnlImagePreview.TabIndex = 1
      '
      'upbLogo
      '
      appearance1.BackColor = System.Drawing.Color.White
      appearance1.BackColor2 = System.Drawing.Color.LightGray
      appearance1.BackHatchStyle = Infragistics.Win.BackHatchStyle.DarkUpwardDiagonal
      appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
      appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
      Me.upbLogo.Appearance = appearance1
      Me.upbLogo.BackColor = System.Drawing.SystemColors.Control
      Me.upbLogo.BorderShadowColor = System.Drawing.Color.Empty
      Me.upbLogo.Location = New System.Drawing.Point(3, 3)
      Me.upbLogo.Name = "upbLogo"
      Me.upbLogo.Size = New System.Drawing.Size(260, 200)
      Me.upbLogo.TabIndex = 0
      '
      'OpenImageFileDialog
      '
      Me.OpenImageFileDialog.Filter = "Image Files (*.gif;*.jpg;*.jpeg;*.bmp;*.png|*.gif;*.jpg;*.jpeg;*.bmp;*.png"
      '
      'SmartSenseConfigurationImageSelectionPreview
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.AutoSize = True
      Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.Controls.Add(Me.fplImageSelectionPreview)
      Me.Name = "SmartSenseConfigurationImageSelectionPreview"
      Me.Size = New System.Drawing.Size(280, 248)
      Me.pnlImageConfiguration.ResumeLayout(False)
      Me.pnlImageConfiguration.PerformLayout()
      Me.fplImageSelectionPreview.ResumeLayout(False)
      Me.pnlImagePreview.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub

  Friend WithEvents lblImage As System.Windows.Forms.Label
  Friend WithEvents btnBrowse As System.Windows.Forms.Button
  Friend WithEvents pnlImageConfiguration As System.Windows.Forms.Panel
  Friend WithEvents fplImageSelectionPreview As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents OpenImageFileDialog As System.Windows.Forms.OpenFileDialog
  Friend WithEvents pnlImagePreview As System.Windows.Forms.Panel
    Friend WithEvents upbLogo As Infragistics.Win.UltraWinEditors.UltraPictureBox
End Class

End Namespace 'Braretix.Gpl.UIPlatforms.IP.SmartSense.Default
