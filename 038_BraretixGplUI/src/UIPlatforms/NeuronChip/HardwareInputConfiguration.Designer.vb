Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HardwareInputConfiguration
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
        Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem3 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem4 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Dim ValueEditorItem5 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.GroupBox1 = New Braretix.Network.Win.ObjectGroupBox()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.veSignalType = New Braretix.Network.Win.Lon.ValueEditor()
        Me.pnlDigitalType = New Braretix.Network.Win.ObjectPanel()
        Me.bfeInputType = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.veOffset = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInputMin = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInputMax = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veMinValue = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veMaxValue = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veThermistorType = New Braretix.Network.Win.Lon.ValueEditor()
        Me.pnlTransTable = New Braretix.Network.Win.ObjectPanel()
        Me.btnTransTable = New System.Windows.Forms.Button()
        Me.bfeReverse = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.veRisingIncrement = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFallingIncrement = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veUseFilter = New Braretix.Network.Win.Lon.BitFieldEditor()
        Me.veSignalInterpretation = New Braretix.Network.Win.Lon.ValueEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel2.SuspendLayout()
        Me.objPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.veSignalType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDigitalType.SuspendLayout()
        CType(Me.bfeInputType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInputMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInputMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMinValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMaxValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veThermistorType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTransTable.SuspendLayout()
        CType(Me.bfeReverse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veRisingIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFallingIncrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veUseFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veSignalInterpretation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(383, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(464, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 399)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(549, 45)
        Me.Panel2.TabIndex = 1
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.GroupBox1)
        Me.objPanel.Controls.Add(Me.veSignalInterpretation)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(549, 399)
        Me.objPanel.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.FlowLayoutPanel1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 37)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8, 3, 3, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(525, 356)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        Me.GroupBox1.ProgrammerVisible = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.veSignalType)
        Me.FlowLayoutPanel1.Controls.Add(Me.pnlDigitalType)
        Me.FlowLayoutPanel1.Controls.Add(Me.veOffset)
        Me.FlowLayoutPanel1.Controls.Add(Me.veInputMin)
        Me.FlowLayoutPanel1.Controls.Add(Me.veInputMax)
        Me.FlowLayoutPanel1.Controls.Add(Me.veMinValue)
        Me.FlowLayoutPanel1.Controls.Add(Me.veMaxValue)
        Me.FlowLayoutPanel1.Controls.Add(Me.veThermistorType)
        Me.FlowLayoutPanel1.Controls.Add(Me.pnlTransTable)
        Me.FlowLayoutPanel1.Controls.Add(Me.bfeReverse)
        Me.FlowLayoutPanel1.Controls.Add(Me.veRisingIncrement)
        Me.FlowLayoutPanel1.Controls.Add(Me.veFallingIncrement)
        Me.FlowLayoutPanel1.Controls.Add(Me.veUseFilter)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(8, 16)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(514, 337)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'veSignalType
        '
        Me.veSignalType.EditorLeft = 110
        Me.veSignalType.EditorSize = New System.Drawing.Size(172, 20)
        Me.veSignalType.FieldName = "Signal type:"
        Me.veSignalType.Location = New System.Drawing.Point(3, 3)
        Me.veSignalType.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veSignalType.Name = "veSignalType"
        Me.veSignalType.ObjectQuery = "SignalType"
        Me.veSignalType.RangeVisible = False
        Me.veSignalType.Size = New System.Drawing.Size(508, 22)
        Me.veSignalType.TabIndex = 0
        Me.veSignalType.UnitsVisible = False
        '
        'pnlDigitalType
        '
        Me.pnlDigitalType.Controls.Add(Me.bfeInputType)
        Me.pnlDigitalType.Location = New System.Drawing.Point(3, 28)
        Me.pnlDigitalType.Name = "pnlDigitalType"
        Me.pnlDigitalType.Size = New System.Drawing.Size(508, 22)
        Me.pnlDigitalType.TabIndex = 1
        '
        'bfeInputType
        '
        Me.bfeInputType.BackColor = System.Drawing.SystemColors.Control
        Me.bfeInputType.Dock = System.Windows.Forms.DockStyle.Left
        Me.bfeInputType.EditorLeft = 3
        Me.bfeInputType.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.CheckBox
        Me.bfeInputType.FieldNameVisible = False
        Me.bfeInputType.LabelOff = "Pulse count input"
        Me.bfeInputType.LabelOn = "Normal digital input"
        Me.bfeInputType.Location = New System.Drawing.Point(0, 0)
        Me.bfeInputType.Name = "bfeInputType"
        Me.bfeInputType.ObjectQuery = "IsPulsed"
        Me.bfeInputType.OffValue = Braretix.Network.Win.Lon.BitFieldEditorOffValue.NonZero
        Me.bfeInputType.Size = New System.Drawing.Size(357, 22)
        Me.bfeInputType.TabIndex = 0
        '
        'veOffset
        '
        Me.veOffset.EditorLeft = 110
        Me.veOffset.EditorSize = New System.Drawing.Size(172, 20)
        Me.veOffset.FieldName = "Offset:"
        Me.veOffset.Location = New System.Drawing.Point(3, 56)
        Me.veOffset.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veOffset.Name = "veOffset"
        Me.veOffset.NumericFormat = "0.##"
        Me.veOffset.ObjectQuery = "Offset"
        Me.veOffset.Size = New System.Drawing.Size(508, 22)
        Me.veOffset.TabIndex = 2
        '
        'veInputMin
        '
        Me.veInputMin.EditorLeft = 110
        Me.veInputMin.EditorSize = New System.Drawing.Size(172, 20)
        Me.veInputMin.FieldName = "Input min:"
        Me.veInputMin.Location = New System.Drawing.Point(3, 81)
        Me.veInputMin.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veInputMin.Name = "veInputMin"
        Me.veInputMin.ObjectQuery = "InputMin"
        Me.veInputMin.Size = New System.Drawing.Size(508, 22)
        Me.veInputMin.TabIndex = 3
        '
        'veInputMax
        '
        Me.veInputMax.EditorLeft = 110
        Me.veInputMax.EditorSize = New System.Drawing.Size(172, 20)
        Me.veInputMax.FieldName = "Input max:"
        Me.veInputMax.Location = New System.Drawing.Point(3, 106)
        Me.veInputMax.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veInputMax.Name = "veInputMax"
        Me.veInputMax.ObjectQuery = "InputMax"
        Me.veInputMax.Size = New System.Drawing.Size(508, 22)
        Me.veInputMax.TabIndex = 4
        '
        'veMinValue
        '
        Me.veMinValue.EditorLeft = 110
        Me.veMinValue.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMinValue.FieldName = "Min value:"
        Me.veMinValue.Location = New System.Drawing.Point(3, 131)
        Me.veMinValue.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veMinValue.Name = "veMinValue"
        Me.veMinValue.NumericFormat = "0.##"
        Me.veMinValue.ObjectQuery = "MinValue"
        Me.veMinValue.Size = New System.Drawing.Size(508, 22)
        Me.veMinValue.TabIndex = 5
        Me.veMinValue.UnitsVisible = False
        '
        'veMaxValue
        '
        Me.veMaxValue.EditorLeft = 110
        Me.veMaxValue.EditorSize = New System.Drawing.Size(172, 20)
        Me.veMaxValue.FieldName = "Max value:"
        Me.veMaxValue.Location = New System.Drawing.Point(3, 156)
        Me.veMaxValue.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veMaxValue.Name = "veMaxValue"
        Me.veMaxValue.NumericFormat = "0.##"
        Me.veMaxValue.ObjectQuery = "MaxValue"
        Me.veMaxValue.Size = New System.Drawing.Size(508, 22)
        Me.veMaxValue.TabIndex = 6
        Me.veMaxValue.UnitsVisible = False
        '
        'veThermistorType
        '
        Me.veThermistorType.CustomEnumEnabled = True
        ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.EnumDisplayName
        ValueEditorItem1.DisplayName = "PT100"
        ValueEditorItem1.NumericValue = 3.0R
        ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.EnumDisplayName
        ValueEditorItem2.DisplayName = "PT1000"
        ValueEditorItem2.NumericValue = 2.0R
        ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.EnumDisplayName
        ValueEditorItem3.DisplayName = "NI1000"
        ValueEditorItem3.NumericValue = 4.0R
        ValueEditorItem4.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.EnumDisplayName
        ValueEditorItem4.DisplayName = "10K Type II"
        ValueEditorItem5.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.EnumDisplayName
        ValueEditorItem5.DisplayName = "10K Type III"
        ValueEditorItem5.NumericValue = 1.0R
        Me.veThermistorType.CustomEnumItems.Add(ValueEditorItem1)
        Me.veThermistorType.CustomEnumItems.Add(ValueEditorItem2)
        Me.veThermistorType.CustomEnumItems.Add(ValueEditorItem3)
        Me.veThermistorType.CustomEnumItems.Add(ValueEditorItem4)
        Me.veThermistorType.CustomEnumItems.Add(ValueEditorItem5)
        Me.veThermistorType.EditorLeft = 110
        Me.veThermistorType.EditorSize = New System.Drawing.Size(172, 20)
        Me.veThermistorType.FieldName = "Thermistor type:"
        Me.veThermistorType.Location = New System.Drawing.Point(3, 181)
        Me.veThermistorType.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veThermistorType.Name = "veThermistorType"
        Me.veThermistorType.ObjectQuery = "ThermistorType"
        Me.veThermistorType.RangeVisible = False
        Me.veThermistorType.Size = New System.Drawing.Size(508, 22)
        Me.veThermistorType.TabIndex = 7
        Me.veThermistorType.UnitsVisible = False
        '
        'pnlTransTable
        '
        Me.pnlTransTable.Controls.Add(Me.btnTransTable)
        Me.pnlTransTable.Location = New System.Drawing.Point(3, 206)
        Me.pnlTransTable.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.pnlTransTable.Name = "pnlTransTable"
        Me.pnlTransTable.Size = New System.Drawing.Size(514, 23)
        Me.pnlTransTable.TabIndex = 8
        '
        'btnTransTable
        '
        Me.btnTransTable.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnTransTable.Location = New System.Drawing.Point(2, 1)
        Me.btnTransTable.Name = "btnTransTable"
        Me.btnTransTable.Size = New System.Drawing.Size(104, 23)
        Me.btnTransTable.TabIndex = 0
        Me.btnTransTable.Text = "Trans Table..."
        Me.btnTransTable.UseVisualStyleBackColor = True
        '
        'bfeReverse
        '
        Me.bfeReverse.EditorLeft = 5
        Me.bfeReverse.FieldName = "Reverse action:"
        Me.bfeReverse.FieldNameVisible = False
        Me.bfeReverse.LabelOff = "Disabled"
        Me.bfeReverse.LabelOn = "Reverse"
        Me.bfeReverse.Location = New System.Drawing.Point(22, 232)
        Me.bfeReverse.Margin = New System.Windows.Forms.Padding(22, 3, 3, 0)
        Me.bfeReverse.Name = "bfeReverse"
        Me.bfeReverse.ObjectQuery = "ReverseAction"
        Me.bfeReverse.Size = New System.Drawing.Size(345, 22)
        Me.bfeReverse.TabIndex = 9
        '
        'veRisingIncrement
        '
        Me.veRisingIncrement.EditorLeft = 110
        Me.veRisingIncrement.EditorSize = New System.Drawing.Size(172, 20)
        Me.veRisingIncrement.FieldName = "Rising increment:"
        Me.veRisingIncrement.Location = New System.Drawing.Point(22, 257)
        Me.veRisingIncrement.Margin = New System.Windows.Forms.Padding(22, 3, 3, 0)
        Me.veRisingIncrement.Name = "veRisingIncrement"
        Me.veRisingIncrement.ObjectQuery = "MinValue"
        Me.veRisingIncrement.Size = New System.Drawing.Size(489, 22)
        Me.veRisingIncrement.TabIndex = 10
        Me.veRisingIncrement.UnitsVisible = False
        '
        'veFallingIncrement
        '
        Me.veFallingIncrement.EditorLeft = 110
        Me.veFallingIncrement.EditorSize = New System.Drawing.Size(172, 20)
        Me.veFallingIncrement.FieldName = "Falling increment:"
        Me.veFallingIncrement.Location = New System.Drawing.Point(22, 282)
        Me.veFallingIncrement.Margin = New System.Windows.Forms.Padding(22, 3, 3, 0)
        Me.veFallingIncrement.Name = "veFallingIncrement"
        Me.veFallingIncrement.ObjectQuery = "MaxValue"
        Me.veFallingIncrement.Size = New System.Drawing.Size(489, 22)
        Me.veFallingIncrement.TabIndex = 11
        Me.veFallingIncrement.UnitsVisible = False
        '
        'veUseFilter
        '
        Me.veUseFilter.EditorLeft = 5
        Me.veUseFilter.FieldNameVisible = False
        Me.veUseFilter.LabelOn = "Use filter"
        Me.veUseFilter.Location = New System.Drawing.Point(3, 307)
        Me.veUseFilter.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.veUseFilter.Name = "veUseFilter"
        Me.veUseFilter.ObjectQuery = "UseFilter"
        Me.veUseFilter.Size = New System.Drawing.Size(345, 22)
        Me.veUseFilter.TabIndex = 13
        '
        'veSignalInterpretation
        '
        Me.veSignalInterpretation.EditorLeft = 118
        Me.veSignalInterpretation.EditorSize = New System.Drawing.Size(172, 20)
        Me.veSignalInterpretation.FieldName = "Signal interpretation:"
        Me.veSignalInterpretation.Location = New System.Drawing.Point(12, 9)
        Me.veSignalInterpretation.Name = "veSignalInterpretation"
        Me.veSignalInterpretation.ObjectQuery = "SignalInterpretation"
        Me.veSignalInterpretation.RangeVisible = False
        Me.veSignalInterpretation.Size = New System.Drawing.Size(305, 22)
        Me.veSignalInterpretation.TabIndex = 0
        Me.veSignalInterpretation.UnitsVisible = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'HardwareInputConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(549, 444)
        Me.Controls.Add(Me.objPanel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "133")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HardwareInputConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Hardware Input Configuration"
        Me.Panel2.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.veSignalType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDigitalType.ResumeLayout(False)
        CType(Me.bfeInputType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInputMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInputMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMinValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMaxValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veThermistorType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTransTable.ResumeLayout(False)
        CType(Me.bfeReverse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veRisingIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFallingIncrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veUseFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veSignalInterpretation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents veSignalInterpretation As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veOffset As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents GroupBox1 As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veMaxValue As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veMinValue As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veThermistorType As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnTransTable As System.Windows.Forms.Button
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents pnlTransTable As Braretix.Network.Win.ObjectPanel
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents veInputMin As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInputMax As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veSignalType As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents pnlDigitalType As Braretix.Network.Win.ObjectPanel
    Friend WithEvents veRisingIncrement As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFallingIncrement As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents bfeReverse As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeInputType As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents veUseFilter As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
