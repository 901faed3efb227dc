Namespace PropertyGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EventControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container()
        Me.ButtonFx = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PictureMode = New System.Windows.Forms.PictureBox()
        Me.JavaScriptEditor1 = New Braretix.Win.JavaScript.Editor.JavaScriptEditor()
        Me.PictureBoxError = New System.Windows.Forms.PictureBox()
        CType(Me.PictureMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonFx
        '
        Me.ButtonFx.BackgroundImage = Global.Braretix.Win.My.Resources.Resources.Equal
        Me.ButtonFx.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonFx.Dock = System.Windows.Forms.DockStyle.Left
        Me.ButtonFx.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonFx.Location = New System.Drawing.Point(3, 1)
        Me.ButtonFx.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ButtonFx.Name = "ButtonFx"
        Me.ButtonFx.Size = New System.Drawing.Size(27, 26)
        Me.ButtonFx.TabIndex = 1
        Me.ButtonFx.TabStop = False
        Me.ButtonFx.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipTitle = "Script Exception"
        '
        'PictureMode
        '
        Me.PictureMode.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureMode.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureMode.Location = New System.Drawing.Point(181, 1)
        Me.PictureMode.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PictureMode.Name = "PictureMode"
        Me.PictureMode.Size = New System.Drawing.Size(27, 26)
        Me.PictureMode.TabIndex = 0
        Me.PictureMode.TabStop = False
        '
        'JavaScriptEditor1
        '
        Me.JavaScriptEditor1.BackColor = System.Drawing.SystemColors.Window
        Me.JavaScriptEditor1.CanSplitHorizontally = True
        Me.JavaScriptEditor1.CanSplitVertically = False
        Me.JavaScriptEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.JavaScriptEditor1.Location = New System.Drawing.Point(30, 1)
        Me.JavaScriptEditor1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.JavaScriptEditor1.MaximumSize = New System.Drawing.Size(0, 217)
        Me.JavaScriptEditor1.MultiLine = False
        Me.JavaScriptEditor1.Name = "JavaScriptEditor1"
        Me.JavaScriptEditor1.ReadOnly = False
        Me.JavaScriptEditor1.ShowScrollBars = System.Windows.Controls.ScrollBarVisibility.Visible
        Me.JavaScriptEditor1.Size = New System.Drawing.Size(151, 26)
        Me.JavaScriptEditor1.TabIndex = 5
        Me.JavaScriptEditor1.TabStop = False
        '
        'PictureBoxError
        '
        Me.PictureBoxError.BackgroundImage = Global.Braretix.Win.My.Resources.Resources.ModeError
        Me.PictureBoxError.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBoxError.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBoxError.Location = New System.Drawing.Point(154, 1)
        Me.PictureBoxError.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBoxError.Name = "PictureBoxError"
        Me.PictureBoxError.Size = New System.Drawing.Size(27, 26)
        Me.PictureBoxError.TabIndex = 6
        Me.PictureBoxError.TabStop = False
        Me.PictureBoxError.Visible = False
        '
        'EventControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.PictureBoxError)
        Me.Controls.Add(Me.JavaScriptEditor1)
        Me.Controls.Add(Me.ButtonFx)
        Me.Controls.Add(Me.PictureMode)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "EventControl"
        Me.Padding = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Size = New System.Drawing.Size(211, 28)
        CType(Me.PictureMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonFx As Button
    Friend WithEvents JavaScriptEditor1 As JavaScript.Editor.JavaScriptEditor
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents PictureMode As PictureBox
    Friend WithEvents PictureBoxError As PictureBox
End Class
End Namespace
