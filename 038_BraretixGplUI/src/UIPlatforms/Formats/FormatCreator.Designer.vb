Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabControl
Imports System.ComponentModel

Namespace UIPlatforms.Formats
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormatCreator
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
        Me.components = New System.ComponentModel.Container()
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("UltraToolbar1")
        Dim FavoriteLabel2 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("FavoriteLabel")
        Dim RecentFormatPopup2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("RecentFormatPopup")
        Dim RecentFormatPopup3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("RecentFormatPopup")
        Dim FavoriteLabel1 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("FavoriteLabel")
        Dim FavoriteFormatList1 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("FavoriteFormatList")
        Dim AddToFavoriteFormats1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddToFavoriteFormats")
        Dim ManageFavoriteFormats1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ManageFavoriteFormats")
        Dim RecentLabel2 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("RecentLabel")
        Dim RecentFormatList1 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("RecentFormatList")
        Dim ClearRecentFormats1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearRecentFormats")
        Dim RecentFormatList2 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("RecentFormatList")
        Dim FavoriteFormatList2 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("FavoriteFormatList")
        Dim AddToFavoriteFormats2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddToFavoriteFormats")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormatCreator))
        Dim FavoriteLabel6 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("FavoriteLabel")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim RecentLabel1 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("RecentLabel")
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ClearRecentFormats2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClearRecentFormats")
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ManageFavoriteFormats2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ManageFavoriteFormats")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.epMain = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.cboFormatTypes = New System.Windows.Forms.ComboBox()
        Me.utabFormats = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpParameters = New System.Windows.Forms.GroupBox()
        Me._FormatCreator_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._FormatCreator_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FormatCreator_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FormatCreator_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnRecentFormat = New System.Windows.Forms.Button()
        Me.Panel2.SuspendLayout()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utabFormats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utabFormats.SuspendLayout()
        Me.grpParameters.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 192)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(388, 45)
        Me.Panel2.TabIndex = 9
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(222, 10)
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
        Me.btnCancel.Location = New System.Drawing.Point(303, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'epMain
        '
        Me.epMain.ContainerControl = Me
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'cboFormatTypes
        '
        Me.cboFormatTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFormatTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormatTypes.FormattingEnabled = True
        Me.cboFormatTypes.Location = New System.Drawing.Point(12, 29)
        Me.cboFormatTypes.Name = "cboFormatTypes"
        Me.cboFormatTypes.Size = New System.Drawing.Size(337, 21)
        Me.cboFormatTypes.TabIndex = 10
        '
        'utabFormats
        '
        Me.utabFormats.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utabFormats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utabFormats.Location = New System.Drawing.Point(1, 14)
        Me.utabFormats.Name = "utabFormats"
        Me.utabFormats.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utabFormats.Size = New System.Drawing.Size(364, 115)
        Me.utabFormats.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio2005
        Me.utabFormats.TabIndex = 11
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(364, 115)
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(200, 100)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Format type:"
        '
        'grpParameters
        '
        Me.grpParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpParameters.Controls.Add(Me.utabFormats)
        Me.grpParameters.Location = New System.Drawing.Point(12, 56)
        Me.grpParameters.Name = "grpParameters"
        Me.grpParameters.Padding = New System.Windows.Forms.Padding(1)
        Me.grpParameters.Size = New System.Drawing.Size(366, 130)
        Me.grpParameters.TabIndex = 13
        Me.grpParameters.TabStop = False
        Me.grpParameters.Text = "Parameters"
        '
        '_FormatCreator_Toolbars_Dock_Area_Left
        '
        Me._FormatCreator_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FormatCreator_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 25)
        Me._FormatCreator_Toolbars_Dock_Area_Left.Name = "_FormatCreator_Toolbars_Dock_Area_Left"
        Me._FormatCreator_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 212)
        Me._FormatCreator_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {FavoriteLabel2, RecentFormatPopup2})
        UltraToolbar1.Text = "UltraToolbar1"
        UltraToolbar1.Visible = False
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        RecentFormatPopup3.SharedPropsInternal.Caption = "RecentFormatPopup"
        FavoriteFormatList1.InstanceProps.IsFirstInGroup = False
        AddToFavoriteFormats1.InstanceProps.IsFirstInGroup = True
        RecentFormatList1.InstanceProps.IsFirstInGroup = False
        ClearRecentFormats1.InstanceProps.IsFirstInGroup = True
        RecentFormatPopup3.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {FavoriteLabel1, FavoriteFormatList1, AddToFavoriteFormats1, ManageFavoriteFormats1, RecentLabel2, RecentFormatList1, ClearRecentFormats1})
        RecentFormatList2.SharedPropsInternal.Caption = "RecentFormatList"
        FavoriteFormatList2.SharedPropsInternal.Caption = "FavoriteFormatList"
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        AddToFavoriteFormats2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        AddToFavoriteFormats2.SharedPropsInternal.Caption = "Add to Favorites"
        Appearance2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.ForeColor = System.Drawing.Color.RoyalBlue
        Appearance2.TextHAlignAsString = "Center"
        FavoriteLabel6.SharedPropsInternal.AppearancesSmall.AppearanceOnMenu = Appearance2
        FavoriteLabel6.SharedPropsInternal.Caption = "Favorite Formats"
        FavoriteLabel6.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        Appearance6.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance6.FontData.BoldAsString = "True"
        Appearance6.ForeColor = System.Drawing.Color.RoyalBlue
        Appearance6.TextHAlignAsString = "Center"
        RecentLabel1.SharedPropsInternal.AppearancesSmall.AppearanceOnMenu = Appearance6
        RecentLabel1.SharedPropsInternal.Caption = "Recent Formats"
        RecentLabel1.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        ClearRecentFormats2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance4
        ClearRecentFormats2.SharedPropsInternal.Caption = "Clear Recent List"
        Appearance5.Image = CType(resources.GetObject("Appearance5.Image"), Object)
        ManageFavoriteFormats2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance5
        ManageFavoriteFormats2.SharedPropsInternal.Caption = "Manage Favorites..."
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {RecentFormatPopup3, RecentFormatList2, FavoriteFormatList2, AddToFavoriteFormats2, FavoriteLabel6, RecentLabel1, ClearRecentFormats2, ManageFavoriteFormats2})
        '
        '_FormatCreator_Toolbars_Dock_Area_Right
        '
        Me._FormatCreator_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FormatCreator_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(388, 25)
        Me._FormatCreator_Toolbars_Dock_Area_Right.Name = "_FormatCreator_Toolbars_Dock_Area_Right"
        Me._FormatCreator_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 212)
        Me._FormatCreator_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_FormatCreator_Toolbars_Dock_Area_Top
        '
        Me._FormatCreator_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FormatCreator_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Top.Name = "_FormatCreator_Toolbars_Dock_Area_Top"
        Me._FormatCreator_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(388, 25)
        Me._FormatCreator_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_FormatCreator_Toolbars_Dock_Area_Bottom
        '
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 237)
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.Name = "_FormatCreator_Toolbars_Dock_Area_Bottom"
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(388, 0)
        Me._FormatCreator_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'btnRecentFormat
        '
        Me.btnRecentFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRecentFormat.BackColor = System.Drawing.Color.Transparent
        Me.btnRecentFormat.BackgroundImage = My.Resources.Resources.Recent
        Me.btnRecentFormat.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRecentFormat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRecentFormat.FlatAppearance.BorderSize = 0
        Me.btnRecentFormat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRecentFormat.Location = New System.Drawing.Point(355, 28)
        Me.btnRecentFormat.Name = "btnRecentFormat"
        Me.btnRecentFormat.Size = New System.Drawing.Size(23, 23)
        Me.btnRecentFormat.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.btnRecentFormat, "Recent formats...")
        Me.btnRecentFormat.UseVisualStyleBackColor = False
        '
        'FormatCreator
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(388, 237)
        Me.Controls.Add(Me.btnRecentFormat)
        Me.Controls.Add(Me.grpParameters)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboFormatTypes)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._FormatCreator_Toolbars_Dock_Area_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "76")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormatCreator"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Format Editor"
        Me.Panel2.ResumeLayout(False)
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utabFormats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabFormats.ResumeLayout(False)
        Me.grpParameters.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents epMain As System.Windows.Forms.ErrorProvider
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents utabFormats As UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As UltraTabSharedControlsPage
    Friend WithEvents cboFormatTypes As System.Windows.Forms.ComboBox
    Friend WithEvents UltraTabPageControl1 As UltraTabPageControl
    Friend WithEvents grpParameters As System.Windows.Forms.GroupBox
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Left As UltraToolbarsDockArea
    Friend WithEvents utmMain As UltraToolbarsManager
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Right As UltraToolbarsDockArea
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Bottom As UltraToolbarsDockArea
    Friend WithEvents _FormatCreator_Toolbars_Dock_Area_Top As UltraToolbarsDockArea
    Friend WithEvents btnRecentFormat As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
