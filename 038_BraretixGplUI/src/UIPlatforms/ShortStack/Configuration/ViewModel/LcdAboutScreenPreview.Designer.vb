' ShortStack copy of the BACnet about-screen preview (same controls, no .resx: the page image is set on load).
Namespace UIPlatforms.ShortStack.Configuration.ViewModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LcdAboutScreenPreview
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Me.Resource = Nothing

      Try
        If disposing Then
          Me.m_ResetIcon = Nothing
          If (Not (components) Is Nothing) Then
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
    Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Me.lblPixels = New System.Windows.Forms.Label()
    Me.lblPadding = New System.Windows.Forms.Label()
    Me.nudImagePadding = New System.Windows.Forms.NumericUpDown()
    Me.lblImage = New System.Windows.Forms.Label()
    Me.btnBrowse = New System.Windows.Forms.Button()
    Me.pnlImageConfiguration = New System.Windows.Forms.Panel()
    Me.fplAboutScreenPreview = New System.Windows.Forms.FlowLayoutPanel()
    Me.pnlPreviewAboutPage = New System.Windows.Forms.Panel()
    Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
    Me.upbLogo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.pbAboutPage = New System.Windows.Forms.PictureBox()
    Me.OpenImageFileDialog = New System.Windows.Forms.OpenFileDialog()
    CType(Me.nudImagePadding, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.pnlImageConfiguration.SuspendLayout()
    Me.fplAboutScreenPreview.SuspendLayout()
    Me.pnlPreviewAboutPage.SuspendLayout()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainer1.Panel1.SuspendLayout()
    Me.SplitContainer1.SuspendLayout()
    CType(Me.pbAboutPage, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'lblPixels
    '
    Me.lblPixels.AutoSize = True
    Me.lblPixels.Location = New System.Drawing.Point(274, 26)
    Me.lblPixels.Name = "lblPixels"
    Me.lblPixels.Size = New System.Drawing.Size(33, 13)
    Me.lblPixels.TabIndex = 131
    Me.lblPixels.Text = "pixels"
    '
    'lblPadding
    '
    Me.lblPadding.AutoSize = True
    Me.lblPadding.Location = New System.Drawing.Point(136, 28)
    Me.lblPadding.Name = "lblPadding"
    Me.lblPadding.Size = New System.Drawing.Size(49, 13)
    Me.lblPadding.TabIndex = 129
    Me.lblPadding.Text = "Padding:"
    '
    'nudImagePadding
    '
    Me.nudImagePadding.Location = New System.Drawing.Point(191, 24)
    Me.nudImagePadding.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
    Me.nudImagePadding.Name = "nudImagePadding"
    Me.nudImagePadding.Size = New System.Drawing.Size(77, 20)
    Me.nudImagePadding.TabIndex = 130
    '
    'lblImage
    '
    Me.lblImage.AutoSize = True
    Me.lblImage.Location = New System.Drawing.Point(3, 7)
    Me.lblImage.Name = "lblImage"
    Me.lblImage.Size = New System.Drawing.Size(36, 13)
    Me.lblImage.TabIndex = 132
    Me.lblImage.Text = "Image"
    '
    'btnBrowse
    '
    Me.btnBrowse.Location = New System.Drawing.Point(5, 23)
    Me.btnBrowse.Name = "btnBrowse"
    Me.btnBrowse.Size = New System.Drawing.Size(104, 23)
    Me.btnBrowse.TabIndex = 128
    Me.btnBrowse.Text = "Load From File ..."
    Me.btnBrowse.UseVisualStyleBackColor = True
    '
    'pnlImageConfiguration
    '
    Me.pnlImageConfiguration.Controls.Add(Me.lblImage)
    Me.pnlImageConfiguration.Controls.Add(Me.lblPixels)
    Me.pnlImageConfiguration.Controls.Add(Me.btnBrowse)
    Me.pnlImageConfiguration.Controls.Add(Me.lblPadding)
    Me.pnlImageConfiguration.Controls.Add(Me.nudImagePadding)
    Me.pnlImageConfiguration.Location = New System.Drawing.Point(0, 0)
    Me.pnlImageConfiguration.Margin = New System.Windows.Forms.Padding(0)
    Me.pnlImageConfiguration.Name = "pnlImageConfiguration"
    Me.pnlImageConfiguration.Size = New System.Drawing.Size(314, 51)
    Me.pnlImageConfiguration.TabIndex = 133
    '
    'fplAboutScreenPreview
    '
    Me.fplAboutScreenPreview.Controls.Add(Me.pnlImageConfiguration)
    Me.fplAboutScreenPreview.Controls.Add(Me.pnlPreviewAboutPage)
    Me.fplAboutScreenPreview.Location = New System.Drawing.Point(0, 0)
    Me.fplAboutScreenPreview.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
    Me.fplAboutScreenPreview.Name = "fplAboutScreenPreview"
    Me.fplAboutScreenPreview.Size = New System.Drawing.Size(316, 260)
    Me.fplAboutScreenPreview.TabIndex = 135
    '
    'pnlPreviewAboutPage
    '
    Me.pnlPreviewAboutPage.Controls.Add(Me.SplitContainer1)
    Me.pnlPreviewAboutPage.Controls.Add(Me.Label2)
    Me.pnlPreviewAboutPage.Controls.Add(Me.pbAboutPage)
    Me.pnlPreviewAboutPage.Location = New System.Drawing.Point(3, 54)
    Me.pnlPreviewAboutPage.Name = "pnlPreviewAboutPage"
    Me.pnlPreviewAboutPage.Size = New System.Drawing.Size(314, 204)
    Me.pnlPreviewAboutPage.TabIndex = 134
    '
    'SplitContainer1
    '
    Me.SplitContainer1.BackColor = System.Drawing.Color.White
    Me.SplitContainer1.IsSplitterFixed = True
    Me.SplitContainer1.Location = New System.Drawing.Point(4, 48)
    Me.SplitContainer1.Name = "SplitContainer1"
    '
    'SplitContainer1.Panel1
    '
    Me.SplitContainer1.Panel1.Controls.Add(Me.upbLogo)
    Me.SplitContainer1.Size = New System.Drawing.Size(303, 135)
    Me.SplitContainer1.SplitterDistance = 150
    Me.SplitContainer1.SplitterWidth = 1
    Me.SplitContainer1.TabIndex = 15
    '
    'upbLogo
    '
    Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
    Appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
    Me.upbLogo.Appearance = Appearance1
    Me.upbLogo.BorderShadowColor = System.Drawing.Color.Empty
    Me.upbLogo.Dock = System.Windows.Forms.DockStyle.Fill
    Me.upbLogo.Location = New System.Drawing.Point(0, 0)
    Me.upbLogo.Name = "upbLogo"
    Me.upbLogo.Size = New System.Drawing.Size(150, 135)
    Me.upbLogo.TabIndex = 3
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(0, 0)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(82, 13)
    Me.Label2.TabIndex = 9
    Me.Label2.Text = "Screen Preview"
    '
    'pbAboutPage
    '
    Me.pbAboutPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.pbAboutPage.InitialImage = Nothing
    Me.pbAboutPage.Location = New System.Drawing.Point(2, 16)
    Me.pbAboutPage.Name = "pbAboutPage"
    Me.pbAboutPage.Size = New System.Drawing.Size(306, 184)
    Me.pbAboutPage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.pbAboutPage.TabIndex = 5
    Me.pbAboutPage.TabStop = False
    '
    'OpenImageFileDialog
    '
    Me.OpenImageFileDialog.Filter = "Image Files (*.gif;*.jpg;*.jpeg;*.bmp;*.png|*.gif;*.jpg;*.jpeg;*.bmp;*.png"
    '
    'LcdAboutScreenPreview
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoSize = True
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.Controls.Add(Me.fplAboutScreenPreview)
    Me.Name = "LcdAboutScreenPreview"
    Me.Size = New System.Drawing.Size(316, 263)
    CType(Me.nudImagePadding, System.ComponentModel.ISupportInitialize).EndInit()
    Me.pnlImageConfiguration.ResumeLayout(False)
    Me.pnlImageConfiguration.PerformLayout()
    Me.fplAboutScreenPreview.ResumeLayout(False)
    Me.pnlPreviewAboutPage.ResumeLayout(False)
    Me.pnlPreviewAboutPage.PerformLayout()
    Me.SplitContainer1.Panel1.ResumeLayout(False)
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainer1.ResumeLayout(False)
    CType(Me.pbAboutPage, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents lblPixels As System.Windows.Forms.Label
  Friend WithEvents lblPadding As System.Windows.Forms.Label
  Friend WithEvents nudImagePadding As System.Windows.Forms.NumericUpDown
  Friend WithEvents lblImage As System.Windows.Forms.Label
  Friend WithEvents btnBrowse As System.Windows.Forms.Button
  Friend WithEvents pnlImageConfiguration As System.Windows.Forms.Panel
  Friend WithEvents fplAboutScreenPreview As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents OpenImageFileDialog As System.Windows.Forms.OpenFileDialog
  Friend WithEvents pnlPreviewAboutPage As System.Windows.Forms.Panel
  Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
  Friend WithEvents upbLogo As Infragistics.Win.UltraWinEditors.UltraPictureBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents pbAboutPage As System.Windows.Forms.PictureBox

End Class
End Namespace
