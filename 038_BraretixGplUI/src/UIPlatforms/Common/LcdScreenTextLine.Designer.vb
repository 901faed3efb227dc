Namespace UIPlatforms.Common
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class LcdScreenTextLine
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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LcdScreenTextLine))
            Me.pbDelete = New System.Windows.Forms.PictureBox()
            Me.cbBold = New System.Windows.Forms.CheckBox()
            Me.txtLine = New System.Windows.Forms.TextBox()
            Me.lblLine = New System.Windows.Forms.Label()
            Me.cbColorPicker = New Braretix.Gpl.UI.UIPlatforms.Common.ColorPicker()
            CType(Me.pbDelete, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'pbDelete
            '
            Me.pbDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pbDelete.Image = CType(resources.GetObject("pbDelete.Image"), System.Drawing.Image)
            Me.pbDelete.Location = New System.Drawing.Point(303, 2)
            Me.pbDelete.Name = "pbDelete"
            Me.pbDelete.Size = New System.Drawing.Size(22, 22)
            Me.pbDelete.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.pbDelete.TabIndex = 8
            Me.pbDelete.TabStop = False
            '
            'cbBold
            '
            Me.cbBold.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cbBold.Appearance = System.Windows.Forms.Appearance.Button
            Me.cbBold.AutoSize = True
            Me.cbBold.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cbBold.Location = New System.Drawing.Point(225, 1)
            Me.cbBold.Name = "cbBold"
            Me.cbBold.Size = New System.Drawing.Size(25, 23)
            Me.cbBold.TabIndex = 3
            Me.cbBold.Text = "B"
            Me.cbBold.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.cbBold.UseVisualStyleBackColor = True
            '
            'txtLine
            '
            Me.txtLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtLine.Location = New System.Drawing.Point(51, 3)
            Me.txtLine.Name = "txtLine"
            Me.txtLine.Size = New System.Drawing.Size(168, 20)
            Me.txtLine.TabIndex = 1
            '
            'lblLine
            '
            Me.lblLine.AutoSize = True
            Me.lblLine.Location = New System.Drawing.Point(3, 6)
            Me.lblLine.Name = "lblLine"
            Me.lblLine.Size = New System.Drawing.Size(39, 13)
            Me.lblLine.TabIndex = 0
            Me.lblLine.Text = "Line 1:"
            '
            'cbColorPicker
            '
            Me.cbColorPicker.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cbColorPicker.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cbColorPicker.FormattingEnabled = True
            Me.cbColorPicker.Location = New System.Drawing.Point(255, 2)
            Me.cbColorPicker.Name = "cbColorPicker"
            Me.cbColorPicker.SelectedItem = Nothing
            Me.cbColorPicker.SelectedValue = System.Drawing.Color.Empty
            Me.cbColorPicker.Size = New System.Drawing.Size(44, 21)
            Me.cbColorPicker.TabIndex = 9
            '
            'LcdScreenTextLine
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.cbColorPicker)
            Me.Controls.Add(Me.pbDelete)
            Me.Controls.Add(Me.txtLine)
            Me.Controls.Add(Me.lblLine)
            Me.Controls.Add(Me.cbBold)
            Me.Margin = New System.Windows.Forms.Padding(1)
            Me.Name = "LcdScreenTextLine"
            Me.Size = New System.Drawing.Size(329, 27)
            CType(Me.pbDelete, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents txtLine As System.Windows.Forms.TextBox
        Friend WithEvents lblLine As System.Windows.Forms.Label
        Friend WithEvents cbBold As System.Windows.Forms.CheckBox
        Friend WithEvents pbDelete As PictureBox
        Friend WithEvents cbColorPicker As ColorPicker
    End Class
End Namespace
