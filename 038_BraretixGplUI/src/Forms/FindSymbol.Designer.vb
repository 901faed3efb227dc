Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindSymbol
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
        Me.components = New System.ComponentModel.Container()
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton()
        Dim optionSet1 As Infragistics.Win.UltraWinToolbars.OptionSet = New Infragistics.Win.UltraWinToolbars.OptionSet("FindOrReplace")
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim StateButtonTool1 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("FindObject", "FindOrReplace")
        Dim StateButtonTool2 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ReplaceObject", "FindOrReplace")
        Dim StateButtonTool3 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("FindObject", "FindOrReplace")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindSymbol))
        Dim StateButtonTool4 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ReplaceObject", "FindOrReplace")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("RegexPopup")
        Me.btnFindAll = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboLookIn = New System.Windows.Forms.ComboBox()
        Me.grpFindOptions = New System.Windows.Forms.GroupBox()
        Me.chkRegularExpressions = New System.Windows.Forms.CheckBox()
        Me.chkMatchWholeWord = New System.Windows.Forms.CheckBox()
        Me.chkMatchCase = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.btnFindNext = New System.Windows.Forms.Button()
        Me.chkSearchInProperties = New System.Windows.Forms.CheckBox()
        Me.chkSearchInObjectType = New System.Windows.Forms.CheckBox()
        Me.grpSearchInOptions = New System.Windows.Forms.GroupBox()
        Me.chkSearchInResourceType = New System.Windows.Forms.CheckBox()
        Me.chkSearchInResourceProperties = New System.Windows.Forms.CheckBox()
        Me.chkSearchInIOs = New System.Windows.Forms.CheckBox()
        Me.pnlReplaceButtons = New System.Windows.Forms.Panel()
        Me.btnReplaceAll = New System.Windows.Forms.Button()
        Me.btnReplaceNext = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cboSearchText = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.pnlReplaceText = New System.Windows.Forms.Panel()
        Me.cboReplaceText = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.prgSearchProgress = New System.Windows.Forms.ProgressBar()
        Me.FindSymbol_Fill_Panel = New Infragistics.Win.Misc.UltraPanel()
        Me._FindSymbol_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FindSymbol_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FindSymbol_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._FindSymbol_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.grpFindOptions.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.grpSearchInOptions.SuspendLayout()
        Me.pnlReplaceButtons.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.cboSearchText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlReplaceText.SuspendLayout()
        CType(Me.cboReplaceText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.FindSymbol_Fill_Panel.ClientArea.SuspendLayout()
        Me.FindSymbol_Fill_Panel.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnFindAll
        '
        Me.btnFindAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFindAll.Enabled = False
        Me.btnFindAll.Location = New System.Drawing.Point(218, 0)
        Me.btnFindAll.Name = "btnFindAll"
        Me.btnFindAll.Size = New System.Drawing.Size(91, 23)
        Me.btnFindAll.TabIndex = 2
        Me.btnFindAll.Text = "&Find All"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(-3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Find what:"
        '
        'cboLookIn
        '
        Me.cboLookIn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLookIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLookIn.FormattingEnabled = True
        Me.cboLookIn.Items.AddRange(New Object() {"Selection", "Current Document", "All Open Documents", "Entire Project"})
        Me.cboLookIn.Location = New System.Drawing.Point(0, 15)
        Me.cboLookIn.Name = "cboLookIn"
        Me.cboLookIn.Size = New System.Drawing.Size(309, 21)
        Me.cboLookIn.TabIndex = 1
        '
        'grpFindOptions
        '
        Me.grpFindOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFindOptions.Controls.Add(Me.chkRegularExpressions)
        Me.grpFindOptions.Controls.Add(Me.chkMatchWholeWord)
        Me.grpFindOptions.Controls.Add(Me.chkMatchCase)
        Me.grpFindOptions.Location = New System.Drawing.Point(3, 138)
        Me.grpFindOptions.Name = "grpFindOptions"
        Me.grpFindOptions.Size = New System.Drawing.Size(309, 77)
        Me.grpFindOptions.TabIndex = 3
        Me.grpFindOptions.TabStop = False
        Me.grpFindOptions.Text = "Find Options"
        '
        'chkRegularExpressions
        '
        Me.chkRegularExpressions.AutoSize = True
        Me.chkRegularExpressions.Location = New System.Drawing.Point(15, 55)
        Me.chkRegularExpressions.Name = "chkRegularExpressions"
        Me.chkRegularExpressions.Size = New System.Drawing.Size(138, 17)
        Me.chkRegularExpressions.TabIndex = 2
        Me.chkRegularExpressions.Text = "Use regular expressions"
        Me.chkRegularExpressions.UseVisualStyleBackColor = True
        '
        'chkMatchWholeWord
        '
        Me.chkMatchWholeWord.AutoSize = True
        Me.chkMatchWholeWord.Location = New System.Drawing.Point(15, 37)
        Me.chkMatchWholeWord.Name = "chkMatchWholeWord"
        Me.chkMatchWholeWord.Size = New System.Drawing.Size(113, 17)
        Me.chkMatchWholeWord.TabIndex = 1
        Me.chkMatchWholeWord.Text = "Match whole word"
        Me.chkMatchWholeWord.UseVisualStyleBackColor = True
        '
        'chkMatchCase
        '
        Me.chkMatchCase.AutoSize = True
        Me.chkMatchCase.Location = New System.Drawing.Point(15, 19)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.Size = New System.Drawing.Size(82, 17)
        Me.chkMatchCase.TabIndex = 0
        Me.chkMatchCase.Text = "Match case"
        Me.chkMatchCase.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.Controls.Add(Me.lblCount)
        Me.Panel4.Controls.Add(Me.btnFindAll)
        Me.Panel4.Controls.Add(Me.btnFindNext)
        Me.Panel4.Location = New System.Drawing.Point(3, 307)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(309, 24)
        Me.Panel4.TabIndex = 5
        '
        'lblCount
        '
        Me.lblCount.AutoSize = True
        Me.lblCount.Location = New System.Drawing.Point(3, 5)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(56, 13)
        Me.lblCount.TabIndex = 0
        Me.lblCount.Text = "0 matches"
        Me.lblCount.Visible = False
        '
        'btnFindNext
        '
        Me.btnFindNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFindNext.Enabled = False
        Me.btnFindNext.Location = New System.Drawing.Point(121, 0)
        Me.btnFindNext.Name = "btnFindNext"
        Me.btnFindNext.Size = New System.Drawing.Size(91, 23)
        Me.btnFindNext.TabIndex = 1
        Me.btnFindNext.Text = "Find &Next"
        '
        'chkSearchInProperties
        '
        Me.chkSearchInProperties.AutoSize = True
        Me.chkSearchInProperties.Location = New System.Drawing.Point(15, 19)
        Me.chkSearchInProperties.Name = "chkSearchInProperties"
        Me.chkSearchInProperties.Size = New System.Drawing.Size(102, 17)
        Me.chkSearchInProperties.TabIndex = 0
        Me.chkSearchInProperties.Text = "Block properties"
        Me.chkSearchInProperties.UseVisualStyleBackColor = True
        '
        'chkSearchInObjectType
        '
        Me.chkSearchInObjectType.AutoSize = True
        Me.chkSearchInObjectType.Location = New System.Drawing.Point(15, 37)
        Me.chkSearchInObjectType.Name = "chkSearchInObjectType"
        Me.chkSearchInObjectType.Size = New System.Drawing.Size(76, 17)
        Me.chkSearchInObjectType.TabIndex = 1
        Me.chkSearchInObjectType.Text = "Block type"
        Me.chkSearchInObjectType.UseVisualStyleBackColor = True
        '
        'grpSearchInOptions
        '
        Me.grpSearchInOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpSearchInOptions.Controls.Add(Me.chkSearchInResourceType)
        Me.grpSearchInOptions.Controls.Add(Me.chkSearchInResourceProperties)
        Me.grpSearchInOptions.Controls.Add(Me.chkSearchInIOs)
        Me.grpSearchInOptions.Controls.Add(Me.chkSearchInObjectType)
        Me.grpSearchInOptions.Controls.Add(Me.chkSearchInProperties)
        Me.grpSearchInOptions.Location = New System.Drawing.Point(3, 221)
        Me.grpSearchInOptions.Name = "grpSearchInOptions"
        Me.grpSearchInOptions.Size = New System.Drawing.Size(309, 77)
        Me.grpSearchInOptions.TabIndex = 4
        Me.grpSearchInOptions.TabStop = False
        Me.grpSearchInOptions.Text = "Search"
        '
        'chkSearchInResourceType
        '
        Me.chkSearchInResourceType.AutoSize = True
        Me.chkSearchInResourceType.Location = New System.Drawing.Point(121, 37)
        Me.chkSearchInResourceType.Name = "chkSearchInResourceType"
        Me.chkSearchInResourceType.Size = New System.Drawing.Size(95, 17)
        Me.chkSearchInResourceType.TabIndex = 4
        Me.chkSearchInResourceType.Text = "Resource type"
        Me.chkSearchInResourceType.UseVisualStyleBackColor = True
        Me.chkSearchInResourceType.Visible = False
        '
        'chkSearchInResourceProperties
        '
        Me.chkSearchInResourceProperties.AutoSize = True
        Me.chkSearchInResourceProperties.Location = New System.Drawing.Point(121, 19)
        Me.chkSearchInResourceProperties.Name = "chkSearchInResourceProperties"
        Me.chkSearchInResourceProperties.Size = New System.Drawing.Size(185, 17)
        Me.chkSearchInResourceProperties.TabIndex = 3
        Me.chkSearchInResourceProperties.Text = "Resource configuration properties"
        Me.chkSearchInResourceProperties.UseVisualStyleBackColor = True
        '
        'chkSearchInIOs
        '
        Me.chkSearchInIOs.AutoSize = True
        Me.chkSearchInIOs.Location = New System.Drawing.Point(15, 55)
        Me.chkSearchInIOs.Name = "chkSearchInIOs"
        Me.chkSearchInIOs.Size = New System.Drawing.Size(79, 17)
        Me.chkSearchInIOs.TabIndex = 2
        Me.chkSearchInIOs.Text = "Block ports"
        Me.chkSearchInIOs.UseVisualStyleBackColor = True
        '
        'pnlReplaceButtons
        '
        Me.pnlReplaceButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlReplaceButtons.Controls.Add(Me.btnReplaceAll)
        Me.pnlReplaceButtons.Controls.Add(Me.btnReplaceNext)
        Me.pnlReplaceButtons.Location = New System.Drawing.Point(3, 334)
        Me.pnlReplaceButtons.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.pnlReplaceButtons.Name = "pnlReplaceButtons"
        Me.pnlReplaceButtons.Size = New System.Drawing.Size(309, 25)
        Me.pnlReplaceButtons.TabIndex = 6
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReplaceAll.Enabled = False
        Me.btnReplaceAll.Location = New System.Drawing.Point(218, 0)
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.Size = New System.Drawing.Size(91, 23)
        Me.btnReplaceAll.TabIndex = 1
        Me.btnReplaceAll.Text = "Replace &All"
        '
        'btnReplaceNext
        '
        Me.btnReplaceNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReplaceNext.Enabled = False
        Me.btnReplaceNext.Location = New System.Drawing.Point(121, 0)
        Me.btnReplaceNext.Name = "btnReplaceNext"
        Me.btnReplaceNext.Size = New System.Drawing.Size(91, 23)
        Me.btnReplaceNext.TabIndex = 0
        Me.btnReplaceNext.Text = "&Replace"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.cboSearchText)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(309, 39)
        Me.Panel1.TabIndex = 0
        '
        'cboSearchText
        '
        Me.cboSearchText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSearchText.AutoSize = False
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
        EditorButton1.Text = "(a)+"
        EditorButton1.Visible = False
        Me.cboSearchText.ButtonsRight.Add(EditorButton1)
        Me.cboSearchText.Location = New System.Drawing.Point(0, 15)
        Me.cboSearchText.MaxDropDownItems = 20
        Me.cboSearchText.Name = "cboSearchText"
        Me.cboSearchText.Size = New System.Drawing.Size(309, 21)
        Me.cboSearchText.TabIndex = 1
        Me.cboSearchText.TextRenderingMode = Infragistics.Win.TextRenderingMode.GDI
        '
        'pnlReplaceText
        '
        Me.pnlReplaceText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlReplaceText.Controls.Add(Me.cboReplaceText)
        Me.pnlReplaceText.Controls.Add(Me.Label3)
        Me.pnlReplaceText.Location = New System.Drawing.Point(3, 48)
        Me.pnlReplaceText.Name = "pnlReplaceText"
        Me.pnlReplaceText.Size = New System.Drawing.Size(309, 39)
        Me.pnlReplaceText.TabIndex = 1
        '
        'cboReplaceText
        '
        Me.cboReplaceText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboReplaceText.AutoSize = False
        Me.cboReplaceText.Location = New System.Drawing.Point(0, 15)
        Me.cboReplaceText.MaxDropDownItems = 20
        Me.cboReplaceText.Name = "cboReplaceText"
        Me.cboReplaceText.Size = New System.Drawing.Size(309, 21)
        Me.cboReplaceText.TabIndex = 1
        Me.cboReplaceText.TextRenderingMode = Infragistics.Win.TextRenderingMode.GDI
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(-3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Replace with:"
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.cboLookIn)
        Me.Panel3.Location = New System.Drawing.Point(3, 93)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(309, 39)
        Me.Panel3.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(-3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Look in:"
        '
        'tlpMain
        '
        Me.tlpMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.grpSearchInOptions, 0, 4)
        Me.tlpMain.Controls.Add(Me.grpFindOptions, 0, 3)
        Me.tlpMain.Controls.Add(Me.Panel4, 0, 5)
        Me.tlpMain.Controls.Add(Me.Panel3, 0, 2)
        Me.tlpMain.Controls.Add(Me.pnlReplaceText, 0, 1)
        Me.tlpMain.Controls.Add(Me.Panel1, 0, 0)
        Me.tlpMain.Controls.Add(Me.pnlReplaceButtons, 0, 6)
        Me.tlpMain.Location = New System.Drawing.Point(4, 4)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 8
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(315, 402)
        Me.tlpMain.TabIndex = 0
        '
        'prgSearchProgress
        '
        Me.prgSearchProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.prgSearchProgress.Location = New System.Drawing.Point(0, 381)
        Me.prgSearchProgress.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.prgSearchProgress.Name = "prgSearchProgress"
        Me.prgSearchProgress.Size = New System.Drawing.Size(324, 5)
        Me.prgSearchProgress.TabIndex = 1
        Me.prgSearchProgress.Visible = False
        '
        'FindSymbol_Fill_Panel
        '
        '
        'FindSymbol_Fill_Panel.ClientArea
        '
        Me.FindSymbol_Fill_Panel.ClientArea.Controls.Add(Me.prgSearchProgress)
        Me.FindSymbol_Fill_Panel.ClientArea.Controls.Add(Me.tlpMain)
        Me.FindSymbol_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FindSymbol_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FindSymbol_Fill_Panel.Location = New System.Drawing.Point(0, 23)
        Me.FindSymbol_Fill_Panel.Name = "FindSymbol_Fill_Panel"
        Me.FindSymbol_Fill_Panel.Size = New System.Drawing.Size(324, 386)
        Me.FindSymbol_Fill_Panel.TabIndex = 0
        '
        '_FindSymbol_Toolbars_Dock_Area_Left
        '
        Me._FindSymbol_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FindSymbol_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FindSymbol_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FindSymbol_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FindSymbol_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 23)
        Me._FindSymbol_Toolbars_Dock_Area_Left.Name = "_FindSymbol_Toolbars_Dock_Area_Left"
        Me._FindSymbol_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 386)
        Me._FindSymbol_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_FindSymbol_Toolbars_Dock_Area_Right
        '
        Me._FindSymbol_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FindSymbol_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FindSymbol_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FindSymbol_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FindSymbol_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(324, 23)
        Me._FindSymbol_Toolbars_Dock_Area_Right.Name = "_FindSymbol_Toolbars_Dock_Area_Right"
        Me._FindSymbol_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 386)
        Me._FindSymbol_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        '_FindSymbol_Toolbars_Dock_Area_Top
        '
        Me._FindSymbol_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FindSymbol_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FindSymbol_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FindSymbol_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FindSymbol_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._FindSymbol_Toolbars_Dock_Area_Top.Name = "_FindSymbol_Toolbars_Dock_Area_Top"
        Me._FindSymbol_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(324, 23)
        Me._FindSymbol_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_FindSymbol_Toolbars_Dock_Area_Bottom
        '
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 409)
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.Name = "_FindSymbol_Toolbars_Dock_Area_Bottom"
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(324, 0)
        Me._FindSymbol_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.OptionSets.Add(optionSet1)
        Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.ShowToolTips = False
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.FloatingLocation = New System.Drawing.Point(360, 288)
        UltraToolbar1.FloatingSize = New System.Drawing.Size(213, 48)
        UltraToolbar1.IsMainMenuBar = True
        StateButtonTool1.Checked = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {StateButtonTool1, StateButtonTool2})
        UltraToolbar1.Settings.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.Hidden
        UltraToolbar1.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        UltraToolbar1.Text = "Main"
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        StateButtonTool3.Checked = True
        StateButtonTool3.OptionSetKey = "FindOrReplace"
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        StateButtonTool3.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        StateButtonTool3.SharedPropsInternal.Caption = "Find Object"
        StateButtonTool4.OptionSetKey = "FindOrReplace"
        Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        StateButtonTool4.SharedPropsInternal.AppearancesSmall.Appearance = Appearance2
        StateButtonTool4.SharedPropsInternal.Caption = "Replace Object"
        PopupMenuTool1.SharedPropsInternal.Caption = "RegexPopup"
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {StateButtonTool3, StateButtonTool4, PopupMenuTool1})
        '
        'FindSymbol
        '
        Me.AcceptButton = Me.btnFindAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 409)
        Me.Controls.Add(Me.FindSymbol_Fill_Panel)
        Me.Controls.Add(Me._FindSymbol_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FindSymbol_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FindSymbol_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._FindSymbol_Toolbars_Dock_Area_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "347")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(500000, 500)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(255, 39)
        Me.Name = "FindSymbol"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find Object"
        Me.grpFindOptions.ResumeLayout(False)
        Me.grpFindOptions.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.grpSearchInOptions.ResumeLayout(False)
        Me.grpSearchInOptions.PerformLayout()
        Me.pnlReplaceButtons.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.cboSearchText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlReplaceText.ResumeLayout(False)
        Me.pnlReplaceText.PerformLayout()
        CType(Me.cboReplaceText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.FindSymbol_Fill_Panel.ClientArea.ResumeLayout(False)
        Me.FindSymbol_Fill_Panel.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnFindAll As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboLookIn As System.Windows.Forms.ComboBox
    Friend WithEvents grpFindOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents chkSearchInObjectType As System.Windows.Forms.CheckBox
    Friend WithEvents chkSearchInProperties As System.Windows.Forms.CheckBox
    Friend WithEvents chkMatchWholeWord As System.Windows.Forms.CheckBox
    Friend WithEvents grpSearchInOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkSearchInIOs As System.Windows.Forms.CheckBox
    Friend WithEvents HelpProvider1 As Win.Forms.HelpProvider
    Friend WithEvents btnFindNext As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlReplaceText As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents pnlReplaceButtons As System.Windows.Forms.Panel
    Friend WithEvents btnReplaceAll As System.Windows.Forms.Button
    Friend WithEvents btnReplaceNext As System.Windows.Forms.Button
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkRegularExpressions As System.Windows.Forms.CheckBox
    Friend WithEvents prgSearchProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents FindSymbol_Fill_Panel As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents _FindSymbol_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FindSymbol_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FindSymbol_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FindSymbol_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents cboSearchText As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cboReplaceText As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents chkSearchInResourceType As System.Windows.Forms.CheckBox
    Friend WithEvents chkSearchInResourceProperties As System.Windows.Forms.CheckBox
End Class
End Namespace
