Namespace UI.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateRangeWithGroupBox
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
        Me.PanelFlowLayoutBackGround = New System.Windows.Forms.FlowLayoutPanel()
        Me.PanelDay = New System.Windows.Forms.Panel()
        Me.ComboBoxDay = New System.Windows.Forms.ComboBox()
        Me.LabelDay = New Infragistics.Win.Misc.UltraLabel()
        Me.PanelMonth = New System.Windows.Forms.Panel()
        Me.ComboBoxMonth = New System.Windows.Forms.ComboBox()
        Me.LabelMonth = New Infragistics.Win.Misc.UltraLabel()
        Me.PanelYear = New System.Windows.Forms.Panel()
        Me.ComboBoxYear = New System.Windows.Forms.ComboBox()
        Me.LabelYear = New Infragistics.Win.Misc.UltraLabel()
        Me.PanelTimePiker = New System.Windows.Forms.Panel()
        Me.LabelTimePicker = New Infragistics.Win.Misc.UltraLabel()
        Me.ButtonTimePicker = New System.Windows.Forms.Button()
        Me.DateTimeEditor = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        CType(Me.GroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox.SuspendLayout()
        Me.PanelFlowLayoutBackGround.SuspendLayout()
        Me.PanelDay.SuspendLayout()
        Me.PanelMonth.SuspendLayout()
        Me.PanelYear.SuspendLayout()
        Me.PanelTimePiker.SuspendLayout()
        CType(Me.DateTimeEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox
        '
        Me.GroupBox.ContentPadding.Bottom = 3
        Me.GroupBox.ContentPadding.Left = 3
        Me.GroupBox.ContentPadding.Right = 3
        Me.GroupBox.ContentPadding.Top = 4
        Me.GroupBox.Controls.Add(Me.PanelFlowLayoutBackGround)
        Me.GroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.Size = New System.Drawing.Size(203, 158)
        Me.GroupBox.TabIndex = 0
        Me.GroupBox.Text = "Start Date Range"
        Me.GroupBox.ViewStyle = CType(3, Infragistics.Win.Misc.GroupBoxViewStyle)
        '
        'PanelFlowLayoutBackGround
        '
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.PanelDay)
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.PanelMonth)
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.PanelYear)
        Me.PanelFlowLayoutBackGround.Controls.Add(Me.PanelTimePiker)
        Me.PanelFlowLayoutBackGround.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFlowLayoutBackGround.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.PanelFlowLayoutBackGround.Location = New System.Drawing.Point(6, 20)
        Me.PanelFlowLayoutBackGround.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelFlowLayoutBackGround.Name = "PanelFlowLayoutBackGround"
        Me.PanelFlowLayoutBackGround.Size = New System.Drawing.Size(191, 132)
        Me.PanelFlowLayoutBackGround.TabIndex = 0
        '
        'PanelDay
        '
        Me.PanelDay.Controls.Add(Me.ComboBoxDay)
        Me.PanelDay.Controls.Add(Me.LabelDay)
        Me.PanelDay.Location = New System.Drawing.Point(3, 3)
        Me.PanelDay.Name = "PanelDay"
        Me.PanelDay.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelDay.Size = New System.Drawing.Size(180, 27)
        Me.PanelDay.TabIndex = 29
        '
        'ComboBoxDay
        '
        Me.ComboBoxDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDay.FormattingEnabled = True
        Me.ComboBoxDay.Location = New System.Drawing.Point(61, 3)
        Me.ComboBoxDay.Name = "ComboBoxDay"
        Me.ComboBoxDay.Size = New System.Drawing.Size(116, 21)
        Me.ComboBoxDay.TabIndex = 13
        '
        'LabelDay
        '
        Me.LabelDay.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelDay.Location = New System.Drawing.Point(3, 3)
        Me.LabelDay.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelDay.Name = "LabelDay"
        Me.LabelDay.Padding = New System.Drawing.Size(0, 4)
        Me.LabelDay.Size = New System.Drawing.Size(58, 21)
        Me.LabelDay.TabIndex = 0
        Me.LabelDay.Text = "Day"
        '
        'PanelMonth
        '
        Me.PanelMonth.Controls.Add(Me.ComboBoxMonth)
        Me.PanelMonth.Controls.Add(Me.LabelMonth)
        Me.PanelMonth.Location = New System.Drawing.Point(3, 36)
        Me.PanelMonth.Name = "PanelMonth"
        Me.PanelMonth.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelMonth.Size = New System.Drawing.Size(177, 27)
        Me.PanelMonth.TabIndex = 30
        '
        'ComboBoxMonth
        '
        Me.ComboBoxMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMonth.FormattingEnabled = True
        Me.ComboBoxMonth.Location = New System.Drawing.Point(61, 3)
        Me.ComboBoxMonth.Name = "ComboBoxMonth"
        Me.ComboBoxMonth.Size = New System.Drawing.Size(113, 21)
        Me.ComboBoxMonth.TabIndex = 14
        '
        'LabelMonth
        '
        Me.LabelMonth.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelMonth.Location = New System.Drawing.Point(3, 3)
        Me.LabelMonth.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelMonth.Name = "LabelMonth"
        Me.LabelMonth.Padding = New System.Drawing.Size(0, 4)
        Me.LabelMonth.Size = New System.Drawing.Size(58, 21)
        Me.LabelMonth.TabIndex = 0
        Me.LabelMonth.Text = "Month"
        '
        'PanelYear
        '
        Me.PanelYear.Controls.Add(Me.ComboBoxYear)
        Me.PanelYear.Controls.Add(Me.LabelYear)
        Me.PanelYear.Location = New System.Drawing.Point(3, 69)
        Me.PanelYear.Name = "PanelYear"
        Me.PanelYear.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelYear.Size = New System.Drawing.Size(179, 27)
        Me.PanelYear.TabIndex = 31
        '
        'ComboBoxYear
        '
        Me.ComboBoxYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxYear.FormattingEnabled = True
        Me.ComboBoxYear.Location = New System.Drawing.Point(61, 3)
        Me.ComboBoxYear.Name = "ComboBoxYear"
        Me.ComboBoxYear.Size = New System.Drawing.Size(115, 21)
        Me.ComboBoxYear.TabIndex = 15
        '
        'LabelYear
        '
        Me.LabelYear.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelYear.Location = New System.Drawing.Point(3, 3)
        Me.LabelYear.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelYear.Name = "LabelYear"
        Me.LabelYear.Padding = New System.Drawing.Size(0, 4)
        Me.LabelYear.Size = New System.Drawing.Size(58, 21)
        Me.LabelYear.TabIndex = 0
        Me.LabelYear.Text = "Year"
        '
        'PanelTimePiker
        '
        Me.PanelTimePiker.Controls.Add(Me.LabelTimePicker)
        Me.PanelTimePiker.Controls.Add(Me.ButtonTimePicker)
        Me.PanelTimePiker.Controls.Add(Me.DateTimeEditor)
        Me.PanelTimePiker.Location = New System.Drawing.Point(3, 102)
        Me.PanelTimePiker.Name = "PanelTimePiker"
        Me.PanelTimePiker.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelTimePiker.Size = New System.Drawing.Size(180, 27)
        Me.PanelTimePiker.TabIndex = 32
        '
        'LabelTimePicker
        '
        Me.LabelTimePicker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTimePicker.Location = New System.Drawing.Point(3, 3)
        Me.LabelTimePicker.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelTimePicker.Name = "LabelTimePicker"
        Me.LabelTimePicker.Padding = New System.Drawing.Size(0, 4)
        Me.LabelTimePicker.Size = New System.Drawing.Size(147, 21)
        Me.LabelTimePicker.TabIndex = 9
        Me.LabelTimePicker.Text = "Select Date ..."
        '
        'ButtonTimePicker
        '
        Me.ButtonTimePicker.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonTimePicker.Location = New System.Drawing.Point(150, 3)
        Me.ButtonTimePicker.Name = "ButtonTimePicker"
        Me.ButtonTimePicker.Size = New System.Drawing.Size(27, 21)
        Me.ButtonTimePicker.TabIndex = 17
        Me.ButtonTimePicker.UseVisualStyleBackColor = True
        '
        'DateTimeEditor
        '
        Me.DateTimeEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DateTimeEditor.ButtonStyle = CType(10, Infragistics.Win.UIElementButtonStyle)
        Me.DateTimeEditor.DateTime = Date.Now
        Me.DateTimeEditor.DisplayStyle = CType(6, Infragistics.Win.EmbeddableElementDisplayStyle)
        Me.DateTimeEditor.FormatString = """N\/A"""
        Me.DateTimeEditor.Location = New System.Drawing.Point(147, 3)
        Me.DateTimeEditor.Name = "DateTimeEditor"
        Me.DateTimeEditor.Size = New System.Drawing.Size(27, 21)
        Me.DateTimeEditor.TabIndex = 16
        Me.DateTimeEditor.Value = Date.Now
        '
        'DateRangeWithGroupBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox)
        Me.Name = "DateRangeWithGroupBox"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.Size = New System.Drawing.Size(209, 164)
        CType(Me.GroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox.ResumeLayout(False)
        Me.PanelFlowLayoutBackGround.ResumeLayout(False)
        Me.PanelDay.ResumeLayout(False)
        Me.PanelMonth.ResumeLayout(False)
        Me.PanelYear.ResumeLayout(False)
        Me.PanelTimePiker.ResumeLayout(False)
        Me.PanelTimePiker.PerformLayout()
        CType(Me.DateTimeEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents PanelFlowLayoutBackGround As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PanelDay As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxDay As System.Windows.Forms.ComboBox
    Friend WithEvents LabelDay As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PanelMonth As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxMonth As System.Windows.Forms.ComboBox
    Friend WithEvents LabelMonth As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PanelYear As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxYear As System.Windows.Forms.ComboBox
    Friend WithEvents LabelYear As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PanelTimePiker As System.Windows.Forms.Panel
    Friend WithEvents DateTimeEditor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents LabelTimePicker As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ButtonTimePicker As System.Windows.Forms.Button

End Class
End Namespace
