Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WirelessInputConfiguration
    Inherits System.Windows.Forms.Form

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
        Me.prgLearningStatus = New System.Windows.Forms.ProgressBar()
        Me.btnStopLearnMode = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'prgLearningStatus
        '
        Me.prgLearningStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgLearningStatus.Location = New System.Drawing.Point(24, 42)
        Me.prgLearningStatus.Name = "prgLearningStatus"
        Me.prgLearningStatus.Size = New System.Drawing.Size(295, 11)
        Me.prgLearningStatus.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prgLearningStatus.TabIndex = 2
        '
        'btnStopLearnMode
        '
        Me.btnStopLearnMode.Location = New System.Drawing.Point(219, 70)
        Me.btnStopLearnMode.Name = "btnStopLearnMode"
        Me.btnStopLearnMode.Size = New System.Drawing.Size(100, 23)
        Me.btnStopLearnMode.TabIndex = 1
        Me.btnStopLearnMode.Text = "Stop Learning"
        Me.btnStopLearnMode.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(239, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Press the ""Learn"" button on your wireless module"
        '
        'WirelessInputConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(341, 115)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStopLearnMode)
        Me.Controls.Add(Me.prgLearningStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WirelessInputConfiguration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Learn Wireless Module ID"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents prgLearningStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStopLearnMode As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
