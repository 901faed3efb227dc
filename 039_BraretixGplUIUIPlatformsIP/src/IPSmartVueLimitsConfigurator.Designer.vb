<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPSmartVueLimitsConfigurator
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
        Me.pnlLimits = New Braretix.Network.Win.ObjectPanel()
        Me.bpeEnableLowLimit = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ogbLowLimit = New Braretix.Network.Win.ObjectGroupBox()
        Me.bpeLowLimitType = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeLowLimitValue = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeLowLimitRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.bpeEnableHighLimit = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ogbHighLimit = New Braretix.Network.Win.ObjectGroupBox()
        Me.bpeHighLimitType = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeHighLimitValue = New Braretix.Network.Win.NumericPropertyEditor()
        Me.epeHighLimitRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.pnlLimits.SuspendLayout()
        Me.ogbLowLimit.SuspendLayout()
        Me.ogbHighLimit.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlLimits
        '
        Me.pnlLimits.Controls.Add(Me.bpeEnableLowLimit)
        Me.pnlLimits.Controls.Add(Me.ogbLowLimit)
        Me.pnlLimits.Controls.Add(Me.bpeEnableHighLimit)
        Me.pnlLimits.Controls.Add(Me.ogbHighLimit)
        Me.pnlLimits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLimits.InheritObject = False
        Me.pnlLimits.Name = "pnlLimits"
        Me.pnlLimits.Size = New System.Drawing.Size(348, 195)
        Me.pnlLimits.TabIndex = 0
        '
        'bpeEnableLowLimit
        '
        Me.bpeEnableLowLimit.Location = New System.Drawing.Point(3, 0)
        Me.bpeEnableLowLimit.Name = "bpeEnableLowLimit"
        Me.bpeEnableLowLimit.ObjectQuery = "EnableLowLimit"
        Me.bpeEnableLowLimit.PropertyName = "Enable low limit:"
        Me.bpeEnableLowLimit.Size = New System.Drawing.Size(200, 25)
        Me.bpeEnableLowLimit.TabIndex = 0
        '
        'ogbLowLimit
        '
        Me.ogbLowLimit.Controls.Add(Me.bpeLowLimitType)
        Me.ogbLowLimit.Controls.Add(Me.npeLowLimitValue)
        Me.ogbLowLimit.Controls.Add(Me.epeLowLimitRegisters)
        Me.ogbLowLimit.Location = New System.Drawing.Point(3, 22)
        Me.ogbLowLimit.Name = "ogbLowLimit"
        Me.ogbLowLimit.Size = New System.Drawing.Size(340, 72)
        Me.ogbLowLimit.TabIndex = 1
        Me.ogbLowLimit.TabStop = False
        '
        'bpeLowLimitType
        '
        Me.bpeLowLimitType.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeLowLimitType.Location = New System.Drawing.Point(15, 15)
        Me.bpeLowLimitType.Name = "bpeLowLimitType"
        Me.bpeLowLimitType.ObjectQuery = "IsLowLimitTypeStatic"
        Me.bpeLowLimitType.OffText = "Dynamic"
        Me.bpeLowLimitType.OnText = "Static"
        Me.bpeLowLimitType.PropertyName = "Limit type:"
        Me.bpeLowLimitType.Size = New System.Drawing.Size(266, 25)
        Me.bpeLowLimitType.TabIndex = 0
        '
        'npeLowLimitValue
        '
        Me.npeLowLimitValue.Location = New System.Drawing.Point(15, 42)
        Me.npeLowLimitValue.Name = "npeLowLimitValue"
        Me.npeLowLimitValue.ObjectQuery = "LowLimitValue"
        Me.npeLowLimitValue.PropertyName = "Value:"
        Me.npeLowLimitValue.Size = New System.Drawing.Size(253, 25)
        Me.npeLowLimitValue.TabIndex = 1
        '
        'epeLowLimitRegisters
        '
        Me.epeLowLimitRegisters.Location = New System.Drawing.Point(15, 42)
        Me.epeLowLimitRegisters.Name = "epeLowLimitRegisters"
        Me.epeLowLimitRegisters.ObjectQuery = "LowLimitRegister"
        Me.epeLowLimitRegisters.PropertyName = "Register:"
        Me.epeLowLimitRegisters.Size = New System.Drawing.Size(258, 25)
        Me.epeLowLimitRegisters.TabIndex = 2
        '
        'bpeEnableHighLimit
        '
        Me.bpeEnableHighLimit.Location = New System.Drawing.Point(3, 97)
        Me.bpeEnableHighLimit.Name = "bpeEnableHighLimit"
        Me.bpeEnableHighLimit.ObjectQuery = "EnableHighLimit"
        Me.bpeEnableHighLimit.PropertyName = "Enable high limit:"
        Me.bpeEnableHighLimit.Size = New System.Drawing.Size(200, 25)
        Me.bpeEnableHighLimit.TabIndex = 2
        '
        'ogbHighLimit
        '
        Me.ogbHighLimit.Controls.Add(Me.bpeHighLimitType)
        Me.ogbHighLimit.Controls.Add(Me.npeHighLimitValue)
        Me.ogbHighLimit.Controls.Add(Me.epeHighLimitRegisters)
        Me.ogbHighLimit.Location = New System.Drawing.Point(3, 119)
        Me.ogbHighLimit.Name = "ogbHighLimit"
        Me.ogbHighLimit.Size = New System.Drawing.Size(340, 72)
        Me.ogbHighLimit.TabIndex = 3
        Me.ogbHighLimit.TabStop = False
        '
        'bpeHighLimitType
        '
        Me.bpeHighLimitType.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeHighLimitType.Location = New System.Drawing.Point(15, 15)
        Me.bpeHighLimitType.Name = "bpeHighLimitType"
        Me.bpeHighLimitType.ObjectQuery = "IsHighLimitTypeStatic"
        Me.bpeHighLimitType.OffText = "Dynamic"
        Me.bpeHighLimitType.OnText = "Static"
        Me.bpeHighLimitType.PropertyName = "Limit type:"
        Me.bpeHighLimitType.Size = New System.Drawing.Size(266, 25)
        Me.bpeHighLimitType.TabIndex = 0
        '
        'npeHighLimitValue
        '
        Me.npeHighLimitValue.Location = New System.Drawing.Point(15, 42)
        Me.npeHighLimitValue.Name = "npeHighLimitValue"
        Me.npeHighLimitValue.ObjectQuery = "HighLimitValue"
        Me.npeHighLimitValue.PropertyName = "Value:"
        Me.npeHighLimitValue.Size = New System.Drawing.Size(253, 25)
        Me.npeHighLimitValue.TabIndex = 1
        '
        'epeHighLimitRegisters
        '
        Me.epeHighLimitRegisters.Location = New System.Drawing.Point(15, 42)
        Me.epeHighLimitRegisters.Name = "epeHighLimitRegisters"
        Me.epeHighLimitRegisters.ObjectQuery = "HighLimitRegister"
        Me.epeHighLimitRegisters.PropertyName = "Register:"
        Me.epeHighLimitRegisters.Size = New System.Drawing.Size(258, 25)
        Me.epeHighLimitRegisters.TabIndex = 2
        '
        'IPSmartVueLimitsConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlLimits)
        Me.Name = "IPSmartVueLimitsConfigurator"
        Me.Size = New System.Drawing.Size(348, 195)
        Me.ogbLowLimit.ResumeLayout(False)
        Me.ogbHighLimit.ResumeLayout(False)
        Me.pnlLimits.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlLimits As Braretix.Network.Win.ObjectPanel
    Friend WithEvents bpeEnableLowLimit As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ogbLowLimit As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bpeLowLimitType As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents npeLowLimitValue As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents epeLowLimitRegisters As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents bpeEnableHighLimit As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ogbHighLimit As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bpeHighLimitType As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents npeHighLimitValue As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents epeHighLimitRegisters As Braretix.Network.Win.EnumPropertyEditor

End Class
