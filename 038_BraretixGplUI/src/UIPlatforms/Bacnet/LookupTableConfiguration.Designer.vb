Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LookupTableConfiguration
    Inherits Network.Win.ObjectForm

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
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("utbActions")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CreateNewTable")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSingle")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RemoveSingle")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddMultiple")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SaveToFile")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportFromFile")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSingle")
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LookupTableConfiguration))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddMultiple")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RemoveSingle")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportFromFile")
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SaveToFile")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CreateNewTable")
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.Label2 = New System.Windows.Forms.Label
        Me.lbInputsRange = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.HelpProvider1 = New Win.Forms.HelpProvider
        Me.LookupTableConfiguration_Fill_Panel = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.pepValues = New Network.Win.ObjectPanel
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.utmActions = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.LookupTableConfiguration_Fill_Panel.SuspendLayout()
        CType(Me.utmActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(239, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Output value"
        '
        'lbInputsRange
        '
        Me.lbInputsRange.Location = New System.Drawing.Point(82, 31)
        Me.lbInputsRange.Name = "lbInputsRange"
        Me.lbInputsRange.Size = New System.Drawing.Size(119, 13)
        Me.lbInputsRange.TabIndex = 3
        Me.lbInputsRange.Text = "[  4 - 20 milliAmps  ]"
        Me.lbInputsRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(112, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Signal value"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(219, 245)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(300, 245)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'LookupTableConfiguration_Fill_Panel
        '
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.Label4)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.Label3)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.pepValues)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.btnOK)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.btnCancel)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.Label2)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.lbInputsRange)
        Me.LookupTableConfiguration_Fill_Panel.Controls.Add(Me.Label1)
        Me.LookupTableConfiguration_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LookupTableConfiguration_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LookupTableConfiguration_Fill_Panel.Location = New System.Drawing.Point(0, 28)
        Me.LookupTableConfiguration_Fill_Panel.Name = "LookupTableConfiguration_Fill_Panel"
        Me.LookupTableConfiguration_Fill_Panel.Size = New System.Drawing.Size(389, 278)
        Me.LookupTableConfiguration_Fill_Panel.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Entry #"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 251)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(151, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Maximum of 32 entries allowed"
        '
        'pepValues
        '
        Me.pepValues.AutoScroll = True
        Me.pepValues.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pepValues.InheritObject = False
        Me.pepValues.Location = New System.Drawing.Point(14, 53)
        Me.pepValues.Name = "pepValues"
        Me.pepValues.Size = New System.Drawing.Size(361, 186)
        Me.pepValues.TabIndex = 18
        '
        '_LookupTableConfiguration_Toolbars_Dock_Area_Left
        '
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 28)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.Name = "_LookupTableConfiguration_Toolbars_Dock_Area_Left"
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 278)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmActions
        '
        'utmActions
        '
        Me.utmActions.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
        Me.utmActions.DesignerFlags = 1
        Me.utmActions.DockWithinContainer = Me
        Me.utmActions.DockWithinContainerBaseType = GetType(Network.Win.ObjectForm)
        Me.utmActions.LockToolbars = True
        Me.utmActions.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmActions.ShowFullMenusDelay = 500
        Me.utmActions.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool6, ButtonTool10, ButtonTool11})
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.FillEntireRow = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolbar1.Settings.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.None
        UltraToolbar1.Text = "utbActions"
        Me.utmActions.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Appearance6.Image = CType(resources.GetObject("Appearance16.Image"), Object)
        ButtonTool4.SharedPropsInternal.AppearancesLarge.Appearance = Appearance6
        Appearance1.Image = CType(resources.GetObject("Appearance11.Image"), Object)
        ButtonTool4.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        ButtonTool4.SharedPropsInternal.Caption = "Add entry"
        Appearance2.Image = CType(resources.GetObject("Appearance12.Image"), Object)
        ButtonTool5.SharedPropsInternal.AppearancesSmall.Appearance = Appearance2
        ButtonTool5.SharedPropsInternal.Caption = "Set number of entries"
        Appearance3.Image = CType(resources.GetObject("Appearance13.Image"), Object)
        ButtonTool7.SharedPropsInternal.AppearancesSmall.Appearance = Appearance3
        ButtonTool7.SharedPropsInternal.Caption = "Remove entry"
        Appearance4.Image = CType(resources.GetObject("Appearance14.Image"), Object)
        ButtonTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance4
        ButtonTool8.SharedPropsInternal.Caption = "Import from file"
        Appearance5.Image = CType(resources.GetObject("Appearance15.Image"), Object)
        ButtonTool9.SharedPropsInternal.AppearancesSmall.Appearance = Appearance5
        ButtonTool9.SharedPropsInternal.Caption = "Save to file"
        Appearance7.Image = CType(resources.GetObject("Appearance17.Image"), Object)
        ButtonTool12.SharedPropsInternal.AppearancesSmall.Appearance = Appearance7
        ButtonTool12.SharedPropsInternal.Caption = "Create New Table"
        Me.utmActions.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool4, ButtonTool5, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool12})
        '
        '_LookupTableConfiguration_Toolbars_Dock_Area_Right
        '
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(389, 28)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.Name = "_LookupTableConfiguration_Toolbars_Dock_Area_Right"
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 278)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmActions
        '
        '_LookupTableConfiguration_Toolbars_Dock_Area_Top
        '
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.Name = "_LookupTableConfiguration_Toolbars_Dock_Area_Top"
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(389, 28)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmActions
        '
        '_LookupTableConfiguration_Toolbars_Dock_Area_Bottom
        '
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 306)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.Name = "_LookupTableConfiguration_Toolbars_Dock_Area_Bottom"
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(389, 0)
        Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmActions
        '
        'LookupTableConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(389, 306)
        Me.Controls.Add(Me.LookupTableConfiguration_Fill_Panel)
        Me.Controls.Add(Me._LookupTableConfiguration_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._LookupTableConfiguration_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._LookupTableConfiguration_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._LookupTableConfiguration_Toolbars_Dock_Area_Bottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        HelpProvider1.SetHelpKeyword(Me, "549")
        HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LookupTableConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Trans Table Configuration"
        Me.LookupTableConfiguration_Fill_Panel.ResumeLayout(False)
        Me.LookupTableConfiguration_Fill_Panel.PerformLayout()
        CType(Me.utmActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbInputsRange As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As Win.Forms.HelpProvider
    Friend WithEvents utmActions As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents LookupTableConfiguration_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _LookupTableConfiguration_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LookupTableConfiguration_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LookupTableConfiguration_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LookupTableConfiguration_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents pepValues As Network.Win.ObjectPanel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
End Namespace
