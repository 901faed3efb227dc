Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiStateValueConfiguration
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.tabMultiStateValue = New System.Windows.Forms.TabControl()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.epeDefaultValue = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel()
        Me.epeEnumeration = New Braretix.Network.Win.EnumPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tabpAlarms = New System.Windows.Forms.TabPage()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.MultiStateValueAlarmConfigurator1 = New Braretix.Gpl.UI.UIPlatforms.Bacnet.MultiStateValueAlarmConfigurator()
        Me.Panel1.SuspendLayout()
        Me.tabMultiStateValue.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabpAlarms.SuspendLayout()
        Me.objPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 304)
        Me.Panel1.Size = New System.Drawing.Size(459, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(364, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(283, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabMultiStateValue
        '
        Me.tabMultiStateValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabMultiStateValue.Controls.Add(Me.tabBacnetProps)
        Me.tabMultiStateValue.Controls.Add(Me.tabpAlarms)
        Me.tabMultiStateValue.Location = New System.Drawing.Point(12, 12)
        Me.tabMultiStateValue.Name = "tabMultiStateValue"
        Me.tabMultiStateValue.SelectedIndex = 0
        Me.tabMultiStateValue.Size = New System.Drawing.Size(435, 286)
        Me.tabMultiStateValue.TabIndex = 1
        '
        'peObjectName
        '
        Me.peObjectName.EditingControlWidth = 190
        Me.peObjectName.Location = New System.Drawing.Point(9, 13)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(395, 25)
        Me.peObjectName.TabIndex = 0
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.Controls.Add(Me.epeDefaultValue)
        Me.tabBacnetProps.Controls.Add(Me.lnkConfigure)
        Me.tabBacnetProps.Controls.Add(Me.epeEnumeration)
        Me.tabBacnetProps.Controls.Add(Me.peCovMinSendTime)
        Me.tabBacnetProps.Controls.Add(Me.peCovPeriod)
        Me.tabBacnetProps.Controls.Add(Me.peObjectName)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBacnetProps.Size = New System.Drawing.Size(427, 260)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        Me.tabBacnetProps.UseVisualStyleBackColor = True
        '
        'epeDefaultValue
        '
        Me.epeDefaultValue.Location = New System.Drawing.Point(9, 144)
        Me.epeDefaultValue.Name = "epeDefaultValue"
        Me.epeDefaultValue.ObjectQuery = "DefaultValue"
        Me.epeDefaultValue.PropertyName = "Default value:"
        Me.epeDefaultValue.Size = New System.Drawing.Size(395, 25)
        Me.epeDefaultValue.TabIndex = 13
        '
        'lnkConfigure
        '
        Me.lnkConfigure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(345, 52)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(59, 12)
        Me.lnkConfigure.TabIndex = 12
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure..."
        '
        'epeEnumeration
        '
        Me.epeEnumeration.AutoSizeEditingControl = False
        Me.epeEnumeration.EditingControlWidth = 190
        Me.epeEnumeration.Location = New System.Drawing.Point(9, 46)
        Me.epeEnumeration.Name = "epeEnumeration"
        Me.epeEnumeration.ObjectQuery = "EnumID"
        Me.epeEnumeration.PropertyName = "Enumeration:"
        Me.epeEnumeration.Size = New System.Drawing.Size(334, 25)
        Me.epeEnumeration.Sorted = True
        Me.epeEnumeration.TabIndex = 2
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(9, 80)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time:"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(395, 25)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(9, 113)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(395, 25)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'tabpAlarms
        '
        Me.tabpAlarms.Controls.Add(Me.objPanel)
        Me.tabpAlarms.Location = New System.Drawing.Point(4, 22)
        Me.tabpAlarms.Name = "tabpAlarms"
        Me.tabpAlarms.Padding = New System.Windows.Forms.Padding(3)
        Me.tabpAlarms.Size = New System.Drawing.Size(427, 260)
        Me.tabpAlarms.TabIndex = 3
        Me.tabpAlarms.Text = "Alarms"
        Me.tabpAlarms.UseVisualStyleBackColor = True
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.MultiStateValueAlarmConfigurator1)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(3, 3)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(421, 254)
        Me.objPanel.TabIndex = 9
        '
        'MultiStateValueAlarmConfigurator1
        '
        Me.MultiStateValueAlarmConfigurator1.Application = Nothing
        Me.MultiStateValueAlarmConfigurator1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MultiStateValueAlarmConfigurator1.Location = New System.Drawing.Point(0, 0)
        Me.MultiStateValueAlarmConfigurator1.Name = "MultiStateValueAlarmConfigurator1"
        Me.MultiStateValueAlarmConfigurator1.Resource = Nothing
        Me.MultiStateValueAlarmConfigurator1.Size = New System.Drawing.Size(421, 254)
        Me.MultiStateValueAlarmConfigurator1.TabIndex = 0
        '
        'MultiStateValueConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(459, 342)
        Me.Controls.Add(Me.tabMultiStateValue)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "622")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "MultiStateValueConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabMultiStateValue, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabMultiStateValue.ResumeLayout(False)
        Me.tabBacnetProps.ResumeLayout(False)
        Me.tabBacnetProps.PerformLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabpAlarms.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabMultiStateValue As System.Windows.Forms.TabControl
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents epeEnumeration As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents lnkConfigure As System.Windows.Forms.LinkLabel
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents epeDefaultValue As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents tabpAlarms As System.Windows.Forms.TabPage
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents MultiStateValueAlarmConfigurator1 As Braretix.Gpl.UI.UIPlatforms.Bacnet.MultiStateValueAlarmConfigurator
End Class
End Namespace
