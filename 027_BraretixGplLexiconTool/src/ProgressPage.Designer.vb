<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressPage
    Inherits System.Windows.Forms.UserControl

    'Le contrôle UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PanelBrowse = New System.Windows.Forms.Panel()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.LabelProgressbar = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.PanelBase = New System.Windows.Forms.Panel()
        Me.PanelBrowse.SuspendLayout()
        Me.PanelBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'PanelBrowse
        '
        Me.PanelBrowse.Controls.Add(Me.RichTextBox1)
        Me.PanelBrowse.Controls.Add(Me.LabelProgressbar)
        Me.PanelBrowse.Controls.Add(Me.ProgressBar1)
        Me.PanelBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBrowse.Location = New System.Drawing.Point(0, 0)
        Me.PanelBrowse.Name = "PanelBrowse"
        Me.PanelBrowse.Size = New System.Drawing.Size(664, 385)
        Me.PanelBrowse.TabIndex = 0
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.Location = New System.Drawing.Point(23, 96)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(614, 263)
        Me.RichTextBox1.TabIndex = 2
        Me.RichTextBox1.Text = ""
        '
        'LabelProgressbar
        '
        Me.LabelProgressbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelProgressbar.Location = New System.Drawing.Point(20, 30)
        Me.LabelProgressbar.Name = "LabelProgressbar"
        Me.LabelProgressbar.Size = New System.Drawing.Size(614, 13)
        Me.LabelProgressbar.TabIndex = 1
        Me.LabelProgressbar.Text = "Opening Project..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(23, 46)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(614, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'PanelBase
        '
        Me.PanelBase.Controls.Add(Me.PanelBrowse)
        Me.PanelBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBase.Location = New System.Drawing.Point(0, 0)
        Me.PanelBase.Name = "PanelBase"
        Me.PanelBase.Size = New System.Drawing.Size(664, 385)
        Me.PanelBase.TabIndex = 1
        '
        'ProgressPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelBase)
        Me.Name = "ProgressPage"
        Me.Size = New System.Drawing.Size(664, 385)
        Me.PanelBrowse.ResumeLayout(False)
        Me.PanelBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents PanelBrowse As System.Windows.Forms.Panel
    Friend WithEvents PanelBase As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelProgressbar As Label
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
End Class
