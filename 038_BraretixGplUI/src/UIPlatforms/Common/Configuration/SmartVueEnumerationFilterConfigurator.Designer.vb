Namespace UIPlatforms.Common.Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmartVueEnumerationFilterConfigurator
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
        Me.flpFilterConfiguration = New System.Windows.Forms.FlowLayoutPanel()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.epeFilterIconRange = New Braretix.Network.Win.EnumPropertyEditor()
        Me.opnlAvailableMembers = New Braretix.Network.Win.ObjectPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.clbMembers = New System.Windows.Forms.CheckedListBox()
        Me.opnlFilterRegister = New Braretix.Network.Win.ObjectPanel()
        Me.llblAddFilterRegister = New System.Windows.Forms.LinkLabel()
        Me.epeFilterRegisters = New Braretix.Network.Win.EnumPropertyEditor()
        Me.pnlAvailabilityFilter.SuspendLayout()
        Me.ogbFilterConfiguration.SuspendLayout()
        Me.flpFilterConfiguration.SuspendLayout()
        Me.opnlAvailableMembers.SuspendLayout()
        Me.opnlFilterRegister.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAvailabilityFilter
        '
        Me.pnlAvailabilityFilter.Controls.Add(Me.bpeEnableEnumerationFilter)
        Me.pnlAvailabilityFilter.Controls.Add(Me.ogbFilterConfiguration)
        Me.pnlAvailabilityFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlAvailabilityFilter.InheritObject = False
        Me.pnlAvailabilityFilter.Location = New System.Drawing.Point(0, 0)
        Me.pnlAvailabilityFilter.Name = "pnlAvailabilityFilter"
        Me.pnlAvailabilityFilter.Size = New System.Drawing.Size(365, 235)
        Me.pnlAvailabilityFilter.TabIndex = 0
        '
        'bpeEnableEnumerationFilter
        '
        Me.bpeEnableEnumerationFilter.AutoResizePropertyNameInContainer = True
        Me.bpeEnableEnumerationFilter.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.bpeEnableEnumerationFilter.BitMask = CType(0, Long)
        Me.bpeEnableEnumerationFilter.EditionBackColor = System.Drawing.Color.Empty
        Me.bpeEnableEnumerationFilter.EditionForeColor = System.Drawing.Color.Empty
        Me.bpeEnableEnumerationFilter.Location = New System.Drawing.Point(3, 3)
        Me.bpeEnableEnumerationFilter.Name = "bpeEnableEnumerationFilter"
        Me.bpeEnableEnumerationFilter.ObjectQuery = "EnableEnumerationFilter"
        Me.bpeEnableEnumerationFilter.PropertyName = "Enable filter:"
        Me.bpeEnableEnumerationFilter.Size = New System.Drawing.Size(160, 25)
        Me.bpeEnableEnumerationFilter.TabIndex = 1
        '
        'ogbFilterConfiguration
        '
        Me.ogbFilterConfiguration.Controls.Add(Me.flpFilterConfiguration)
        Me.ogbFilterConfiguration.Location = New System.Drawing.Point(3, 36)
        Me.ogbFilterConfiguration.Name = "ogbFilterConfiguration"
        Me.ogbFilterConfiguration.Size = New System.Drawing.Size(355, 195)
        Me.ogbFilterConfiguration.TabIndex = 2
        Me.ogbFilterConfiguration.TabStop = False
        Me.ogbFilterConfiguration.Text = "Filter Configuration"
        '
        'flpFilterConfiguration
        '
        Me.flpFilterConfiguration.Controls.Add(Me.BooleanPropertyEditor1)
        Me.flpFilterConfiguration.Controls.Add(Me.epeFilterIconRange)
        Me.flpFilterConfiguration.Controls.Add(Me.opnlAvailableMembers)
        Me.flpFilterConfiguration.Controls.Add(Me.opnlFilterRegister)
        Me.flpFilterConfiguration.Location = New System.Drawing.Point(15, 20)
        Me.flpFilterConfiguration.Name = "flpFilterConfiguration"
        Me.flpFilterConfiguration.Size = New System.Drawing.Size(335, 170)
        Me.flpFilterConfiguration.TabIndex = 3
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.AutoResizePropertyNameInContainer = True
        Me.BooleanPropertyEditor1.AutoSizePropertyName = False
        Me.BooleanPropertyEditor1.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BooleanPropertyEditor1.BitMask = CType(0, Long)
        Me.BooleanPropertyEditor1.DesignEditingControlsLeftOffset = 70
        Me.BooleanPropertyEditor1.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.HorizontalRadioButtons
        Me.BooleanPropertyEditor1.EditionBackColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.EditionForeColor = System.Drawing.Color.Empty
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(3, 3)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "IsStaticEnumerationFilter"
        Me.BooleanPropertyEditor1.OffText = "Dynamic"
        Me.BooleanPropertyEditor1.OnText = "Static"
        Me.BooleanPropertyEditor1.PropertyName = "Filter type:"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(266, 25)
        Me.BooleanPropertyEditor1.TabIndex = 4
        '
        'epeFilterIconRange
        '
        Me.epeFilterIconRange.AutoResizePropertyNameInContainer = True
        Me.epeFilterIconRange.AutoSizeEditingControl = False
        Me.epeFilterIconRange.AutoSizePropertyName = False
        Me.epeFilterIconRange.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeFilterIconRange.DesignEditingControlsLeftOffset = 65
        Me.epeFilterIconRange.EditingControlWidth = 175
        Me.epeFilterIconRange.EditionBackColor = System.Drawing.Color.Empty
        Me.epeFilterIconRange.EditionForeColor = System.Drawing.Color.Empty
        Me.epeFilterIconRange.Location = New System.Drawing.Point(3, 34)
        Me.epeFilterIconRange.Name = "epeFilterIconRange"
        Me.epeFilterIconRange.ObjectQuery = "EnumerationFilterIconRange"
        Me.epeFilterIconRange.PropertyName = "Style:"
        Me.epeFilterIconRange.Size = New System.Drawing.Size(259, 25)
        Me.epeFilterIconRange.TabIndex = 5
        '
        'opnlAvailableMembers
        '
        Me.opnlAvailableMembers.Controls.Add(Me.Label1)
        Me.opnlAvailableMembers.Controls.Add(Me.clbMembers)
        Me.opnlAvailableMembers.Location = New System.Drawing.Point(3, 65)
        Me.opnlAvailableMembers.Name = "opnlAvailableMembers"
        Me.opnlAvailableMembers.Size = New System.Drawing.Size(315, 100)
        Me.opnlAvailableMembers.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Members:"
        '
        'clbMembers
        '
        Me.clbMembers.CheckOnClick = True
        Me.clbMembers.FormattingEnabled = True
        Me.clbMembers.Location = New System.Drawing.Point(69, 2)
        Me.clbMembers.Name = "clbMembers"
        Me.clbMembers.Size = New System.Drawing.Size(190, 94)
        Me.clbMembers.TabIndex = 8
        '
        'opnlFilterRegister
        '
        Me.opnlFilterRegister.Controls.Add(Me.llblAddFilterRegister)
        Me.opnlFilterRegister.Controls.Add(Me.epeFilterRegisters)
        Me.opnlFilterRegister.Location = New System.Drawing.Point(3, 171)
        Me.opnlFilterRegister.Name = "opnlFilterRegister"
        Me.opnlFilterRegister.Size = New System.Drawing.Size(319, 25)
        Me.opnlFilterRegister.TabIndex = 9
        '
        'llblAddFilterRegister
        '
        Me.llblAddFilterRegister.AutoSize = True
        Me.llblAddFilterRegister.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.llblAddFilterRegister.Location = New System.Drawing.Point(256, 6)
        Me.llblAddFilterRegister.Name = "llblAddFilterRegister"
        Me.llblAddFilterRegister.Size = New System.Drawing.Size(60, 13)
        Me.llblAddFilterRegister.TabIndex = 11
        Me.llblAddFilterRegister.TabStop = True
        Me.llblAddFilterRegister.Text = "Add New..."
        '
        'epeFilterRegisters
        '
        Me.epeFilterRegisters.AutoResizePropertyNameInContainer = True
        Me.epeFilterRegisters.AutoSizeEditingControl = False
        Me.epeFilterRegisters.AutoSizePropertyName = False
        Me.epeFilterRegisters.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeFilterRegisters.DesignEditingControlsLeftOffset = 65
        Me.epeFilterRegisters.EditingControlWidth = 175
        Me.epeFilterRegisters.EditionBackColor = System.Drawing.Color.Empty
        Me.epeFilterRegisters.EditionForeColor = System.Drawing.Color.Empty
        Me.epeFilterRegisters.Location = New System.Drawing.Point(0, 0)
        Me.epeFilterRegisters.Margin = New System.Windows.Forms.Padding(0)
        Me.epeFilterRegisters.Name = "epeFilterRegisters"
        Me.epeFilterRegisters.ObjectQuery = "FilterRegister"
        Me.epeFilterRegisters.PropertyName = "Value:"
        Me.epeFilterRegisters.Size = New System.Drawing.Size(259, 25)
        Me.epeFilterRegisters.TabIndex = 10
        '
        'SmartVueEnumerationFilterConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlAvailabilityFilter)
        Me.Name = "SmartVueEnumerationFilterConfigurator"
        Me.Size = New System.Drawing.Size(365, 235)
        Me.pnlAvailabilityFilter.ResumeLayout(False)
        Me.ogbFilterConfiguration.ResumeLayout(False)
        Me.flpFilterConfiguration.ResumeLayout(False)
        Me.opnlAvailableMembers.ResumeLayout(False)
        Me.opnlAvailableMembers.PerformLayout()
        Me.opnlFilterRegister.ResumeLayout(False)
        Me.opnlFilterRegister.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlAvailabilityFilter As Braretix.Network.Win.ObjectPanel
    Friend WithEvents bpeEnableEnumerationFilter As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ogbFilterConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents opnlFilterRegister As Braretix.Network.Win.ObjectPanel
    Friend WithEvents epeFilterRegisters As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents opnlAvailableMembers As Braretix.Network.Win.ObjectPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents clbMembers As System.Windows.Forms.CheckedListBox
    Friend WithEvents llblAddFilterRegister As System.Windows.Forms.LinkLabel
    Friend WithEvents epeFilterIconRange As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents flpFilterConfiguration As System.Windows.Forms.FlowLayoutPanel
End Class
End Namespace
