Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LightAndSunblindModuleInputConfigurator
    Inherits System.Windows.Forms.UserControl

    'UserControl réécrit la méthode Dispose pour nettoyer la liste des composants.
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
        Me.tcModule = New System.Windows.Forms.TabControl()
        Me.tabModuleInput = New System.Windows.Forms.TabPage()
        Me.gbModuleInput = New System.Windows.Forms.GroupBox()
        Me.oflpModuleInput = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.opInputEnumeration = New Braretix.Network.Win.ObjectPanel()
        Me.peEnumeration = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lnkConfigure = New System.Windows.Forms.LinkLabel()
        Me.peDefaultState = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tabBacnetProps = New System.Windows.Forms.TabPage()
        Me.gbModuleInputProps = New System.Windows.Forms.GroupBox()
        Me.ObjectFlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.peObjectName = New Braretix.Network.Win.TextPropertyEditor()
        Me.peCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.peCovPeriod = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tcModule.SuspendLayout()
        Me.tabModuleInput.SuspendLayout()
        Me.gbModuleInput.SuspendLayout()
        Me.oflpModuleInput.SuspendLayout()
        Me.opInputEnumeration.SuspendLayout()
        Me.tabBacnetProps.SuspendLayout()
        Me.gbModuleInputProps.SuspendLayout()
        Me.ObjectFlowLayoutPanel1.SuspendLayout()
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcModule
        '
        Me.tcModule.Controls.Add(Me.tabModuleInput)
        Me.tcModule.Controls.Add(Me.tabBacnetProps)
        Me.tcModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcModule.Location = New System.Drawing.Point(0, 0)
        Me.tcModule.Name = "tcModule"
        Me.tcModule.SelectedIndex = 0
        Me.tcModule.Size = New System.Drawing.Size(420, 378)
        Me.tcModule.TabIndex = 3
        '
        'tabModuleInput
        '
        Me.tabModuleInput.AutoScroll = True
        Me.tabModuleInput.BackColor = System.Drawing.Color.White
        Me.tabModuleInput.Controls.Add(Me.gbModuleInput)
        Me.tabModuleInput.Controls.Add(Me.peDefaultState)
        Me.tabModuleInput.Location = New System.Drawing.Point(4, 22)
        Me.tabModuleInput.Name = "tabModuleInput"
        Me.tabModuleInput.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabModuleInput.Size = New System.Drawing.Size(412, 352)
        Me.tabModuleInput.TabIndex = 0
        Me.tabModuleInput.Text = "Light Sunblind Input"
        '
        'gbModuleInput
        '
        Me.gbModuleInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbModuleInput.AutoSize = True
        Me.gbModuleInput.Controls.Add(Me.oflpModuleInput)
        Me.gbModuleInput.Location = New System.Drawing.Point(6, 9)
        Me.gbModuleInput.Name = "gbModuleInput"
        Me.gbModuleInput.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbModuleInput.Size = New System.Drawing.Size(399, 63)
        Me.gbModuleInput.TabIndex = 8
        Me.gbModuleInput.TabStop = False
        Me.gbModuleInput.Text = "Light Sunblind Input"
        '
        'oflpModuleInput
        '
        Me.oflpModuleInput.AutoSize = True
        Me.oflpModuleInput.Controls.Add(Me.opInputEnumeration)
        Me.oflpModuleInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.oflpModuleInput.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.oflpModuleInput.Location = New System.Drawing.Point(3, 16)
        Me.oflpModuleInput.Name = "oflpModuleInput"
        Me.oflpModuleInput.Padding = New System.Windows.Forms.Padding(3)
        Me.oflpModuleInput.Size = New System.Drawing.Size(393, 39)
        Me.oflpModuleInput.TabIndex = 7
        '
        'opInputEnumeration
        '
        Me.opInputEnumeration.Controls.Add(Me.peEnumeration)
        Me.opInputEnumeration.Controls.Add(Me.lnkConfigure)
        Me.opInputEnumeration.Location = New System.Drawing.Point(6, 6)
        Me.opInputEnumeration.Name = "opInputEnumeration"
        Me.opInputEnumeration.Size = New System.Drawing.Size(374, 27)
        Me.opInputEnumeration.TabIndex = 17
        '
        'peEnumeration
        '
        Me.peEnumeration.AutoSizeEditingControl = False
        Me.peEnumeration.EditingControlWidth = 200
        Me.peEnumeration.Location = New System.Drawing.Point(0, 0)
        Me.peEnumeration.Margin = New System.Windows.Forms.Padding(0)
        Me.peEnumeration.Name = "peEnumeration"
        Me.peEnumeration.ObjectQuery = "GetObjectResource()/ObjectUnit"
        Me.peEnumeration.PropertyName = "Enumeration:"
        Me.peEnumeration.Size = New System.Drawing.Size(308, 25)
        Me.peEnumeration.Sorted = True
        Me.peEnumeration.TabIndex = 0
        '
        'lnkConfigure
        '
        Me.lnkConfigure.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lnkConfigure.AutoSize = True
        Me.lnkConfigure.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkConfigure.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkConfigure.Location = New System.Drawing.Point(311, 5)
        Me.lnkConfigure.Name = "lnkConfigure"
        Me.lnkConfigure.Size = New System.Drawing.Size(59, 12)
        Me.lnkConfigure.TabIndex = 1
        Me.lnkConfigure.TabStop = True
        Me.lnkConfigure.Text = "Configure..."
        '
        'peDefaultState
        '
        Me.peDefaultState.Location = New System.Drawing.Point(15, 76)
        Me.peDefaultState.Margin = New System.Windows.Forms.Padding(3, 1, 2, 2)
        Me.peDefaultState.Name = "peDefaultState"
        Me.peDefaultState.ObjectQuery = "GetObjectResource()/DefaultState"
        Me.peDefaultState.ProgrammerVisible = False
        Me.peDefaultState.PropertyName = "Default state:"
        Me.peDefaultState.Size = New System.Drawing.Size(365, 25)
        Me.peDefaultState.TabIndex = 16
        '
        'tabBacnetProps
        '
        Me.tabBacnetProps.AutoScroll = True
        Me.tabBacnetProps.BackColor = System.Drawing.Color.White
        Me.tabBacnetProps.Controls.Add(Me.gbModuleInputProps)
        Me.tabBacnetProps.Location = New System.Drawing.Point(4, 22)
        Me.tabBacnetProps.Name = "tabBacnetProps"
        Me.tabBacnetProps.Padding = New System.Windows.Forms.Padding(3, 6, 4, 4)
        Me.tabBacnetProps.Size = New System.Drawing.Size(412, 352)
        Me.tabBacnetProps.TabIndex = 1
        Me.tabBacnetProps.Text = "BACnet Properties"
        '
        'gbModuleInputProps
        '
        Me.gbModuleInputProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbModuleInputProps.Controls.Add(Me.ObjectFlowLayoutPanel1)
        Me.gbModuleInputProps.Location = New System.Drawing.Point(6, 9)
        Me.gbModuleInputProps.Name = "gbModuleInputProps"
        Me.gbModuleInputProps.Padding = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.gbModuleInputProps.Size = New System.Drawing.Size(399, 115)
        Me.gbModuleInputProps.TabIndex = 7
        Me.gbModuleInputProps.TabStop = False
        Me.gbModuleInputProps.Text = "Light Sunblind Input"
        '
        'ObjectFlowLayoutPanel1
        '
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peObjectName)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovMinSendTime)
        Me.ObjectFlowLayoutPanel1.Controls.Add(Me.peCovPeriod)
        Me.ObjectFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectFlowLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.ObjectFlowLayoutPanel1.Name = "ObjectFlowLayoutPanel1"
        Me.ObjectFlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(3)
        Me.ObjectFlowLayoutPanel1.Size = New System.Drawing.Size(393, 91)
        Me.ObjectFlowLayoutPanel1.TabIndex = 6
        '
        'peObjectName
        '
        Me.peObjectName.Location = New System.Drawing.Point(5, 5)
        Me.peObjectName.Margin = New System.Windows.Forms.Padding(2)
        Me.peObjectName.MaxLength = 32
        Me.peObjectName.Name = "peObjectName"
        Me.peObjectName.ObjectQuery = "GetObjectResource()/ObjectName"
        Me.peObjectName.PropertyName = "Object name:"
        Me.peObjectName.Size = New System.Drawing.Size(375, 23)
        Me.peObjectName.TabIndex = 0
        '
        'peCovMinSendTime
        '
        Me.peCovMinSendTime.Location = New System.Drawing.Point(5, 32)
        Me.peCovMinSendTime.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovMinSendTime.MaximumValue = 65535.0R
        Me.peCovMinSendTime.MinimumValue = 0.0R
        Me.peCovMinSendTime.Name = "peCovMinSendTime"
        Me.peCovMinSendTime.ObjectQuery = "GetObjectResource()/CovMinSendTime"
        Me.peCovMinSendTime.PropertyName = "COV min send time"
        Me.peCovMinSendTime.Size = New System.Drawing.Size(375, 23)
        Me.peCovMinSendTime.TabIndex = 2
        Me.peCovMinSendTime.UnitsChangeable = False
        '
        'peCovPeriod
        '
        Me.peCovPeriod.Location = New System.Drawing.Point(5, 59)
        Me.peCovPeriod.Margin = New System.Windows.Forms.Padding(2)
        Me.peCovPeriod.MaximumValue = 65535.0R
        Me.peCovPeriod.MinimumValue = 0.0R
        Me.peCovPeriod.Name = "peCovPeriod"
        Me.peCovPeriod.ObjectQuery = "GetObjectResource()/CovPeriod"
        Me.peCovPeriod.PropertyName = "COV max send time:"
        Me.peCovPeriod.Size = New System.Drawing.Size(375, 23)
        Me.peCovPeriod.TabIndex = 3
        Me.peCovPeriod.UnitsChangeable = False
        '
        'LightAndSunblindModuleInputConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcModule)
        Me.Name = "LightAndSunblindModuleInputConfigurator"
        Me.Size = New System.Drawing.Size(420, 378)
        Me.tcModule.ResumeLayout(False)
        Me.tabModuleInput.ResumeLayout(False)
        Me.tabModuleInput.PerformLayout()
        Me.gbModuleInput.ResumeLayout(False)
        Me.gbModuleInput.PerformLayout()
        Me.oflpModuleInput.ResumeLayout(False)
        Me.opInputEnumeration.ResumeLayout(False)
        Me.opInputEnumeration.PerformLayout()
        Me.tabBacnetProps.ResumeLayout(False)
        Me.gbModuleInputProps.ResumeLayout(False)
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        CType(Me.peCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.peCovPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tcModule As System.Windows.Forms.TabControl
    Friend WithEvents tabModuleInput As System.Windows.Forms.TabPage
    Friend WithEvents tabBacnetProps As System.Windows.Forms.TabPage
    Friend WithEvents peObjectName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents peCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents peCovPeriod As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents oflpModuleInput As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents ObjectFlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents gbModuleInput As System.Windows.Forms.GroupBox
    Friend WithEvents gbModuleInputProps As System.Windows.Forms.GroupBox
    Friend WithEvents opInputEnumeration As Braretix.Network.Win.ObjectPanel
    Friend WithEvents peEnumeration As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents lnkConfigure As System.Windows.Forms.LinkLabel
    Friend WithEvents peDefaultState As Braretix.Network.Win.EnumPropertyEditor

End Class
End Namespace
