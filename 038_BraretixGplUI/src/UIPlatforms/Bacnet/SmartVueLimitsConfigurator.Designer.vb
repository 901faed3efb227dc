Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmartVueLimitsConfigurator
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
        Me.ogbLowLimit = New Braretix.Network.Win.ObjectGroupBox()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeLowLimitValue = New Braretix.Network.Win.NumericPropertyEditor()
        Me.opnlLowLimitRegister = New Braretix.Network.Win.ObjectPanel()
        Me.llblAddLowRegister = New System.Windows.Forms.LinkLabel()
        Me.epeLowLimitRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lblEnableLowLimit = New System.Windows.Forms.Label()
        Me.bpeEnableLowLimit = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ogbHighLimit = New Braretix.Network.Win.ObjectGroupBox()
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeHighLimitValue = New Braretix.Network.Win.NumericPropertyEditor()
        Me.opnlHighLimitRegister = New Braretix.Network.Win.ObjectPanel()
        Me.llblAddHighRegister = New System.Windows.Forms.LinkLabel()
        Me.epeHighLimitRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.lblEnableHighLimit = New System.Windows.Forms.Label()
        Me.bpeEnableHighLimit = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.pnlLimits = New Braretix.Network.Win.ObjectPanel()
        Me.ogbLowLimit.SuspendLayout()
        CType(Me.npeLowLimitValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.opnlLowLimitRegister.SuspendLayout()
        Me.ogbHighLimit.SuspendLayout()
        CType(Me.npeHighLimitValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.opnlHighLimitRegister.SuspendLayout()
        Me.pnlLimits.SuspendLayout()
        Me.SuspendLayout()
        '
        'ogbLowLimit
        '
        Me.ogbLowLimit.Controls.Add(Me.BooleanPropertyEditor1)
        Me.ogbLowLimit.Controls.Add(Me.npeLowLimitValue)
        Me.ogbLowLimit.Controls.Add(Me.opnlLowLimitRegister)
        Me.ogbLowLimit.Location = New System.Drawing.Point(3, 8)
        Me.ogbLowLimit.Name = "ogbLowLimit"
        Me.ogbLowLimit.Size = New System.Drawing.Size(340, 84)
        Me.ogbLowLimit.TabIndex = 0
        Me.ogbLowLimit.TabStop = False
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(15, 20)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "IsLowLimitTypeStatic"
        Me.BooleanPropertyEditor1.OffText = "Dynamic"
        Me.BooleanPropertyEditor1.OnText = "Static"
        Me.BooleanPropertyEditor1.PropertyName = "Limit type:"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(266, 25)
        Me.BooleanPropertyEditor1.TabIndex = 5
        '
        'npeLowLimitValue
        '
        Me.npeLowLimitValue.EditingControlWidth = 85
        Me.npeLowLimitValue.Location = New System.Drawing.Point(15, 47)
        Me.npeLowLimitValue.Margin = New System.Windows.Forms.Padding(0)
        Me.npeLowLimitValue.MaximumValue = 126.0R
        Me.npeLowLimitValue.MinimumValue = 0.0R
        Me.npeLowLimitValue.Name = "npeLowLimitValue"
        Me.npeLowLimitValue.NumericFormat = "0"
        Me.npeLowLimitValue.ObjectQuery = "LowLimitValue"
        Me.npeLowLimitValue.PropertyName = "Value:"
        Me.npeLowLimitValue.Size = New System.Drawing.Size(253, 25)
        Me.npeLowLimitValue.TabIndex = 2
        Me.npeLowLimitValue.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'opnlLowLimitRegister
        '
        Me.opnlLowLimitRegister.Controls.Add(Me.llblAddLowRegister)
        Me.opnlLowLimitRegister.Controls.Add(Me.epeLowLimitRegisters)
        Me.opnlLowLimitRegister.Location = New System.Drawing.Point(15, 47)
        Me.opnlLowLimitRegister.Name = "opnlLowLimitRegister"
        Me.opnlLowLimitRegister.Size = New System.Drawing.Size(319, 25)
        Me.opnlLowLimitRegister.TabIndex = 4
        '
        'llblAddLowRegister
        '
        Me.llblAddLowRegister.AutoSize = True
        Me.llblAddLowRegister.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.llblAddLowRegister.Location = New System.Drawing.Point(256, 6)
        Me.llblAddLowRegister.Name = "llblAddLowRegister"
        Me.llblAddLowRegister.Size = New System.Drawing.Size(60, 13)
        Me.llblAddLowRegister.TabIndex = 5
        Me.llblAddLowRegister.TabStop = True
        Me.llblAddLowRegister.Text = "Add New..."
        '
        'epeLowLimitRegisters
        '
        Me.epeLowLimitRegisters.AutoSizeEditingControl = False
        Me.epeLowLimitRegisters.AutoSizePropertyName = False
        Me.epeLowLimitRegisters.DesignEditingControlsLeftOffset = 65
        Me.epeLowLimitRegisters.EditingControlWidth = 175
        Me.epeLowLimitRegisters.Location = New System.Drawing.Point(0, 0)
        Me.epeLowLimitRegisters.Margin = New System.Windows.Forms.Padding(0)
        Me.epeLowLimitRegisters.Name = "epeLowLimitRegisters"
        Me.epeLowLimitRegisters.ObjectQuery = "LowLimitRegister"
        Me.epeLowLimitRegisters.PropertyName = "Value:"
        Me.epeLowLimitRegisters.Size = New System.Drawing.Size(258, 25)
        Me.epeLowLimitRegisters.TabIndex = 4
        '
        'lblEnableLowLimit
        '
        Me.lblEnableLowLimit.AutoSize = True
        Me.lblEnableLowLimit.Location = New System.Drawing.Point(26, 8)
        Me.lblEnableLowLimit.Name = "lblEnableLowLimit"
        Me.lblEnableLowLimit.Size = New System.Drawing.Size(79, 13)
        Me.lblEnableLowLimit.TabIndex = 2
        Me.lblEnableLowLimit.Text = "Enable low limit"
        '
        'bpeEnableLowLimit
        '
        Me.bpeEnableLowLimit.Location = New System.Drawing.Point(11, 2)
        Me.bpeEnableLowLimit.Name = "bpeEnableLowLimit"
        Me.bpeEnableLowLimit.ObjectQuery = "EnableLowLimit"
        Me.bpeEnableLowLimit.PropertyNameVisible = False
        Me.bpeEnableLowLimit.Size = New System.Drawing.Size(15, 25)
        Me.bpeEnableLowLimit.TabIndex = 2
        '
        'ogbHighLimit
        '
        Me.ogbHighLimit.Controls.Add(Me.BooleanPropertyEditor2)
        Me.ogbHighLimit.Controls.Add(Me.npeHighLimitValue)
        Me.ogbHighLimit.Controls.Add(Me.opnlHighLimitRegister)
        Me.ogbHighLimit.Location = New System.Drawing.Point(3, 100)
        Me.ogbHighLimit.Name = "ogbHighLimit"
        Me.ogbHighLimit.Size = New System.Drawing.Size(340, 84)
        Me.ogbHighLimit.TabIndex = 1
        Me.ogbHighLimit.TabStop = False
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(15, 20)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "IsHighLimitTypeStatic"
        Me.BooleanPropertyEditor2.OffText = "Dynamic"
        Me.BooleanPropertyEditor2.OnText = "Static"
        Me.BooleanPropertyEditor2.PropertyName = "Limit type:"
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(266, 25)
        Me.BooleanPropertyEditor2.TabIndex = 6
        '
        'npeHighLimitValue
        '
        Me.npeHighLimitValue.EditingControlWidth = 85
        Me.npeHighLimitValue.Location = New System.Drawing.Point(15, 47)
        Me.npeHighLimitValue.MaximumValue = 126.0R
        Me.npeHighLimitValue.MinimumValue = 0.0R
        Me.npeHighLimitValue.Name = "npeHighLimitValue"
        Me.npeHighLimitValue.NumericFormat = "0"
        Me.npeHighLimitValue.ObjectQuery = "HighLimitValue"
        Me.npeHighLimitValue.PropertyName = "Value:"
        Me.npeHighLimitValue.Size = New System.Drawing.Size(250, 25)
        Me.npeHighLimitValue.TabIndex = 2
        Me.npeHighLimitValue.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.FullName
        '
        'opnlHighLimitRegister
        '
        Me.opnlHighLimitRegister.Controls.Add(Me.llblAddHighRegister)
        Me.opnlHighLimitRegister.Controls.Add(Me.epeHighLimitRegisters)
        Me.opnlHighLimitRegister.Location = New System.Drawing.Point(15, 47)
        Me.opnlHighLimitRegister.Name = "opnlHighLimitRegister"
        Me.opnlHighLimitRegister.Size = New System.Drawing.Size(319, 25)
        Me.opnlHighLimitRegister.TabIndex = 3
        '
        'llblAddHighRegister
        '
        Me.llblAddHighRegister.AutoSize = True
        Me.llblAddHighRegister.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.llblAddHighRegister.Location = New System.Drawing.Point(256, 6)
        Me.llblAddHighRegister.Name = "llblAddHighRegister"
        Me.llblAddHighRegister.Size = New System.Drawing.Size(60, 13)
        Me.llblAddHighRegister.TabIndex = 6
        Me.llblAddHighRegister.TabStop = True
        Me.llblAddHighRegister.Text = "Add New..."
        '
        'epeHighLimitRegisters
        '
        Me.epeHighLimitRegisters.AutoSizeEditingControl = False
        Me.epeHighLimitRegisters.AutoSizePropertyName = False
        Me.epeHighLimitRegisters.DesignEditingControlsLeftOffset = 65
        Me.epeHighLimitRegisters.EditingControlWidth = 175
        Me.epeHighLimitRegisters.Location = New System.Drawing.Point(0, 0)
        Me.epeHighLimitRegisters.Name = "epeHighLimitRegisters"
        Me.epeHighLimitRegisters.ObjectQuery = "HighLimitRegister"
        Me.epeHighLimitRegisters.PropertyName = "Value:"
        Me.epeHighLimitRegisters.Size = New System.Drawing.Size(258, 25)
        Me.epeHighLimitRegisters.TabIndex = 3
        '
        'lblEnableHighLimit
        '
        Me.lblEnableHighLimit.AutoSize = True
        Me.lblEnableHighLimit.Location = New System.Drawing.Point(26, 100)
        Me.lblEnableHighLimit.Name = "lblEnableHighLimit"
        Me.lblEnableHighLimit.Size = New System.Drawing.Size(83, 13)
        Me.lblEnableHighLimit.TabIndex = 7
        Me.lblEnableHighLimit.Text = "Enable high limit"
        '
        'bpeEnableHighLimit
        '
        Me.bpeEnableHighLimit.Location = New System.Drawing.Point(11, 94)
        Me.bpeEnableHighLimit.Name = "bpeEnableHighLimit"
        Me.bpeEnableHighLimit.ObjectQuery = "EnableHighLimit"
        Me.bpeEnableHighLimit.PropertyNameVisible = False
        Me.bpeEnableHighLimit.Size = New System.Drawing.Size(15, 25)
        Me.bpeEnableHighLimit.TabIndex = 6
        '
        'pnlLimits
        '
        Me.pnlLimits.Controls.Add(Me.lblEnableLowLimit)
        Me.pnlLimits.Controls.Add(Me.lblEnableHighLimit)
        Me.pnlLimits.Controls.Add(Me.bpeEnableLowLimit)
        Me.pnlLimits.Controls.Add(Me.bpeEnableHighLimit)
        Me.pnlLimits.Controls.Add(Me.ogbHighLimit)
        Me.pnlLimits.Controls.Add(Me.ogbLowLimit)
        Me.pnlLimits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLimits.InheritObject = False
        Me.pnlLimits.Location = New System.Drawing.Point(0, 0)
        Me.pnlLimits.Name = "pnlLimits"
        Me.pnlLimits.Size = New System.Drawing.Size(348, 195)
        Me.pnlLimits.TabIndex = 3
        '
        'SmartVueLimitsConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlLimits)
        Me.Name = "SmartVueLimitsConfigurator"
        Me.Size = New System.Drawing.Size(348, 195)
        Me.ogbLowLimit.ResumeLayout(False)
        CType(Me.npeLowLimitValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.opnlLowLimitRegister.ResumeLayout(False)
        Me.opnlLowLimitRegister.PerformLayout()
        Me.ogbHighLimit.ResumeLayout(False)
        CType(Me.npeHighLimitValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.opnlHighLimitRegister.ResumeLayout(False)
        Me.opnlHighLimitRegister.PerformLayout()
        Me.pnlLimits.ResumeLayout(False)
        Me.pnlLimits.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ogbLowLimit As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ogbHighLimit As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bpeEnableLowLimit As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents pnlLimits As Braretix.Network.Win.ObjectPanel
    Friend WithEvents npeLowLimitValue As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeHighLimitValue As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents epeLowLimitRegisters As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeHighLimitRegisters As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents opnlHighLimitRegister As Braretix.Network.Win.ObjectPanel
    Friend WithEvents opnlLowLimitRegister As Braretix.Network.Win.ObjectPanel
    Friend WithEvents llblAddLowRegister As System.Windows.Forms.LinkLabel
    Friend WithEvents llblAddHighRegister As System.Windows.Forms.LinkLabel
    Friend WithEvents lblEnableLowLimit As System.Windows.Forms.Label
    Friend WithEvents lblEnableHighLimit As System.Windows.Forms.Label
    Friend WithEvents bpeEnableHighLimit As Braretix.Network.Win.BooleanPropertyEditor

End Class
End Namespace
