Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Options
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.chkCompileEvenOverPendingTasks = New System.Windows.Forms.CheckBox
        Me.chkUpdateOutgoingTagName = New System.Windows.Forms.CheckBox
        Me.nupNumberUndoLevels = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.nudNumberOfRecentProjets = New System.Windows.Forms.NumericUpDown
        Me.nudNumberOfRecentFormats = New System.Windows.Forms.NumericUpDown
        Me.chkUseBackgroundCompiler = New System.Windows.Forms.CheckBox
        Me.chkUpdateProjectNameWhenExporting = New System.Windows.Forms.CheckBox
        Me.chkAutoSaveProject = New System.Windows.Forms.CheckBox
        Me.chkOpenAllDocuments = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboRenumberWorkOfflineOption = New System.Windows.Forms.ComboBox
        Me.cboMeasurementSystem = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblRenumberWorkOfflineOption = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.chkAddNvPrefix = New System.Windows.Forms.CheckBox
        Me.chkRenameNv = New System.Windows.Forms.CheckBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.btnPageSize = New System.Windows.Forms.Button
        Me.chkDisplayErrorTooltips = New System.Windows.Forms.CheckBox
        Me.chkDisplayFarDebug = New System.Windows.Forms.CheckBox
        Me.chkClearDebugValues = New System.Windows.Forms.CheckBox
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.nupNumberUndoLevels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumberOfRecentProjets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumberOfRecentFormats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 442)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(531, 55)
        Me.Panel1.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(311, 12)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(419, 12)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(11, 10, 11, 0)
        Me.Panel2.Size = New System.Drawing.Size(531, 442)
        Me.Panel2.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(11, 10)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(509, 432)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkCompileEvenOverPendingTasks)
        Me.TabPage1.Controls.Add(Me.chkUpdateOutgoingTagName)
        Me.TabPage1.Controls.Add(Me.nupNumberUndoLevels)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.nudNumberOfRecentProjets)
        Me.TabPage1.Controls.Add(Me.nudNumberOfRecentFormats)
        Me.TabPage1.Controls.Add(Me.chkUseBackgroundCompiler)
        Me.TabPage1.Controls.Add(Me.chkUpdateProjectNameWhenExporting)
        Me.TabPage1.Controls.Add(Me.chkAutoSaveProject)
        Me.TabPage1.Controls.Add(Me.chkOpenAllDocuments)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.cboRenumberWorkOfflineOption)
        Me.TabPage1.Controls.Add(Me.cboMeasurementSystem)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.lblRenumberWorkOfflineOption)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(501, 403)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'chkCompileEvenOverPendingTasks
        '
        Me.chkCompileEvenOverPendingTasks.AutoSize = True
        Me.chkCompileEvenOverPendingTasks.Location = New System.Drawing.Point(22, 346)
        Me.chkCompileEvenOverPendingTasks.Margin = New System.Windows.Forms.Padding(4)
        Me.chkCompileEvenOverPendingTasks.Name = "chkCompileEvenOverPendingTasks"
        Me.chkCompileEvenOverPendingTasks.Size = New System.Drawing.Size(358, 21)
        Me.chkCompileEvenOverPendingTasks.TabIndex = 16
        Me.chkCompileEvenOverPendingTasks.Text = "Suppress warning when sending project while tasks are still pending"
        Me.chkCompileEvenOverPendingTasks.UseVisualStyleBackColor = True
        '
        'chkUpdateOutgoingTagName
        '
        Me.chkUpdateOutgoingTagName.AutoSize = True
        Me.chkUpdateOutgoingTagName.Location = New System.Drawing.Point(22, 290)
        Me.chkUpdateOutgoingTagName.Margin = New System.Windows.Forms.Padding(4)
        Me.chkUpdateOutgoingTagName.Name = "chkUpdateOutgoingTagName"
        Me.chkUpdateOutgoingTagName.Size = New System.Drawing.Size(285, 21)
        Me.chkUpdateOutgoingTagName.TabIndex = 11
        Me.chkUpdateOutgoingTagName.Text = "Assign tag name to linked reference hub"
        Me.chkUpdateOutgoingTagName.UseVisualStyleBackColor = True
        '
        'nupNumberUndoLevels
        '
        Me.nupNumberUndoLevels.Location = New System.Drawing.Point(237, 121)
        Me.nupNumberUndoLevels.Margin = New System.Windows.Forms.Padding(4)
        Me.nupNumberUndoLevels.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nupNumberUndoLevels.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nupNumberUndoLevels.Name = "nupNumberUndoLevels"
        Me.nupNumberUndoLevels.Size = New System.Drawing.Size(161, 22)
        Me.nupNumberUndoLevels.TabIndex = 7
        Me.nupNumberUndoLevels.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(19, 124)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(154, 17)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Number of undo levels:"
        '
        'nudNumberOfRecentProjets
        '
        Me.nudNumberOfRecentProjets.Location = New System.Drawing.Point(237, 89)
        Me.nudNumberOfRecentProjets.Margin = New System.Windows.Forms.Padding(4)
        Me.nudNumberOfRecentProjets.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudNumberOfRecentProjets.Name = "nudNumberOfRecentProjets"
        Me.nudNumberOfRecentProjets.Size = New System.Drawing.Size(161, 22)
        Me.nudNumberOfRecentProjets.TabIndex = 5
        '
        'nudNumberOfRecentFormats
        '
        Me.nudNumberOfRecentFormats.Location = New System.Drawing.Point(237, 57)
        Me.nudNumberOfRecentFormats.Margin = New System.Windows.Forms.Padding(4)
        Me.nudNumberOfRecentFormats.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudNumberOfRecentFormats.Name = "nudNumberOfRecentFormats"
        Me.nudNumberOfRecentFormats.Size = New System.Drawing.Size(161, 22)
        Me.nudNumberOfRecentFormats.TabIndex = 3
        '
        'chkUseBackgroundCompiler
        '
        Me.chkUseBackgroundCompiler.AutoSize = True
        Me.chkUseBackgroundCompiler.Location = New System.Drawing.Point(22, 318)
        Me.chkUseBackgroundCompiler.Margin = New System.Windows.Forms.Padding(4)
        Me.chkUseBackgroundCompiler.Name = "chkUseBackgroundCompiler"
        Me.chkUseBackgroundCompiler.Size = New System.Drawing.Size(255, 21)
        Me.chkUseBackgroundCompiler.TabIndex = 15
        Me.chkUseBackgroundCompiler.Text = "Show compilation errors in real-time"
        Me.chkUseBackgroundCompiler.UseVisualStyleBackColor = True
        '
        'chkUpdateProjectNameWhenExporting
        '
        Me.chkUpdateProjectNameWhenExporting.AutoSize = True
        Me.chkUpdateProjectNameWhenExporting.Location = New System.Drawing.Point(22, 261)
        Me.chkUpdateProjectNameWhenExporting.Margin = New System.Windows.Forms.Padding(4)
        Me.chkUpdateProjectNameWhenExporting.Name = "chkUpdateProjectNameWhenExporting"
        Me.chkUpdateProjectNameWhenExporting.Size = New System.Drawing.Size(326, 21)
        Me.chkUpdateProjectNameWhenExporting.TabIndex = 10
        Me.chkUpdateProjectNameWhenExporting.Text = "Project name follows the name of exported files"
        Me.chkUpdateProjectNameWhenExporting.UseVisualStyleBackColor = True
        '
        'chkAutoSaveProject
        '
        Me.chkAutoSaveProject.AutoSize = True
        Me.chkAutoSaveProject.Location = New System.Drawing.Point(22, 233)
        Me.chkAutoSaveProject.Margin = New System.Windows.Forms.Padding(4)
        Me.chkAutoSaveProject.Name = "chkAutoSaveProject"
        Me.chkAutoSaveProject.Size = New System.Drawing.Size(405, 21)
        Me.chkAutoSaveProject.TabIndex = 9
        Me.chkAutoSaveProject.Text = "Automatically save project when sending code to the device"
        Me.chkAutoSaveProject.UseVisualStyleBackColor = True
        '
        'chkOpenAllDocuments
        '
        Me.chkOpenAllDocuments.AutoSize = True
        Me.chkOpenAllDocuments.Location = New System.Drawing.Point(22, 205)
        Me.chkOpenAllDocuments.Margin = New System.Windows.Forms.Padding(4)
        Me.chkOpenAllDocuments.Name = "chkOpenAllDocuments"
        Me.chkOpenAllDocuments.Size = New System.Drawing.Size(307, 21)
        Me.chkOpenAllDocuments.TabIndex = 8
        Me.chkOpenAllDocuments.Text = "Open all documents when opening a project"
        Me.chkOpenAllDocuments.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 91)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(176, 17)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Number of recent projects:"
        '
        'cboRenumberWorkOfflineOption
        '
        Me.cboRenumberWorkOfflineOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRenumberWorkOfflineOption.FormattingEnabled = True
        Me.cboRenumberWorkOfflineOption.Location = New System.Drawing.Point(237, 153)
        Me.cboRenumberWorkOfflineOption.Margin = New System.Windows.Forms.Padding(4)
        Me.cboRenumberWorkOfflineOption.Name = "cboRenumberWorkOfflineOption"
        Me.cboRenumberWorkOfflineOption.Size = New System.Drawing.Size(160, 24)
        Me.cboRenumberWorkOfflineOption.TabIndex = 1
        '
        'cboMeasurementSystem
        '
        Me.cboMeasurementSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMeasurementSystem.FormattingEnabled = True
        Me.cboMeasurementSystem.Items.AddRange(New Object() {"Metric", "US"})
        Me.cboMeasurementSystem.Location = New System.Drawing.Point(237, 23)
        Me.cboMeasurementSystem.Margin = New System.Windows.Forms.Padding(4)
        Me.cboMeasurementSystem.Name = "cboMeasurementSystem"
        Me.cboMeasurementSystem.Size = New System.Drawing.Size(160, 24)
        Me.cboMeasurementSystem.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 59)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(173, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Number of recent formats:"
        '
        'lblRenumberWorkOfflineOption
        '
        Me.lblRenumberWorkOfflineOption.AutoSize = True
        Me.lblRenumberWorkOfflineOption.Location = New System.Drawing.Point(19, 157)
        Me.lblRenumberWorkOfflineOption.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRenumberWorkOfflineOption.Name = "lblRenumberWorkOfflineOption"
        Me.lblRenumberWorkOfflineOption.Size = New System.Drawing.Size(202, 17)
        Me.lblRenumberWorkOfflineOption.TabIndex = 0
        Me.lblRenumberWorkOfflineOption.Text = "Ensure offline renumbering:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 27)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(195, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Default measurement system:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkAddNvPrefix)
        Me.TabPage2.Controls.Add(Me.chkRenameNv)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Size = New System.Drawing.Size(501, 403)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Network"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkAddNvPrefix
        '
        Me.chkAddNvPrefix.AutoSize = True
        Me.chkAddNvPrefix.Location = New System.Drawing.Point(45, 54)
        Me.chkAddNvPrefix.Margin = New System.Windows.Forms.Padding(4)
        Me.chkAddNvPrefix.Name = "chkAddNvPrefix"
        Me.chkAddNvPrefix.Size = New System.Drawing.Size(321, 21)
        Me.chkAddNvPrefix.TabIndex = 19
        Me.chkAddNvPrefix.Text = "Add nvi or nvo prefix to network variable name"
        Me.chkAddNvPrefix.UseVisualStyleBackColor = True
        '
        'chkRenameNv
        '
        Me.chkRenameNv.AutoSize = True
        Me.chkRenameNv.Location = New System.Drawing.Point(19, 27)
        Me.chkRenameNv.Margin = New System.Windows.Forms.Padding(4)
        Me.chkRenameNv.Name = "chkRenameNv"
        Me.chkRenameNv.Size = New System.Drawing.Size(459, 21)
        Me.chkRenameNv.TabIndex = 18
        Me.chkRenameNv.Text = "Automatically rename network variable when changing a block name"
        Me.chkRenameNv.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnPageSize)
        Me.TabPage3.Controls.Add(Me.chkDisplayErrorTooltips)
        Me.TabPage3.Controls.Add(Me.chkDisplayFarDebug)
        Me.TabPage3.Controls.Add(Me.chkClearDebugValues)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(501, 403)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "View"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnPageSize
        '
        Me.btnPageSize.Location = New System.Drawing.Point(19, 121)
        Me.btnPageSize.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnPageSize.Name = "btnPageSize"
        Me.btnPageSize.Size = New System.Drawing.Size(153, 30)
        Me.btnPageSize.TabIndex = 18
        Me.btnPageSize.Text = "Default Page Size..."
        Me.btnPageSize.UseVisualStyleBackColor = True
        '
        'chkDisplayErrorTooltips
        '
        Me.chkDisplayErrorTooltips.AutoSize = True
        Me.chkDisplayErrorTooltips.Location = New System.Drawing.Point(19, 84)
        Me.chkDisplayErrorTooltips.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDisplayErrorTooltips.Name = "chkDisplayErrorTooltips"
        Me.chkDisplayErrorTooltips.Size = New System.Drawing.Size(306, 21)
        Me.chkDisplayErrorTooltips.TabIndex = 17
        Me.chkDisplayErrorTooltips.Text = "Display error tooltips on programming sheet"
        Me.chkDisplayErrorTooltips.UseVisualStyleBackColor = True
        '
        'chkDisplayFarDebug
        '
        Me.chkDisplayFarDebug.AutoSize = True
        Me.chkDisplayFarDebug.Location = New System.Drawing.Point(19, 55)
        Me.chkDisplayFarDebug.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDisplayFarDebug.Name = "chkDisplayFarDebug"
        Me.chkDisplayFarDebug.Size = New System.Drawing.Size(227, 21)
        Me.chkDisplayFarDebug.TabIndex = 16
        Me.chkDisplayFarDebug.Text = "Display debug values on inputs"
        Me.chkDisplayFarDebug.UseVisualStyleBackColor = True
        '
        'chkClearDebugValues
        '
        Me.chkClearDebugValues.AutoSize = True
        Me.chkClearDebugValues.Location = New System.Drawing.Point(19, 27)
        Me.chkClearDebugValues.Margin = New System.Windows.Forms.Padding(4)
        Me.chkClearDebugValues.Name = "chkClearDebugValues"
        Me.chkClearDebugValues.Size = New System.Drawing.Size(329, 21)
        Me.chkClearDebugValues.TabIndex = 15
        Me.chkClearDebugValues.Text = "Clear debug values when debugging is stopped"
        Me.chkClearDebugValues.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'Options
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(531, 497)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "544")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Options"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.nupNumberUndoLevels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumberOfRecentProjets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumberOfRecentFormats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents cboMeasurementSystem As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkOpenAllDocuments As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoSaveProject As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateProjectNameWhenExporting As System.Windows.Forms.CheckBox
    Friend WithEvents nudNumberOfRecentFormats As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudNumberOfRecentProjets As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nupNumberUndoLevels As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkUpdateOutgoingTagName As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseBackgroundCompiler As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents chkAddNvPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents chkRenameNv As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayErrorTooltips As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayFarDebug As System.Windows.Forms.CheckBox
    Friend WithEvents chkClearDebugValues As System.Windows.Forms.CheckBox
    Friend WithEvents btnPageSize As System.Windows.Forms.Button
    Friend WithEvents chkCompileEvenOverPendingTasks As System.Windows.Forms.CheckBox
    Friend WithEvents cboRenumberWorkOfflineOption As System.Windows.Forms.ComboBox
    Friend WithEvents lblRenumberWorkOfflineOption As System.Windows.Forms.Label
End Class
End Namespace
