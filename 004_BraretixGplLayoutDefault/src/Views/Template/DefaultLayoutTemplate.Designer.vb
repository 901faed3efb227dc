Namespace Views.Template
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultLayoutTemplate
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.explorerBar = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar()
        Me.tabControl = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.tabErrorList = New System.Windows.Forms.TableLayoutPanel()
        Me.tabFlowPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.bannerPanel = New System.Windows.Forms.Panel()
        Me.lblBannerTitle = New System.Windows.Forms.Label()
        Me.pbBannerImage = New System.Windows.Forms.PictureBox()
        CType(Me.explorerBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabControl.SuspendLayout()
        Me.tabErrorList.SuspendLayout()
        Me.tabFlowPanel.SuspendLayout()
        Me.bannerPanel.SuspendLayout()
        CType(Me.pbBannerImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'explorerBar
        '
        Appearance12.BackColor = System.Drawing.Color.White
        Appearance12.BackColor2 = System.Drawing.Color.White
        Me.explorerBar.Appearance = Appearance12
        Me.explorerBar.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.explorerBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.explorerBar.GroupSettings.HeaderVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.explorerBar.GroupSpacing = 0
        Me.explorerBar.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.[True]
        Appearance13.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(247, Byte), Integer))
        Appearance13.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance13.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Appearance13.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.explorerBar.ItemSettings.AppearancesSmall.ActiveAppearance = Appearance13
        Appearance14.BackColor = System.Drawing.Color.Orange
        Appearance14.BackColor2 = System.Drawing.Color.White
        Appearance14.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.explorerBar.ItemSettings.AppearancesSmall.HotTrackAppearance = Appearance14
        Appearance15.BackColor = System.Drawing.Color.White
        Appearance15.BackColor2 = System.Drawing.Color.White
        Appearance15.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Me.explorerBar.ItemSettings.AppearancesSmall.Appearance = Appearance15
        Me.explorerBar.ItemSettings.UseDefaultImage = Infragistics.Win.DefaultableBoolean.[False]
        Me.explorerBar.Location = New System.Drawing.Point(5, 5)
        Me.explorerBar.Margin = New System.Windows.Forms.Padding(5)
        Me.explorerBar.Name = "explorerBar"
        Me.explorerBar.NavigationPaneExpandedState = Infragistics.Win.UltraWinExplorerBar.NavigationPaneExpandedState.Expanded
        Me.explorerBar.Size = New System.Drawing.Size(200, 659)
        Me.explorerBar.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.Listbar
        Me.explorerBar.TabIndex = 0
        Me.explorerBar.ViewStyle = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarViewStyle.Office2007
        '
        'tabControl
        '
        Appearance5.BackColor = System.Drawing.Color.White
        Appearance5.BackColor2 = System.Drawing.Color.White
        Me.tabControl.Appearance = Appearance5
        Appearance6.BackColor = System.Drawing.Color.White
        Appearance6.BackColor2 = System.Drawing.Color.White
        Me.tabControl.TabHeaderAreaAppearance = Appearance6
        Me.tabControl.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControl.Location = New System.Drawing.Point(5, 59)
        Me.tabControl.Margin = New System.Windows.Forms.Padding(5)
        Me.tabControl.Name = "tabControl"
        Appearance7.BorderColor = System.Drawing.SystemColors.ActiveCaption
        Appearance7.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(247, Byte), Integer))
        Appearance7.BackColor2 = System.Drawing.Color.White
        Me.tabControl.SelectedTabAppearance = Appearance7
        Me.tabControl.ClientAreaAppearance = Appearance12
        Me.tabControl.HotTrackAppearance = New Infragistics.Win.Appearance()
        Me.tabControl.HotTrackAppearance.BackColor2 = System.Drawing.Color.White
        Me.tabControl.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabControl.Size = New System.Drawing.Size(431, 605)
        Me.tabControl.TabIndex = 1
        Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowAutoSize
        Me.tabControl.TabPadding = New System.Drawing.Size(0, 0)
        Me.tabControl.TabPageMargins.Bottom = 10
        Me.tabControl.TabPageMargins.Left = 10
        Me.tabControl.TabPageMargins.Right = 10
        Me.tabControl.TabPageMargins.Top = 15
        Me.tabControl.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(11, 35)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(409, 559)
        '
        'tabErrorList
        '
        Me.tabErrorList.BackColor = System.Drawing.Color.White
        Me.tabErrorList.ColumnCount = 2
        Me.tabErrorList.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tabErrorList.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tabErrorList.Controls.Add(Me.explorerBar, 0, 0)
        Me.tabErrorList.Controls.Add(Me.tabFlowPanel, 1, 0)
        Me.tabErrorList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabErrorList.Location = New System.Drawing.Point(0, 0)
        Me.tabErrorList.Name = "tabErrorList"
        Me.tabErrorList.RowCount = 1
        Me.tabErrorList.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tabErrorList.Size = New System.Drawing.Size(651, 669)
        Me.tabErrorList.TabIndex = 3
        '
        'tabFlowPanel
        '
        Me.tabFlowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tabFlowPanel.Controls.Add(Me.tabControl, 0, 1)
        Me.tabFlowPanel.Controls.Add(Me.bannerPanel, 0, 0)
        Me.tabFlowPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabFlowPanel.Location = New System.Drawing.Point(210, 0)
        Me.tabFlowPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.tabFlowPanel.Name = "tabFlowPanel"
        Me.tabFlowPanel.RowCount = 2
        Me.tabFlowPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 54.0!))
        Me.tabFlowPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tabFlowPanel.Size = New System.Drawing.Size(441, 669)
        Me.tabFlowPanel.TabIndex = 1
        '
        'bannerPanel
        '
        Me.bannerPanel.Controls.Add(Me.lblBannerTitle)
        Me.bannerPanel.Controls.Add(Me.pbBannerImage)
        Me.bannerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bannerPanel.Location = New System.Drawing.Point(6, 6)
        Me.bannerPanel.Margin = New System.Windows.Forms.Padding(6)
        Me.bannerPanel.Name = "bannerPanel"
        Me.bannerPanel.Size = New System.Drawing.Size(429, 42)
        Me.bannerPanel.TabIndex = 2
        '
        'lblBannerTitle
        '
        Me.lblBannerTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBannerTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBannerTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblBannerTitle.Name = "lblBannerTitle"
        Me.lblBannerTitle.Size = New System.Drawing.Size(229, 42)
        Me.lblBannerTitle.TabIndex = 1
        Me.lblBannerTitle.Text = "BannerTitle"
        Me.lblBannerTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbBannerImage
        '
        Me.pbBannerImage.Dock = System.Windows.Forms.DockStyle.Right
        Me.pbBannerImage.Location = New System.Drawing.Point(229, 0)
        Me.pbBannerImage.Name = "pbBannerImage"
        Me.pbBannerImage.Size = New System.Drawing.Size(200, 42)
        Me.pbBannerImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbBannerImage.TabIndex = 0
        Me.pbBannerImage.TabStop = False
        '
        'DefaultLayoutTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabErrorList)
        Me.Name = "DefaultLayoutTemplate"
        Me.Size = New System.Drawing.Size(651, 669)
        CType(Me.explorerBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabControl.ResumeLayout(False)
        Me.tabErrorList.ResumeLayout(False)
        Me.tabFlowPanel.ResumeLayout(False)
        Me.bannerPanel.ResumeLayout(False)
        CType(Me.pbBannerImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents explorerBar As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
    Friend WithEvents tabControl As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents tabErrorList As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tabFlowPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents bannerPanel As System.Windows.Forms.Panel
    Friend WithEvents pbBannerImage As System.Windows.Forms.PictureBox
    Friend WithEvents lblBannerTitle As System.Windows.Forms.Label


End Class
End Namespace
