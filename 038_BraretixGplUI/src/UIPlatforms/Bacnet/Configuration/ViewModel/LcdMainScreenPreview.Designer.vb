Namespace UIPlatforms.Bacnet.Configuration.ViewModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LcdMainScreenPreview
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Resource = Nothing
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LcdMainScreenPreview))
    Me.pbMainPage = New System.Windows.Forms.PictureBox()
    Me.flpMainScreenPreview = New System.Windows.Forms.FlowLayoutPanel()
    CType(Me.pbMainPage, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.flpMainScreenPreview.SuspendLayout()
    Me.SuspendLayout()
    '
    'pbMainPage
    '
    Me.pbMainPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.pbMainPage.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pbMainPage.Image = CType(resources.GetObject("pbMainPage.Image"), System.Drawing.Image)
    Me.pbMainPage.Location = New System.Drawing.Point(3, 3)
    Me.pbMainPage.Margin = New System.Windows.Forms.Padding(0)
    Me.pbMainPage.Name = "pbMainPage"
    Me.pbMainPage.Size = New System.Drawing.Size(306, 184)
    Me.pbMainPage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.pbMainPage.TabIndex = 5
    Me.pbMainPage.TabStop = False
    '
    'flpMainScreenPreview
    '
    Me.flpMainScreenPreview.Controls.Add(Me.pbMainPage)
    Me.flpMainScreenPreview.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
    Me.flpMainScreenPreview.Location = New System.Drawing.Point(0, 0)
    Me.flpMainScreenPreview.Name = "flpMainScreenPreview"
    Me.flpMainScreenPreview.Padding = New System.Windows.Forms.Padding(3)
    Me.flpMainScreenPreview.Size = New System.Drawing.Size(311, 189)
    Me.flpMainScreenPreview.TabIndex = 7
    '
    'LcdMainScreenPreview
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoSize = True
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.Controls.Add(Me.flpMainScreenPreview)
    Me.Name = "LcdMainScreenPreview"
    Me.Size = New System.Drawing.Size(314, 192)
    CType(Me.pbMainPage, System.ComponentModel.ISupportInitialize).EndInit()
    Me.flpMainScreenPreview.ResumeLayout(False)
    Me.flpMainScreenPreview.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents pbMainPage As PictureBox

  Friend WithEvents flpMainScreenPreview As FlowLayoutPanel
End Class
End Namespace
