Namespace PropertyGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseExpressionControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.PictureMode = New System.Windows.Forms.PictureBox()
        Me.ButtonFx = New System.Windows.Forms.Button()
        Me.TextValue = New System.Windows.Forms.TextBox()
        Me.PictureBoxError = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.JavaScriptEditor1 = New Braretix.Win.JavaScript.Editor.JavaScriptEditor()
        CType(Me.PictureMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureMode
        '
        Me.PictureMode.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureMode.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureMode.Location = New System.Drawing.Point(120, 1)
        Me.PictureMode.Name = "PictureMode"
        Me.PictureMode.Size = New System.Drawing.Size(20, 49)
        Me.PictureMode.TabIndex = 0
        Me.PictureMode.TabStop = False
        '
        'ButtonFx
        '
        Me.ButtonFx.BackgroundImage = My.Resources.Resources.Equal
        Me.ButtonFx.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonFx.Dock = System.Windows.Forms.DockStyle.Left
        Me.ButtonFx.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonFx.Location = New System.Drawing.Point(2, 1)
        Me.ButtonFx.Name = "ButtonFx"
        Me.ButtonFx.Size = New System.Drawing.Size(20, 49)
        Me.ButtonFx.TabIndex = 1
        Me.ButtonFx.TabStop = False
        Me.ButtonFx.UseVisualStyleBackColor = True
        '
        'TextValue
        '
        Me.TextValue.BackColor = System.Drawing.SystemColors.Window
        Me.TextValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextValue.Location = New System.Drawing.Point(25, 30)
        Me.TextValue.Name = "TextValue"
        Me.TextValue.Size = New System.Drawing.Size(70, 13)
        Me.TextValue.TabIndex = 3
        Me.TextValue.TabStop = False
        '
        'PictureBoxError
        '
        Me.PictureBoxError.BackgroundImage = My.Resources.Resources.ModeError
        Me.PictureBoxError.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBoxError.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBoxError.Location = New System.Drawing.Point(100, 1)
        Me.PictureBoxError.Name = "PictureBoxError"
        Me.PictureBoxError.Size = New System.Drawing.Size(20, 49)
        Me.PictureBoxError.TabIndex = 4
        Me.PictureBoxError.TabStop = False
        Me.PictureBoxError.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipTitle = "Script Exception"
        '
        'JavaScriptEditor1
        '
        Me.JavaScriptEditor1.BackColor = System.Drawing.SystemColors.Window
        Me.JavaScriptEditor1.CanSplitHorizontally = True
        Me.JavaScriptEditor1.CanSplitVertically = False
        Me.JavaScriptEditor1.Location = New System.Drawing.Point(25, 5)
        Me.JavaScriptEditor1.MaximumSize = New System.Drawing.Size(0, 22)
        Me.JavaScriptEditor1.MinimumSize = New System.Drawing.Size(50, 15)
        Me.JavaScriptEditor1.MultiLine = False
        Me.JavaScriptEditor1.Name = "JavaScriptEditor1"
        Me.JavaScriptEditor1.ReadOnly = False
        Me.JavaScriptEditor1.ShowScrollBars = System.Windows.Controls.ScrollBarVisibility.Visible
        Me.JavaScriptEditor1.Size = New System.Drawing.Size(50, 15)
        Me.JavaScriptEditor1.TabIndex = 5
        Me.JavaScriptEditor1.TabStop = False
        '
        'BaseExpressionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.PictureBoxError)
        Me.Controls.Add(Me.ButtonFx)
        Me.Controls.Add(Me.PictureMode)
        Me.Controls.Add(Me.TextValue)
        Me.Controls.Add(Me.JavaScriptEditor1)
        Me.Name = "BaseExpressionControl"
        Me.Padding = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Size = New System.Drawing.Size(142, 51)
        CType(Me.PictureMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureMode As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonFx As System.Windows.Forms.Button
    Friend WithEvents PictureBoxError As System.Windows.Forms.PictureBox
    Friend WithEvents JavaScriptEditor1 As Braretix.Win.JavaScript.Editor.JavaScriptEditor
    Friend WithEvents TextValue As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
