Namespace UIPlatforms.TemplateManagement
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectTemplateForm
    Inherits Braretix.Win.Forms.ScalableForm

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
        Me.components = New System.ComponentModel.Container
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenFileLocation")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("SelectContextualMenu")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OpenFileLocation")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Import")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Import")
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblSelectTemplate = New System.Windows.Forms.Label
        Me.m_TreeView = New Infragistics.Win.UltraWinTree.UltraTree
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.SelectTemplateForm_Fill_Panel = New Infragistics.Win.Misc.UltraPanel
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.ofdImportTemplate = New System.Windows.Forms.OpenFileDialog
        CType(Me.m_TreeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SelectTemplateForm_Fill_Panel.ClientArea.SuspendLayout()
        Me.SelectTemplateForm_Fill_Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(246, 225)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(327, 225)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblSelectTemplate
        '
        Me.lblSelectTemplate.AutoSize = True
        Me.lblSelectTemplate.Location = New System.Drawing.Point(9, 13)
        Me.lblSelectTemplate.Name = "lblSelectTemplate"
        Me.lblSelectTemplate.Size = New System.Drawing.Size(92, 13)
        Me.lblSelectTemplate.TabIndex = 5
        Me.lblSelectTemplate.Text = "Select a template:"
        '
        'm_TreeView
        '
        Me.m_TreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.m_TreeView.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.m_TreeView.Location = New System.Drawing.Point(12, 29)
        Me.m_TreeView.Name = "m_TreeView"
        Me.m_TreeView.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        Me.m_TreeView.Size = New System.Drawing.Size(390, 190)
        Me.m_TreeView.TabIndex = 6
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 0
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(Braretix.Win.Forms.ScalableForm)
        Me.utmMain.ShowFullMenusDelay = 500
        ButtonTool1.SharedPropsInternal.Caption = "Open File Location..."
        PopupMenuTool1.SharedPropsInternal.Caption = "PopupMenuTool1"
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool4, ButtonTool5})
        ButtonTool2.SharedPropsInternal.Caption = "Import..."
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, PopupMenuTool1, ButtonTool2})
        '
        'SelectTemplateForm_Fill_Panel
        '
        Me.SelectTemplateForm_Fill_Panel.ClientArea.Controls.Add(Me.m_TreeView)
        Me.SelectTemplateForm_Fill_Panel.ClientArea.Controls.Add(Me.lblSelectTemplate)
        Me.SelectTemplateForm_Fill_Panel.ClientArea.Controls.Add(Me.btnCancel)
        Me.SelectTemplateForm_Fill_Panel.ClientArea.Controls.Add(Me.btnOk)
        Me.SelectTemplateForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.SelectTemplateForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectTemplateForm_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.SelectTemplateForm_Fill_Panel.Name = "SelectTemplateForm_Fill_Panel"
        Me.SelectTemplateForm_Fill_Panel.Size = New System.Drawing.Size(414, 260)
        Me.SelectTemplateForm_Fill_Panel.TabIndex = 0
        '
        '_SelectTemplateForm_Toolbars_Dock_Area_Left
        '
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.Name = "_SelectTemplateForm_Toolbars_Dock_Area_Left"
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 260)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_SelectTemplateForm_Toolbars_Dock_Area_Right
        '
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(414, 0)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.Name = "_SelectTemplateForm_Toolbars_Dock_Area_Right"
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 260)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_SelectTemplateForm_Toolbars_Dock_Area_Top
        '
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.Name = "_SelectTemplateForm_Toolbars_Dock_Area_Top"
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(414, 0)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_SelectTemplateForm_Toolbars_Dock_Area_Bottom
        '
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 260)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.Name = "_SelectTemplateForm_Toolbars_Dock_Area_Bottom"
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(414, 0)
        Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'SelectTemplateForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(414, 260)
        Me.Controls.Add(Me.SelectTemplateForm_Fill_Panel)
        Me.Controls.Add(Me._SelectTemplateForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._SelectTemplateForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._SelectTemplateForm_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._SelectTemplateForm_Toolbars_Dock_Area_Top)
        Me.Name = "SelectTemplateForm"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select template"
        CType(Me.m_TreeView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SelectTemplateForm_Fill_Panel.ClientArea.ResumeLayout(False)
        Me.SelectTemplateForm_Fill_Panel.ClientArea.PerformLayout()
        Me.SelectTemplateForm_Fill_Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSelectTemplate As System.Windows.Forms.Label
    Friend WithEvents m_TreeView As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents SelectTemplateForm_Fill_Panel As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents _SelectTemplateForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SelectTemplateForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SelectTemplateForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SelectTemplateForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents ofdImportTemplate As System.Windows.Forms.OpenFileDialog
End Class
End Namespace
