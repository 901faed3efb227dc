Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VavDamperConfiguration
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
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.pnlSettings = New System.Windows.Forms.Panel()
        Me.gbInitialisation = New System.Windows.Forms.GroupBox()
        Me.btnDamperInit = New System.Windows.Forms.Button()
        Me.veDamperType = New Braretix.Network.Win.Lon.ValueEditor()
        Me.gbConfiguration = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.veDriveTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veDamperResponse = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veOnInitResync = New Braretix.Network.Win.Lon.ValueEditor()
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ObjectPanel1 = New Braretix.Network.Win.ObjectPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.veMinSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veMaxSendTime = New Braretix.Network.Win.Lon.ValueEditor()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.tabResourcesViewer = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ValueEditor1 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.ValueEditor2 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.pnlSettings.SuspendLayout()
        Me.gbInitialisation.SuspendLayout()
        CType(Me.veDamperType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbConfiguration.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.veDriveTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veDamperResponse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veOnInitResync, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.ObjectPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.veMinSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veMaxSendTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.objPanel.SuspendLayout()
        CType(Me.tabResourcesViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabResourcesViewer.SuspendLayout()
        CType(Me.ValueEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValueEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.pnlSettings)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(1, 23)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Padding = New System.Windows.Forms.Padding(8)
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(443, 230)
        '
        'pnlSettings
        '
        Me.pnlSettings.BackColor = System.Drawing.Color.Transparent
        Me.pnlSettings.Controls.Add(Me.gbInitialisation)
        Me.pnlSettings.Controls.Add(Me.veDamperType)
        Me.pnlSettings.Controls.Add(Me.gbConfiguration)
        Me.pnlSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSettings.Location = New System.Drawing.Point(8, 8)
        Me.pnlSettings.Margin = New System.Windows.Forms.Padding(8)
        Me.pnlSettings.Name = "pnlSettings"
        Me.pnlSettings.Padding = New System.Windows.Forms.Padding(8)
        Me.pnlSettings.Size = New System.Drawing.Size(427, 214)
        Me.pnlSettings.TabIndex = 0
        '
        'gbInitialisation
        '
        Me.gbInitialisation.BackColor = System.Drawing.Color.Transparent
        Me.gbInitialisation.Controls.Add(Me.btnDamperInit)
        Me.gbInitialisation.Location = New System.Drawing.Point(3, 31)
        Me.gbInitialisation.Margin = New System.Windows.Forms.Padding(8)
        Me.gbInitialisation.Name = "gbInitialisation"
        Me.gbInitialisation.Padding = New System.Windows.Forms.Padding(8)
        Me.gbInitialisation.Size = New System.Drawing.Size(414, 65)
        Me.gbInitialisation.TabIndex = 1
        Me.gbInitialisation.TabStop = False
        Me.gbInitialisation.Text = "Initialisation"
        '
        'btnDamperInit
        '
        Me.btnDamperInit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDamperInit.Location = New System.Drawing.Point(11, 23)
        Me.btnDamperInit.Margin = New System.Windows.Forms.Padding(8)
        Me.btnDamperInit.Name = "btnDamperInit"
        Me.btnDamperInit.Size = New System.Drawing.Size(150, 26)
        Me.btnDamperInit.TabIndex = 0
        Me.btnDamperInit.Text = "Initialize Damper... "
        Me.btnDamperInit.UseVisualStyleBackColor = True
        '
        'veDamperType
        '
        Me.veDamperType.AllowComboEditing = False
        Me.veDamperType.CustomEnumEnabled = True
        ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.AllModes
        ValueEditorItem1.DisplayName = "Internal"
        ValueEditorItem1.MemberName = "Internal"
        ValueEditorItem1.NumericValue = 0R
        ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.AllModes
        ValueEditorItem2.DisplayName = "External"
        ValueEditorItem2.MemberName = "External"
        ValueEditorItem2.NumericValue = 1R
        Me.veDamperType.CustomEnumItems.Add(ValueEditorItem1)
        Me.veDamperType.CustomEnumItems.Add(ValueEditorItem2)
        Me.veDamperType.EditorLeft = 118
        Me.veDamperType.EditorSize = New System.Drawing.Size(172, 20)
        Me.veDamperType.FieldName = "Damper type:"
        Me.veDamperType.Location = New System.Drawing.Point(3, 3)
        Me.veDamperType.Margin = New System.Windows.Forms.Padding(8)
        Me.veDamperType.Name = "veDamperType"
        Me.veDamperType.ObjectQuery = "ExternalDamper"
        Me.veDamperType.RangeVisible = False
        Me.veDamperType.Size = New System.Drawing.Size(396, 22)
        Me.veDamperType.TabIndex = 0
        Me.veDamperType.UnitsVisible = False
        '
        'gbConfiguration
        '
        Me.gbConfiguration.BackColor = System.Drawing.Color.Transparent
        Me.gbConfiguration.Controls.Add(Me.FlowLayoutPanel1)
        Me.gbConfiguration.Location = New System.Drawing.Point(3, 99)
        Me.gbConfiguration.Margin = New System.Windows.Forms.Padding(8)
        Me.gbConfiguration.Name = "gbConfiguration"
        Me.gbConfiguration.Padding = New System.Windows.Forms.Padding(8)
        Me.gbConfiguration.Size = New System.Drawing.Size(414, 111)
        Me.gbConfiguration.TabIndex = 2
        Me.gbConfiguration.TabStop = False
        Me.gbConfiguration.Text = "Configuration"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.veDriveTime)
        Me.FlowLayoutPanel1.Controls.Add(Me.veDamperResponse)
        Me.FlowLayoutPanel1.Controls.Add(Me.veOnInitResync)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(8, 21)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(8)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(398, 82)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'veDriveTime
        '
        Me.veDriveTime.AllowComboEditing = False
        Me.veDriveTime.CustomUnits = "seconds"
        Me.veDriveTime.EditorLeft = 110
        Me.veDriveTime.EditorSize = New System.Drawing.Size(100, 20)
        Me.veDriveTime.FieldName = "Drive time:"
        Me.veDriveTime.Location = New System.Drawing.Point(3, 3)
        Me.veDriveTime.MaximumValue = 150.0R
        Me.veDriveTime.MinimumValue = 45.0R
        Me.veDriveTime.Name = "veDriveTime"
        Me.veDriveTime.NumericScaling = 0.1R
        Me.veDriveTime.ObjectQuery = "DriveTime"
        Me.veDriveTime.Size = New System.Drawing.Size(385, 22)
        Me.veDriveTime.TabIndex = 0
        '
        'veDamperResponse
        '
        Me.veDamperResponse.AllowComboEditing = False
        Me.veDamperResponse.EditorLeft = 110
        Me.veDamperResponse.EditorSize = New System.Drawing.Size(100, 20)
        Me.veDamperResponse.FieldName = "Damper response:"
        Me.veDamperResponse.Location = New System.Drawing.Point(3, 31)
        Me.veDamperResponse.MaximumValue = 100.0R
        Me.veDamperResponse.MinimumValue = 0.005R
        Me.veDamperResponse.Name = "veDamperResponse"
        Me.veDamperResponse.ObjectQuery = "DamperResponse"
        Me.veDamperResponse.Size = New System.Drawing.Size(385, 22)
        Me.veDamperResponse.TabIndex = 1
        '
        'veOnInitResync
        '
        Me.veOnInitResync.AllowComboEditing = False
        Me.veOnInitResync.CustomEnumEnabled = True
        ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.AllModes
        ValueEditorItem3.DisplayName = "Clockwise"
        ValueEditorItem3.MemberName = "Direct"
        ValueEditorItem3.NumericValue = 0R
        ValueEditorItem4.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.AllModes
        ValueEditorItem4.DisplayName = "Counterclockwise"
        ValueEditorItem4.MemberName = "Reverse"
        ValueEditorItem4.NumericValue = 1R
        Me.veOnInitResync.CustomEnumItems.Add(ValueEditorItem3)
        Me.veOnInitResync.CustomEnumItems.Add(ValueEditorItem4)
        Me.veOnInitResync.EditorLeft = 110
        Me.veOnInitResync.EditorSize = New System.Drawing.Size(100, 20)
        Me.veOnInitResync.FieldName = "Direction:"
        Me.veOnInitResync.Location = New System.Drawing.Point(3, 59)
        Me.veOnInitResync.Name = "veOnInitResync"
        Me.veOnInitResync.ObjectQuery = "Direction"
        Me.veOnInitResync.RangeVisible = False
        Me.veOnInitResync.Size = New System.Drawing.Size(232, 22)
        Me.veOnInitResync.TabIndex = 2
        Me.veOnInitResync.UnitsVisible = False
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.ObjectPanel1)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(443, 230)
        '
        'ObjectPanel1
        '
        Me.ObjectPanel1.BackColor = System.Drawing.Color.Transparent
        Me.ObjectPanel1.Controls.Add(Me.GroupBox1)
        Me.ObjectPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ObjectPanel1.Name = "ObjectPanel1"
        Me.ObjectPanel1.Padding = New System.Windows.Forms.Padding(8)
        Me.ObjectPanel1.Size = New System.Drawing.Size(443, 230)
        Me.ObjectPanel1.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.veMinSendTime)
        Me.GroupBox1.Controls.Add(Me.veMaxSendTime)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox1.Size = New System.Drawing.Size(427, 214)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "nvoDamperPos"
        '
        'veMinSendTime
        '
        Me.veMinSendTime.AllowComboEditing = False
        Me.veMinSendTime.EditorLeft = 110
        Me.veMinSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veMinSendTime.FieldName = "Min send time:"
        Me.veMinSendTime.Location = New System.Drawing.Point(11, 19)
        Me.veMinSendTime.MinimumValue = 0.0R
        Me.veMinSendTime.Name = "veMinSendTime"
        Me.veMinSendTime.ObjectQuery = "MinSendTime"
        Me.veMinSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veMinSendTime.TabIndex = 0
        '
        'veMaxSendTime
        '
        Me.veMaxSendTime.AllowComboEditing = False
        Me.veMaxSendTime.EditorLeft = 110
        Me.veMaxSendTime.EditorSize = New System.Drawing.Size(70, 20)
        Me.veMaxSendTime.FieldName = "Max send time:"
        Me.veMaxSendTime.Location = New System.Drawing.Point(11, 47)
        Me.veMaxSendTime.MinimumValue = 0.0R
        Me.veMaxSendTime.Name = "veMaxSendTime"
        Me.veMaxSendTime.ObjectQuery = "MaxSendTime"
        Me.veMaxSendTime.Size = New System.Drawing.Size(302, 22)
        Me.veMaxSendTime.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(288, 10)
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
        Me.btnCancel.Location = New System.Drawing.Point(369, 10)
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
        Me.Panel2.Location = New System.Drawing.Point(8, 264)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(447, 45)
        Me.Panel2.TabIndex = 0
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.tabResourcesViewer)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(8, 8)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(447, 256)
        Me.objPanel.TabIndex = 0
        '
        'tabResourcesViewer
        '
        Me.tabResourcesViewer.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabResourcesViewer.Controls.Add(Me.UltraTabPageControl2)
        Me.tabResourcesViewer.Controls.Add(Me.UltraTabPageControl3)
        Me.tabResourcesViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabResourcesViewer.Location = New System.Drawing.Point(0, 0)
        Me.tabResourcesViewer.Name = "tabResourcesViewer"
        Me.tabResourcesViewer.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabResourcesViewer.Size = New System.Drawing.Size(447, 256)
        Me.tabResourcesViewer.TabIndex = 0
        UltraTab1.TabPage = Me.UltraTabPageControl2
        UltraTab1.Text = "Damper"
        UltraTab2.TabPage = Me.UltraTabPageControl3
        UltraTab2.Text = "Network Variable"
        Me.tabResourcesViewer.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        Me.tabResourcesViewer.TabStop = False
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(443, 230)
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(719, 224)
        '
        'ValueEditor1
        '
        Me.ValueEditor1.AllowComboEditing = False
        Me.ValueEditor1.EditorLeft = 110
        Me.ValueEditor1.EditorSize = New System.Drawing.Size(172, 20)
        Me.ValueEditor1.FieldName = "Min send time:"
        Me.ValueEditor1.Location = New System.Drawing.Point(11, 19)
        Me.ValueEditor1.MinimumValue = 0.0R
        Me.ValueEditor1.Name = "ValueEditor1"
        Me.ValueEditor1.ObjectQuery = "MinSendTime"
        Me.ValueEditor1.Size = New System.Drawing.Size(496, 22)
        Me.ValueEditor1.TabIndex = 0
        '
        'ValueEditor2
        '
        Me.ValueEditor2.AllowComboEditing = False
        Me.ValueEditor2.EditorLeft = 110
        Me.ValueEditor2.EditorSize = New System.Drawing.Size(172, 20)
        Me.ValueEditor2.FieldName = "Max send time:"
        Me.ValueEditor2.Location = New System.Drawing.Point(11, 47)
        Me.ValueEditor2.MinimumValue = 0.0R
        Me.ValueEditor2.Name = "ValueEditor2"
        Me.ValueEditor2.ObjectQuery = "MaxSendTime"
        Me.ValueEditor2.Size = New System.Drawing.Size(496, 22)
        Me.ValueEditor2.TabIndex = 1
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'VavDamperConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(463, 309)
        Me.Controls.Add(Me.objPanel)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "691")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VavDamperConfiguration"
        Me.Padding = New System.Windows.Forms.Padding(8, 8, 8, 0)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Damper Configuration"
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.pnlSettings.ResumeLayout(False)
        Me.gbInitialisation.ResumeLayout(False)
        CType(Me.veDamperType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbConfiguration.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.veDriveTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veDamperResponse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veOnInitResync, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.ObjectPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.veMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.objPanel.ResumeLayout(False)
        CType(Me.tabResourcesViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabResourcesViewer.ResumeLayout(False)
        CType(Me.ValueEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValueEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents tabResourcesViewer As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ObjectPanel1 As Braretix.Network.Win.ObjectPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents veMinSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veMaxSendTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents ValueEditor1 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents ValueEditor2 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents pnlSettings As System.Windows.Forms.Panel
    Friend WithEvents gbInitialisation As System.Windows.Forms.GroupBox
    Friend WithEvents btnDamperInit As System.Windows.Forms.Button
    Friend WithEvents veDamperType As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbConfiguration As System.Windows.Forms.GroupBox
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents veDriveTime As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veDamperResponse As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veOnInitResync As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
