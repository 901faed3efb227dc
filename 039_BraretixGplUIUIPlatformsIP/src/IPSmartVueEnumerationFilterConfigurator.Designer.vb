<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPSmartVueEnumerationFilterConfigurator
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
        Me.pnlAvailabilityFilter = New Braretix.Network.Win.ObjectPanel()
        Me.bpeEnableEnumerationFilter = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.ogbFilterConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.bpeFilterType = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.clbMembers = New System.Windows.Forms.CheckedListBox()
        Me.epeFilterRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.pnlAvailabilityFilter.SuspendLayout()
        Me.ogbFilterConfiguration.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAvailabilityFilter
        '
        Me.pnlAvailabilityFilter.Controls.Add(Me.bpeEnableEnumerationFilter)
        Me.pnlAvailabilityFilter.Controls.Add(Me.ogbFilterConfiguration)
        Me.pnlAvailabilityFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAvailabilityFilter.InheritObject = False
        Me.pnlAvailabilityFilter.Name = "pnlAvailabilityFilter"
        Me.pnlAvailabilityFilter.Size = New System.Drawing.Size(348, 196)
        Me.pnlAvailabilityFilter.TabIndex = 0
        '
        'bpeEnableEnumerationFilter
        '
        Me.bpeEnableEnumerationFilter.Location = New System.Drawing.Point(3, 3)
        Me.bpeEnableEnumerationFilter.Name = "bpeEnableEnumerationFilter"
        Me.bpeEnableEnumerationFilter.ObjectQuery = "EnableEnumerationFilter"
        Me.bpeEnableEnumerationFilter.PropertyName = "Enable filter:"
        Me.bpeEnableEnumerationFilter.Size = New System.Drawing.Size(160, 25)
        Me.bpeEnableEnumerationFilter.TabIndex = 0
        '
        'ogbFilterConfiguration
        '
        Me.ogbFilterConfiguration.Controls.Add(Me.bpeFilterType)
        Me.ogbFilterConfiguration.Controls.Add(Me.clbMembers)
        Me.ogbFilterConfiguration.Controls.Add(Me.epeFilterRegisters)
        Me.ogbFilterConfiguration.Location = New System.Drawing.Point(3, 36)
        Me.ogbFilterConfiguration.Name = "ogbFilterConfiguration"
        Me.ogbFilterConfiguration.Size = New System.Drawing.Size(340, 156)
        Me.ogbFilterConfiguration.TabIndex = 1
        Me.ogbFilterConfiguration.TabStop = False
        Me.ogbFilterConfiguration.Text = "Filter Configuration"
        '
        'bpeFilterType
        '
        Me.bpeFilterType.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.ComboBox
        Me.bpeFilterType.Location = New System.Drawing.Point(15, 20)
        Me.bpeFilterType.Name = "bpeFilterType"
        Me.bpeFilterType.ObjectQuery = "IsStaticEnumerationFilter"
        Me.bpeFilterType.OffText = "Dynamic"
        Me.bpeFilterType.OnText = "Static"
        Me.bpeFilterType.PropertyName = "Filter type:"
        Me.bpeFilterType.Size = New System.Drawing.Size(266, 25)
        Me.bpeFilterType.TabIndex = 0
        '
        'clbMembers
        '
        Me.clbMembers.CheckOnClick = True
        Me.clbMembers.FormattingEnabled = True
        Me.clbMembers.Location = New System.Drawing.Point(84, 49)
        Me.clbMembers.Name = "clbMembers"
        Me.clbMembers.Size = New System.Drawing.Size(190, 94)
        Me.clbMembers.TabIndex = 1
        '
        'epeFilterRegisters
        '
        Me.epeFilterRegisters.Location = New System.Drawing.Point(15, 47)
        Me.epeFilterRegisters.Name = "epeFilterRegisters"
        Me.epeFilterRegisters.ObjectQuery = "FilterRegister"
        Me.epeFilterRegisters.PropertyName = "Register:"
        Me.epeFilterRegisters.Size = New System.Drawing.Size(259, 25)
        Me.epeFilterRegisters.TabIndex = 2
        '
        'IPSmartVueEnumerationFilterConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlAvailabilityFilter)
        Me.Name = "IPSmartVueEnumerationFilterConfigurator"
        Me.Size = New System.Drawing.Size(348, 196)
        Me.ogbFilterConfiguration.ResumeLayout(False)
        Me.pnlAvailabilityFilter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlAvailabilityFilter As Braretix.Network.Win.ObjectPanel
    Friend WithEvents bpeEnableEnumerationFilter As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ogbFilterConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bpeFilterType As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents clbMembers As System.Windows.Forms.CheckedListBox
    Friend WithEvents epeFilterRegisters As Braretix.Network.Win.EnumPropertyEditor

End Class
