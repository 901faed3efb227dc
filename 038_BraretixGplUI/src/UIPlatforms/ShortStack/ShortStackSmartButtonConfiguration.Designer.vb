#Region "Imports"

#End Region


Namespace UIPlatforms.ShortStack
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShortStackSmartButtonConfiguration
    Inherits ShortStackResourceConfiguration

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
        Me.tabSmartButton = New System.Windows.Forms.TabControl()
        Me.tabConfiguration = New System.Windows.Forms.TabPage()
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor4 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeSetpointMax = New Braretix.Network.Win.NumericPropertyEditor()
        Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeSetpointMin = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeOffset = New Braretix.Network.Win.NumericPropertyEditor()
        Me.tabShortStackProps = New System.Windows.Forms.TabPage()
        Me.ogbSmartButtonProps = New Braretix.Network.Win.ObjectGroupBox()
        Me.npeCovMinSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeCovMaxSendTime = New Braretix.Network.Win.NumericPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.tabSmartButton.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        CType(Me.npeSetpointMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeSetpointMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabShortStackProps.SuspendLayout()
        CType(Me.ogbSmartButtonProps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ogbSmartButtonProps.SuspendLayout()
        CType(Me.npeCovMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeCovMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 250)
        Me.Panel1.Size = New System.Drawing.Size(453, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(365, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(284, 3)
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'tabSmartButton
        '
        Me.tabSmartButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabSmartButton.Controls.Add(Me.tabConfiguration)
        Me.tabSmartButton.Controls.Add(Me.tabShortStackProps)
        Me.tabSmartButton.Location = New System.Drawing.Point(12, 12)
        Me.tabSmartButton.Name = "tabSmartButton"
        Me.tabSmartButton.SelectedIndex = 0
        Me.tabSmartButton.Size = New System.Drawing.Size(429, 232)
        Me.tabSmartButton.TabIndex = 1
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.BooleanPropertyEditor2)
        Me.tabConfiguration.Controls.Add(Me.BooleanPropertyEditor4)
        Me.tabConfiguration.Controls.Add(Me.BooleanPropertyEditor1)
        Me.tabConfiguration.Controls.Add(Me.npeSetpointMax)
        Me.tabConfiguration.Controls.Add(Me.BooleanPropertyEditor3)
        Me.tabConfiguration.Controls.Add(Me.npeSetpointMin)
        Me.tabConfiguration.Controls.Add(Me.npeOffset)
        Me.tabConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfiguration.Size = New System.Drawing.Size(421, 206)
        Me.tabConfiguration.TabIndex = 2
        Me.tabConfiguration.Text = "Configuration"
        Me.tabConfiguration.UseVisualStyleBackColor = True
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(7, 97)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "Options/Value(0)"
        Me.BooleanPropertyEditor2.PropertyName = "Digital input 1 reverse action"
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor2.TabIndex = 9
        '
        'BooleanPropertyEditor4
        '
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(7, 147)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "Options/Value(2)"
        Me.BooleanPropertyEditor4.PropertyName = "Digital input 3 reverse action"
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor4.TabIndex = 11
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(7, 172)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "Options/Value(3)"
        Me.BooleanPropertyEditor1.PropertyName = "Digital input 4 reverse action"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor1.TabIndex = 8
        '
        'npeSetpointMax
        '
        Me.npeSetpointMax.Location = New System.Drawing.Point(7, 69)
        Me.npeSetpointMax.MaximumValue = 10.0R
        Me.npeSetpointMax.MinimumValue = 0R
        Me.npeSetpointMax.Name = "npeSetpointMax"
        Me.npeSetpointMax.ObjectQuery = "SetpointMaxValue"
        Me.npeSetpointMax.PropertyName = "Setpoint max range:"
        Me.npeSetpointMax.Size = New System.Drawing.Size(406, 23)
        Me.npeSetpointMax.TabIndex = 7
        Me.npeSetpointMax.UnitsChangeable = False
        '
        'BooleanPropertyEditor3
        '
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(7, 122)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "Options/Value(1)"
        Me.BooleanPropertyEditor3.PropertyName = "Digital input 2 reverse action"
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor3.TabIndex = 10
        '
        'npeSetpointMin
        '
        Me.npeSetpointMin.Location = New System.Drawing.Point(7, 42)
        Me.npeSetpointMin.MaximumValue = 0R
        Me.npeSetpointMin.MinimumValue = -10R
        Me.npeSetpointMin.Name = "npeSetpointMin"
        Me.npeSetpointMin.ObjectQuery = "SetpointMinValue"
        Me.npeSetpointMin.PropertyName = "Setpoint min range:"
        Me.npeSetpointMin.Size = New System.Drawing.Size(406, 23)
        Me.npeSetpointMin.TabIndex = 6
        Me.npeSetpointMin.UnitsChangeable = False
        '
        'npeOffset
        '
        Me.npeOffset.Location = New System.Drawing.Point(7, 15)
        Me.npeOffset.MaximumValue = 3.4028234663852886E+38R
        Me.npeOffset.MinimumValue = -3.4028234663852886E+38R
        Me.npeOffset.Name = "npeOffset"
        Me.npeOffset.ObjectQuery = "Offset"
        Me.npeOffset.PropertyName = "Temperature offset:"
        Me.npeOffset.RangeVisible = False
        Me.npeOffset.Size = New System.Drawing.Size(406, 23)
        Me.npeOffset.TabIndex = 1
        Me.npeOffset.UnitsChangeable = False
        '
        'tabShortStackProps
        '
        Me.tabShortStackProps.Controls.Add(Me.ogbSmartButtonProps)
        Me.tabShortStackProps.Location = New System.Drawing.Point(4, 22)
        Me.tabShortStackProps.Name = "tabShortStackProps"
        Me.tabShortStackProps.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShortStackProps.Size = New System.Drawing.Size(421, 203)
        Me.tabShortStackProps.TabIndex = 1
        Me.tabShortStackProps.Text = "LonWorks Properties"
        Me.tabShortStackProps.UseVisualStyleBackColor = True
        '
        'ogbSmartButtonProps
        '
        Me.ogbSmartButtonProps.Controls.Add(Me.npeCovMinSendTime)
        Me.ogbSmartButtonProps.Controls.Add(Me.npeCovMaxSendTime)
        Me.ogbSmartButtonProps.Location = New System.Drawing.Point(7, 14)
        Me.ogbSmartButtonProps.Name = "ogbSmartButtonProps"
        Me.ogbSmartButtonProps.Size = New System.Drawing.Size(405, 82)
        Me.ogbSmartButtonProps.TabIndex = 3
        Me.ogbSmartButtonProps.TabStop = False
        '
        'npeCovMinSendTime
        '
        Me.npeCovMinSendTime.BackColor = System.Drawing.Color.Transparent
        Me.npeCovMinSendTime.CustomUnits = "s"
        Me.npeCovMinSendTime.Location = New System.Drawing.Point(11, 20)
        Me.npeCovMinSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMinSendTime.MaximumValue = 6553.5R
        Me.npeCovMinSendTime.MinimumValue = 0R
        Me.npeCovMinSendTime.Name = "npeCovMinSendTime"
        Me.npeCovMinSendTime.ObjectQuery = "CovMinSendTime"
        Me.npeCovMinSendTime.PropertyName = "Min send time:"
        Me.npeCovMinSendTime.Size = New System.Drawing.Size(363, 25)
        Me.npeCovMinSendTime.TabIndex = 61
        Me.npeCovMinSendTime.UnitsChangeable = False
        '
        'npeCovMaxSendTime
        '
        Me.npeCovMaxSendTime.BackColor = System.Drawing.Color.Transparent
        Me.npeCovMaxSendTime.CustomUnits = "s"
        Me.npeCovMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.npeCovMaxSendTime.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.npeCovMaxSendTime.MaximumValue = 6553.5R
        Me.npeCovMaxSendTime.MinimumValue = 0R
        Me.npeCovMaxSendTime.Name = "npeCovMaxSendTime"
        Me.npeCovMaxSendTime.ObjectQuery = "CovPeriod"
        Me.npeCovMaxSendTime.PropertyName = "Max send time:"
        Me.npeCovMaxSendTime.Size = New System.Drawing.Size(363, 25)
        Me.npeCovMaxSendTime.TabIndex = 62
        Me.npeCovMaxSendTime.UnitsChangeable = False
        '
        'ShortStackSmartButtonConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(453, 288)
        Me.Controls.Add(Me.tabSmartButton)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "0")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Name = "ShortStackSmartButtonConfiguration"
        Me.Controls.SetChildIndex(Me.tabSmartButton, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.tabSmartButton.ResumeLayout(False)
        Me.tabConfiguration.ResumeLayout(False)
        CType(Me.npeSetpointMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeSetpointMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabShortStackProps.ResumeLayout(False)
        CType(Me.ogbSmartButtonProps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ogbSmartButtonProps.ResumeLayout(False)
        CType(Me.npeCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents tabSmartButton As System.Windows.Forms.TabControl
    Friend WithEvents tabShortStackProps As System.Windows.Forms.TabPage
    Friend WithEvents ogbSmartButtonProps As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovMaxSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents npeOffset As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeSetpointMax As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeSetpointMin As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor4 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor3 As Braretix.Network.Win.BooleanPropertyEditor

End Class
End Namespace
