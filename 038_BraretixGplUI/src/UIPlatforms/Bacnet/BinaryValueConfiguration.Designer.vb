Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BinaryValueConfiguration
    Inherits BacnetResourceConfiguration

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
        Dim CustomEnumItem1 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Dim CustomEnumItem2 As Braretix.Network.Win.CustomEnumItem = New Braretix.Network.Win.CustomEnumItem
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.tabBinaryValue = New System.Windows.Forms.TabControl
        Me.tabBacnetProps = New System.Windows.Forms.TabPage
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel
        Me.epeEnumeration = New Braretix.Network.Win.EnumPropertyEditor
        Me.epeDefaultValue = New Braretix.Network.Win.EnumPropertyEditor
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor
        Me.tabpAlarms = New System.Windows.Forms.TabPage
        Me.ObjectPanel1 = New Braretix.Network.Win.ObjectPanel
        Me.BinaryValueAlarmConfigurator1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BinaryValueAlarmConfigurator
        Me.Panel1.SuspendLayout()
        Me.tabBinaryValue.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabpAlarms.SuspendLayout()
        Me.ObjectPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 284)
        Me.Panel1.Size = New System.Drawing.Size(444, 38)
        Me.Panel1.TabIndex = 1
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabBinaryValue
        '
        Me.tabBinaryValue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabBinaryValue.Controls.Add(Me.tabBacnetProps)
        Me.tabBinaryValue.Controls.Add(Me.tabpAlarms)
        Me.tabBinaryValue.Location = New System.Drawing.Point(12, 12)
        Me.tabBinaryValue.Name = "tabBinaryValue"
        Me.tabBinaryValue.SelectedIndex = 0
        Me.tabBinaryValue.Size = New System.Drawing.Size(420, 266)
        Me.tabBinaryValue.TabIndex = 0
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.lnkConfigure)
        Me.tabBacnetProps.Controls.Add(Me.epeEnumeration)
        Me.tabBacnetProps.Controls.Add(Me.epeDefaultValue)
        Me.tabBacnetProps.Controls.Add(Me.peCovMinSendTime)
        Me.tabBacnetProps.Controls.Add(Me.peCovPeriod)
        Me.tabBacnetProps.Controls.Add(Me.peObjectName)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(412, 240)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'lnkConfigure
        '
        Me.lnkConfigure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(345, 48)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(59, 12)
        Me.lnkConfigure.TabIndex = 2
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure..."
        '
        'epeEnumeration
        '
        Me.epeEnumeration.AutoSizeEditingControl = False
        Me.epeEnumeration.EditingControlWidth = 190
        Me.epeEnumeration.Location = New System.Drawing.Point(9, 42)
        Me.epeEnumeration.Name = "epeEnumeration"
        Me.epeEnumeration.ObjectQuery = "EnumID"
        Me.epeEnumeration.PropertyName = "True text / false text:"
        Me.epeEnumeration.Size = New System.Drawing.Size(334, 25)
        Me.epeEnumeration.Sorted = True
        Me.epeEnumeration.TabIndex = 1
        '
        'epeDefaultValue
        '
        CustomEnumItem1.CustomName = "Inactive"
        CustomEnumItem1.NumericValue = 0
        CustomEnumItem2.CustomName = "Active"
        CustomEnumItem2.NumericValue = 1
        Me.epeDefaultValue.CustomEnumItems.Add(CustomEnumItem1)
        Me.epeDefaultValue.CustomEnumItems.Add(CustomEnumItem2)
        Me.epeDefaultValue.Location = New System.Drawing.Point(9, 129)
        Me.epeDefaultValue.Name = "epeDefaultValue"
        Me.epeDefaultValue.ObjectQuery = "DefaultValue"
        Me.epeDefaultValue.PropertyName = "Default value:"
        Me.epeDefaultValue.Size = New System.Drawing.Size(322, 25)
        Me.epeDefaultValue.TabIndex = 5
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 71)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 3
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 99)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 4
        Me.peCovPeriod.UnitsChangeable = False
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(9, 13)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 0
        '
        'tabpAlarms
        '
        Me.tabpAlarms.Controls.Add(Me.ObjectPanel1)
        Me.tabpAlarms.Location = New System.Drawing.Point(4, 22)
        Me.tabpAlarms.Name = "tabpAlarms"
        Me.tabpAlarms.Padding = New System.Windows.Forms.Padding(3)
        Me.tabpAlarms.Size = New System.Drawing.Size(412, 240)
        Me.tabpAlarms.TabIndex = 2
        Me.tabpAlarms.Text = "Alarms"
        Me.tabpAlarms.UseVisualStyleBackColor = True
        '
        'ObjectPanel1
        '
        Me.ObjectPanel1.Controls.Add(Me.BinaryValueAlarmConfigurator1)
        Me.ObjectPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectPanel1.Location = New System.Drawing.Point(3, 3)
        Me.ObjectPanel1.Name = "ObjectPanel1"
        Me.ObjectPanel1.Size = New System.Drawing.Size(406, 234)
        Me.ObjectPanel1.TabIndex = 9
        '
        'BinaryValueAlarmConfigurator1
        '
        Me.BinaryValueAlarmConfigurator1.Application = Nothing
        Me.BinaryValueAlarmConfigurator1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BinaryValueAlarmConfigurator1.Location = New System.Drawing.Point(0, 0)
        Me.BinaryValueAlarmConfigurator1.Name = "BinaryValueAlarmConfigurator1"
        Me.BinaryValueAlarmConfigurator1.Resource = Nothing
        Me.BinaryValueAlarmConfigurator1.Size = New System.Drawing.Size(406, 234)
        Me.BinaryValueAlarmConfigurator1.TabIndex = 0
        '
        'BinaryValueConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(444, 322)
        Me.Controls.Add(Me.tabBinaryValue)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "938")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "BinaryValueConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabBinaryValue, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabBinaryValue.ResumeLayout(False)
        Me.tabBacnetProps.ResumeLayout(False)
        Me.tabBacnetProps.PerformLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabpAlarms.ResumeLayout(False)
        Me.ObjectPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabBinaryValue As System.Windows.Forms.TabControl
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents epeDefaultValue As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents tabpAlarms As System.Windows.Forms.TabPage
    Friend WithEvents ObjectPanel1 As Braretix.Network.Win.ObjectPanel
    Friend WithEvents BinaryValueAlarmConfigurator1 As BinaryValueAlarmConfigurator
    Friend WithEvents lnkConfigure As System.Windows.Forms.LinkLabel
    Friend WithEvents epeEnumeration As Braretix.Network.Win.EnumPropertyEditor
End Class
End Namespace
