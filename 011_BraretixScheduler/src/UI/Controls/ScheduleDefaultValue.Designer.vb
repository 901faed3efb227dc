Namespace UI.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScheduleDefaultValue
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.GroupBox = New Infragistics.Win.Misc.UltraGroupBox()
        Me.PanelBorderInGroupProperties = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.PanelEnumDefaultValue = New System.Windows.Forms.Panel()
        Me.ComboBoxValue = New System.Windows.Forms.ComboBox()
        Me.LabelEnumDefaultValue = New Infragistics.Win.Misc.UltraLabel()
        Me.PanelValueType = New System.Windows.Forms.Panel()
        Me.ComboBoxType = New System.Windows.Forms.ComboBox()
        Me.LabelValueType = New Infragistics.Win.Misc.UltraLabel()
        CType(Me.GroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox.SuspendLayout()
        Me.PanelBorderInGroupProperties.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelEnumDefaultValue.SuspendLayout()
        Me.PanelValueType.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox
        '
        Me.GroupBox.ContentPadding.Bottom = 3
        Me.GroupBox.ContentPadding.Left = 4
        Me.GroupBox.ContentPadding.Right = 3
        Me.GroupBox.ContentPadding.Top = 6
        Me.GroupBox.Controls.Add(Me.PanelBorderInGroupProperties)
        Me.GroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.Size = New System.Drawing.Size(464, 403)
        Me.GroupBox.TabIndex = 0
        Me.GroupBox.Text = "Schedule Default Value"
        Me.GroupBox.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        '
        'PanelBorderInGroupProperties
        '
        Me.PanelBorderInGroupProperties.Controls.Add(Me.Panel1)
        Me.PanelBorderInGroupProperties.Controls.Add(Me.PanelEnumDefaultValue)
        Me.PanelBorderInGroupProperties.Controls.Add(Me.PanelValueType)
        Me.PanelBorderInGroupProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBorderInGroupProperties.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.PanelBorderInGroupProperties.Location = New System.Drawing.Point(7, 25)
        Me.PanelBorderInGroupProperties.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PanelBorderInGroupProperties.Name = "PanelBorderInGroupProperties"
        Me.PanelBorderInGroupProperties.Size = New System.Drawing.Size(451, 372)
        Me.PanelBorderInGroupProperties.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.UltraLabel1)
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Size = New System.Drawing.Size(241, 30)
        Me.Panel1.TabIndex = 34
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.CheckBox1.Location = New System.Drawing.Point(7, 4)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(54, 22)
        Me.CheckBox1.TabIndex = 3
        Me.CheckBox1.Text = "Null"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'UltraLabel1
        '
        Me.UltraLabel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.UltraLabel1.Location = New System.Drawing.Point(4, 4)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Padding = New System.Drawing.Size(0, 4)
        Me.UltraLabel1.Size = New System.Drawing.Size(3, 22)
        Me.UltraLabel1.TabIndex = 0
        '
        'PanelEnumDefaultValue
        '
        Me.PanelEnumDefaultValue.Controls.Add(Me.ComboBoxValue)
        Me.PanelEnumDefaultValue.Controls.Add(Me.LabelEnumDefaultValue)
        Me.PanelEnumDefaultValue.Location = New System.Drawing.Point(4, 34)
        Me.PanelEnumDefaultValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 4)
        Me.PanelEnumDefaultValue.Name = "PanelEnumDefaultValue"
        Me.PanelEnumDefaultValue.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PanelEnumDefaultValue.Size = New System.Drawing.Size(241, 33)
        Me.PanelEnumDefaultValue.TabIndex = 33
        '
        'ComboBoxValue
        '
        Me.ComboBoxValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxValue.FormattingEnabled = True
        Me.ComboBoxValue.Location = New System.Drawing.Point(80, 4)
        Me.ComboBoxValue.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBoxValue.Name = "ComboBoxValue"
        Me.ComboBoxValue.Size = New System.Drawing.Size(157, 24)
        Me.ComboBoxValue.TabIndex = 1
        '
        'LabelEnumDefaultValue
        '
        Me.LabelEnumDefaultValue.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelEnumDefaultValue.Location = New System.Drawing.Point(4, 4)
        Me.LabelEnumDefaultValue.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
        Me.LabelEnumDefaultValue.Name = "LabelEnumDefaultValue"
        Me.LabelEnumDefaultValue.Padding = New System.Drawing.Size(0, 4)
        Me.LabelEnumDefaultValue.Size = New System.Drawing.Size(76, 25)
        Me.LabelEnumDefaultValue.TabIndex = 0
        Me.LabelEnumDefaultValue.Text = "Value:"
        '
        'PanelValueType
        '
        Me.PanelValueType.Controls.Add(Me.ComboBoxType)
        Me.PanelValueType.Controls.Add(Me.LabelValueType)
        Me.PanelValueType.Location = New System.Drawing.Point(4, 75)
        Me.PanelValueType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PanelValueType.Name = "PanelValueType"
        Me.PanelValueType.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PanelValueType.Size = New System.Drawing.Size(241, 34)
        Me.PanelValueType.TabIndex = 32
        Me.PanelValueType.Visible = False
        '
        'ComboBoxType
        '
        Me.ComboBoxType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxType.FormattingEnabled = True
        Me.ComboBoxType.Location = New System.Drawing.Point(80, 4)
        Me.ComboBoxType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBoxType.Name = "ComboBoxType"
        Me.ComboBoxType.Size = New System.Drawing.Size(157, 24)
        Me.ComboBoxType.TabIndex = 0
        '
        'LabelValueType
        '
        Me.LabelValueType.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelValueType.Location = New System.Drawing.Point(4, 4)
        Me.LabelValueType.Margin = New System.Windows.Forms.Padding(4, 7, 4, 4)
        Me.LabelValueType.Name = "LabelValueType"
        Me.LabelValueType.Padding = New System.Drawing.Size(0, 4)
        Me.LabelValueType.Size = New System.Drawing.Size(76, 26)
        Me.LabelValueType.TabIndex = 0
        Me.LabelValueType.Text = "Type"
        '
        'ScheduleDefaultValue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MinimumSize = New System.Drawing.Size(0, 128)
        Me.Name = "ScheduleDefaultValue"
        Me.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Size = New System.Drawing.Size(472, 411)
        CType(Me.GroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox.ResumeLayout(False)
        Me.PanelBorderInGroupProperties.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelEnumDefaultValue.ResumeLayout(False)
        Me.PanelValueType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelBorderInGroupProperties As FlowLayoutPanel
    Friend WithEvents PanelValueType As Panel
    Friend WithEvents ComboBoxType As ComboBox
    Friend WithEvents PanelEnumDefaultValue As Panel
    Friend WithEvents ComboBoxValue As ComboBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents GroupBox As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents LabelValueType As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LabelEnumDefaultValue As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
End Class
End Namespace
