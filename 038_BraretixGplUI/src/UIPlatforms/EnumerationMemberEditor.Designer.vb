Namespace UIPlatforms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnumerationMemberEditor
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
        Me.components = New System.ComponentModel.Container()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtEnumMemberName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox2 = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeHighLimit = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeLowLimit = New Braretix.Network.Win.NumericPropertyEditor()
        Me.rbFixedValue = New System.Windows.Forms.RadioButton()
        Me.rbRange = New System.Windows.Forms.RadioButton()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.npeHighLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeLowLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(146, 160)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(67, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(219, 160)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'txtEnumMemberName
        '
        Me.txtEnumMemberName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEnumMemberName.Location = New System.Drawing.Point(53, 12)
        Me.txtEnumMemberName.Name = "txtEnumMemberName"
        Me.txtEnumMemberName.Size = New System.Drawing.Size(233, 20)
        Me.txtEnumMemberName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.npeHighLimit)
        Me.GroupBox2.Controls.Add(Me.npeLowLimit)
        Me.GroupBox2.Controls.Add(Me.rbFixedValue)
        Me.GroupBox2.Controls.Add(Me.rbRange)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 38)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(274, 113)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Value"
        '
        'npeHighLimit
        '
        Me.npeHighLimit.EditingControlWidth = 132
        Me.npeHighLimit.Location = New System.Drawing.Point(13, 72)
        Me.npeHighLimit.Name = "npeHighLimit"
        Me.npeHighLimit.PropertyName = "High limit (<) :"
        Me.npeHighLimit.RangeVisible = False
        Me.npeHighLimit.Size = New System.Drawing.Size(233, 25)
        Me.npeHighLimit.TabIndex = 6
        Me.npeHighLimit.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'npeLowLimit
        '
        Me.npeLowLimit.EditingControlWidth = 132
        Me.npeLowLimit.Location = New System.Drawing.Point(13, 41)
        Me.npeLowLimit.Name = "npeLowLimit"
        Me.npeLowLimit.PropertyName = "Low limit (>=) :"
        Me.npeLowLimit.RangeVisible = False
        Me.npeLowLimit.Size = New System.Drawing.Size(233, 25)
        Me.npeLowLimit.TabIndex = 6
        Me.npeLowLimit.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'rbFixedValue
        '
        Me.rbFixedValue.AutoSize = True
        Me.rbFixedValue.Checked = True
        Me.rbFixedValue.Location = New System.Drawing.Point(19, 19)
        Me.rbFixedValue.Name = "rbFixedValue"
        Me.rbFixedValue.Size = New System.Drawing.Size(80, 17)
        Me.rbFixedValue.TabIndex = 0
        Me.rbFixedValue.TabStop = True
        Me.rbFixedValue.Text = "Fixed Value"
        Me.rbFixedValue.UseVisualStyleBackColor = True
        '
        'rbRange
        '
        Me.rbRange.AutoSize = True
        Me.rbRange.Location = New System.Drawing.Point(127, 19)
        Me.rbRange.Name = "rbRange"
        Me.rbRange.Size = New System.Drawing.Size(57, 17)
        Me.rbRange.TabIndex = 1
        Me.rbRange.Text = "Range"
        Me.rbRange.UseVisualStyleBackColor = True
        '
        'EnumerationMemberEditor
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(306, 195)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtEnumMemberName)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(269, 100)
        Me.Name = "EnumerationMemberEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Enumeration Member"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.npeHighLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeLowLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents rbFixedValue As System.Windows.Forms.RadioButton
    Friend WithEvents rbRange As System.Windows.Forms.RadioButton
    Friend WithEvents txtEnumMemberName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents npeLowLimit As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeHighLimit As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
End Namespace
