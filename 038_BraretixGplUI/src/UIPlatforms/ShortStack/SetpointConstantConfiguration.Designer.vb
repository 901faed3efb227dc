Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetpointConstantConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackResourceConfiguration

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
        Me.tabHwOutput = New System.Windows.Forms.TabControl()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.npeStandbyHeat = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeStandbyCool = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeUnoccupiedHeat = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOccupiedHeat = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeUnoccupiedCool = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOccupiedCool = New Braretix.Network.Win.NumericPropertyEditor()
        Me.ogbInitialValues = New Braretix.Network.Win.ObjectGroupBox()
        Me.Panel1.SuspendLayout()
        Me.tabHwOutput.SuspendLayout()
        Me.tabShortStackProps.SuspendLayout()
        CType(Me.npeStandbyHeat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeStandbyCool, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeUnoccupiedHeat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOccupiedHeat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeUnoccupiedCool, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOccupiedCool, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbInitialValues.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 261)
        Me.Panel1.Size = New System.Drawing.Size(448, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(359, 7)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(278, 7)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabHwOutput
        '
        Me.tabHwOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabHwOutput.Controls.Add(Me.tabShortStackProps)
        Me.tabHwOutput.Location = New System.Drawing.Point(12, 12)
        Me.tabHwOutput.Name = "tabHwOutput"
        Me.tabHwOutput.SelectedIndex = 0
        Me.tabHwOutput.Size = New System.Drawing.Size(424, 243)
        Me.tabHwOutput.TabIndex = 1
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbInitialValues)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(416, 217)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'npeStandbyHeat
        '
        Me.npeStandbyHeat.Location = New System.Drawing.Point(7, 141)
        Me.npeStandbyHeat.MaximumValue = 3.4028234663852886E+38R
        Me.npeStandbyHeat.MinimumValue = -3.4028234663852886E+38R
        Me.npeStandbyHeat.Name = "npeStandbyHeat"
        Me.npeStandbyHeat.ObjectQuery = "StandbyHeat"
        Me.npeStandbyHeat.PropertyName = "Standby Heat:"
        Me.npeStandbyHeat.Size = New System.Drawing.Size(394, 25)
        Me.npeStandbyHeat.TabIndex = 4
        Me.npeStandbyHeat.UnitsChangeable = False
        '
        'npeStandbyCool
        '
        Me.npeStandbyCool.Location = New System.Drawing.Point(7, 50)
        Me.npeStandbyCool.MaximumValue = 3.4028234663852886E+38R
        Me.npeStandbyCool.MinimumValue = -3.4028234663852886E+38R
        Me.npeStandbyCool.Name = "npeStandbyCool"
        Me.npeStandbyCool.ObjectQuery = "StandbyCool"
        Me.npeStandbyCool.PropertyName = "Standby Cool:"
        Me.npeStandbyCool.Size = New System.Drawing.Size(394, 25)
        Me.npeStandbyCool.TabIndex = 1
        Me.npeStandbyCool.UnitsChangeable = False
        '
        'npeUnoccupiedHeat
        '
        Me.npeUnoccupiedHeat.Location = New System.Drawing.Point(7, 172)
        Me.npeUnoccupiedHeat.MaximumValue = 3.4028234663852886E+38R
        Me.npeUnoccupiedHeat.MinimumValue = -3.4028234663852886E+38R
        Me.npeUnoccupiedHeat.Name = "npeUnoccupiedHeat"
        Me.npeUnoccupiedHeat.ObjectQuery = "UnoccupiedHeat"
        Me.npeUnoccupiedHeat.PropertyName = "Unoccupied Heat:"
        Me.npeUnoccupiedHeat.Size = New System.Drawing.Size(394, 25)
        Me.npeUnoccupiedHeat.TabIndex = 5
        Me.npeUnoccupiedHeat.UnitsChangeable = False
        '
        'npeOccupiedHeat
        '
        Me.npeOccupiedHeat.Location = New System.Drawing.Point(7, 110)
        Me.npeOccupiedHeat.MaximumValue = 3.4028234663852886E+38R
        Me.npeOccupiedHeat.MinimumValue = -3.4028234663852886E+38R
        Me.npeOccupiedHeat.Name = "npeOccupiedHeat"
        Me.npeOccupiedHeat.ObjectQuery = "OccupiedHeat"
        Me.npeOccupiedHeat.PropertyName = "Occupied Heat:"
        Me.npeOccupiedHeat.Size = New System.Drawing.Size(394, 25)
        Me.npeOccupiedHeat.TabIndex = 3
        Me.npeOccupiedHeat.UnitsChangeable = False
        '
        'npeUnoccupiedCool
        '
        Me.npeUnoccupiedCool.Location = New System.Drawing.Point(7, 81)
        Me.npeUnoccupiedCool.MaximumValue = 3.4028234663852886E+38R
        Me.npeUnoccupiedCool.MinimumValue = -3.4028234663852886E+38R
        Me.npeUnoccupiedCool.Name = "npeUnoccupiedCool"
        Me.npeUnoccupiedCool.ObjectQuery = "UnoccupiedCool"
        Me.npeUnoccupiedCool.PropertyName = "Unoccupied Cool:"
        Me.npeUnoccupiedCool.Size = New System.Drawing.Size(394, 25)
        Me.npeUnoccupiedCool.TabIndex = 2
        Me.npeUnoccupiedCool.UnitsChangeable = False
        '
        'npeOccupiedCool
        '
        Me.npeOccupiedCool.Location = New System.Drawing.Point(7, 19)
        Me.npeOccupiedCool.MaximumValue = 3.4028234663852886E+38R
        Me.npeOccupiedCool.MinimumValue = -3.4028234663852886E+38R
        Me.npeOccupiedCool.Name = "npeOccupiedCool"
        Me.npeOccupiedCool.ObjectQuery = "OccupiedCool"
        Me.npeOccupiedCool.PropertyName = "Occupied Cool:"
        Me.npeOccupiedCool.Size = New System.Drawing.Size(394, 25)
        Me.npeOccupiedCool.TabIndex = 0
        Me.npeOccupiedCool.UnitsChangeable = False
        '
        'ogbInitialValues
        '
        Me.ogbInitialValues.Controls.Add(Me.npeOccupiedCool)
        Me.ogbInitialValues.Controls.Add(Me.npeStandbyHeat)
        Me.ogbInitialValues.Controls.Add(Me.npeUnoccupiedCool)
        Me.ogbInitialValues.Controls.Add(Me.npeStandbyCool)
        Me.ogbInitialValues.Controls.Add(Me.npeOccupiedHeat)
        Me.ogbInitialValues.Controls.Add(Me.npeUnoccupiedHeat)
        Me.ogbInitialValues.Location = New System.Drawing.Point(3, 6)
        Me.ogbInitialValues.Name = "ogbInitialValues"
        Me.ogbInitialValues.Size = New System.Drawing.Size(407, 207)
        Me.ogbInitialValues.TabIndex = 6
        Me.ogbInitialValues.TabStop = False
        Me.ogbInitialValues.Text = "Initial Values"
        '
        'SetpointConstantConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 299)
        Me.Controls.Add(Me.tabHwOutput)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "811")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "SetpointConstantConfiguration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.tabHwOutput, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabHwOutput.ResumeLayout(False)
        Me.tabShortStackProps.ResumeLayout(False)
        CType(Me.npeStandbyHeat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeStandbyCool, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeUnoccupiedHeat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOccupiedHeat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeUnoccupiedCool, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOccupiedCool, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbInitialValues.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabHwOutput As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents npeOccupiedCool As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeStandbyHeat As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeStandbyCool As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeUnoccupiedHeat As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeOccupiedHeat As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeUnoccupiedCool As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents ogbInitialValues As Braretix.Network.Win.ObjectGroupBox
End Class
End Namespace
