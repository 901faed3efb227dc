Namespace UIPlatforms.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LcdScreenConfiguration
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LcdScreenConfiguration))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lcdScreenPages = New System.Windows.Forms.TabControl()
        Me.tabMainPage = New System.Windows.Forms.TabPage()
        Me.lblMainPageRemainingLines = New System.Windows.Forms.Label()
        Me.llblAddMainPageLine = New System.Windows.Forms.LinkLabel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.flpMainPageTextLines = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pbMainPage = New System.Windows.Forms.PictureBox()
        Me.tabAboutPage = New System.Windows.Forms.TabPage()
        Me.flpAboutPage = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlImageAboutPage = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nudImagePadding = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.pnlTextAboutPage = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.flpAboutPageTextLines = New System.Windows.Forms.FlowLayoutPanel()
        Me.llblAddAboutPageLine = New System.Windows.Forms.LinkLabel()
        Me.lblAboutPageRemainingLines = New System.Windows.Forms.Label()
        Me.pnlPreviewAboutPage = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.upbLogo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pbAboutPage = New System.Windows.Forms.PictureBox()
        Me.cbDisplayStyle = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tabPasswords = New System.Windows.Forms.TabPage()
        Me.cbEnablePasswords = New System.Windows.Forms.CheckBox()
        Me.gbPasswords = New System.Windows.Forms.GroupBox()
        Me.favGroupSecurity = New Braretix.Gpl.UI.UIPlatforms.Common.LcdScreenFavoritesGroupPermissions()
        Me.cbGuestPassword = New System.Windows.Forms.CheckBox()
        Me.cbOperatorPassword = New System.Windows.Forms.CheckBox()
        Me.cbManagerPassword = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtGuestPassword = New System.Windows.Forms.TextBox()
        Me.txtAdminPassword = New System.Windows.Forms.TextBox()
        Me.txtOperatorPassword = New System.Windows.Forms.TextBox()
        Me.txtManagerPassword = New System.Windows.Forms.TextBox()
        Me.tabLanguage = New System.Windows.Forms.TabPage()
        Me.gbDefaultLanguage = New System.Windows.Forms.GroupBox()
        Me.cbDefaultLanguage = New System.Windows.Forms.ComboBox()
        Me.gbLanguage3 = New System.Windows.Forms.GroupBox()
        Me.cbOptionalLanguage = New System.Windows.Forms.ComboBox()
        Me.cbOptional = New System.Windows.Forms.CheckBox()
        Me.gbLanguage2 = New System.Windows.Forms.GroupBox()
        Me.cbFrench = New System.Windows.Forms.CheckBox()
        Me.gbLanguage1 = New System.Windows.Forms.GroupBox()
        Me.cbEnglish = New System.Windows.Forms.CheckBox()
        Me.OpenImageFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.UltraGridBagLayoutManager1 = New Infragistics.Win.Misc.UltraGridBagLayoutManager(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.lcdScreenPages.SuspendLayout()
        Me.tabMainPage.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbMainPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAboutPage.SuspendLayout()
        Me.flpAboutPage.SuspendLayout()
        Me.pnlImageAboutPage.SuspendLayout()
        CType(Me.nudImagePadding, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTextAboutPage.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlPreviewAboutPage.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.pbAboutPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPasswords.SuspendLayout()
        Me.gbPasswords.SuspendLayout()
        Me.tabLanguage.SuspendLayout()
        Me.gbDefaultLanguage.SuspendLayout()
        Me.gbLanguage3.SuspendLayout()
        Me.gbLanguage2.SuspendLayout()
        Me.gbLanguage1.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGridBagLayoutManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(189, 535)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(163, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(84, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'lcdScreenPages
        '
        Me.lcdScreenPages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lcdScreenPages.Controls.Add(Me.tabMainPage)
        Me.lcdScreenPages.Controls.Add(Me.tabAboutPage)
        Me.lcdScreenPages.Controls.Add(Me.tabPasswords)
        Me.lcdScreenPages.Controls.Add(Me.tabLanguage)
        Me.lcdScreenPages.Location = New System.Drawing.Point(12, 12)
        Me.lcdScreenPages.Name = "lcdScreenPages"
        Me.lcdScreenPages.SelectedIndex = 0
        Me.lcdScreenPages.Size = New System.Drawing.Size(338, 516)
        Me.lcdScreenPages.TabIndex = 2
        '
        'tabMainPage
        '
        Me.tabMainPage.Controls.Add(Me.lblMainPageRemainingLines)
        Me.tabMainPage.Controls.Add(Me.llblAddMainPageLine)
        Me.tabMainPage.Controls.Add(Me.GroupBox1)
        Me.tabMainPage.Controls.Add(Me.Label1)
        Me.tabMainPage.Controls.Add(Me.pbMainPage)
        Me.tabMainPage.Location = New System.Drawing.Point(4, 22)
        Me.tabMainPage.Name = "tabMainPage"
        Me.tabMainPage.Padding = New System.Windows.Forms.Padding(3)
        Me.tabMainPage.Size = New System.Drawing.Size(330, 490)
        Me.tabMainPage.TabIndex = 0
        Me.tabMainPage.Text = "Main Screen"
        Me.tabMainPage.UseVisualStyleBackColor = True
        '
        'lblMainPageRemainingLines
        '
        Me.lblMainPageRemainingLines.AutoSize = True
        Me.lblMainPageRemainingLines.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMainPageRemainingLines.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblMainPageRemainingLines.Location = New System.Drawing.Point(245, 105)
        Me.lblMainPageRemainingLines.Name = "lblMainPageRemainingLines"
        Me.lblMainPageRemainingLines.Size = New System.Drawing.Size(70, 13)
        Me.lblMainPageRemainingLines.TabIndex = 120
        Me.lblMainPageRemainingLines.Text = "(0 remaining)"
        '
        'llblAddMainPageLine
        '
        Me.llblAddMainPageLine.AutoSize = True
        Me.llblAddMainPageLine.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblAddMainPageLine.LinkColor = System.Drawing.Color.RoyalBlue
        Me.llblAddMainPageLine.Location = New System.Drawing.Point(178, 105)
        Me.llblAddMainPageLine.Name = "llblAddMainPageLine"
        Me.llblAddMainPageLine.Size = New System.Drawing.Size(68, 13)
        Me.llblAddMainPageLine.TabIndex = 119
        Me.llblAddMainPageLine.TabStop = True
        Me.llblAddMainPageLine.Text = "Add new line"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.flpMainPageTextLines)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(304, 86)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Text Lines"
        '
        'flpMainPageTextLines
        '
        Me.flpMainPageTextLines.AutoScroll = True
        Me.flpMainPageTextLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpMainPageTextLines.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpMainPageTextLines.Location = New System.Drawing.Point(3, 16)
        Me.flpMainPageTextLines.Name = "flpMainPageTextLines"
        Me.flpMainPageTextLines.Padding = New System.Windows.Forms.Padding(4, 1, 0, 1)
        Me.flpMainPageTextLines.Size = New System.Drawing.Size(298, 67)
        Me.flpMainPageTextLines.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 135)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Screen Preview"
        '
        'pbMainPage
        '
        Me.pbMainPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbMainPage.Location = New System.Drawing.Point(12, 151)
        Me.pbMainPage.Name = "pbMainPage"
        Me.pbMainPage.Size = New System.Drawing.Size(306, 184)
        Me.pbMainPage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbMainPage.TabIndex = 0
        Me.pbMainPage.TabStop = False
        '
        'tabAboutPage
        '
        Me.tabAboutPage.Controls.Add(Me.flpAboutPage)
        Me.tabAboutPage.Controls.Add(Me.cbDisplayStyle)
        Me.tabAboutPage.Controls.Add(Me.Label6)
        Me.tabAboutPage.Location = New System.Drawing.Point(4, 22)
        Me.tabAboutPage.Name = "tabAboutPage"
        Me.tabAboutPage.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAboutPage.Size = New System.Drawing.Size(330, 490)
        Me.tabAboutPage.TabIndex = 1
        Me.tabAboutPage.Text = "About Screen"
        Me.tabAboutPage.UseVisualStyleBackColor = True
        '
        'flpAboutPage
        '
        Me.flpAboutPage.Controls.Add(Me.pnlImageAboutPage)
        Me.flpAboutPage.Controls.Add(Me.pnlTextAboutPage)
        Me.flpAboutPage.Controls.Add(Me.pnlPreviewAboutPage)
        Me.flpAboutPage.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpAboutPage.Location = New System.Drawing.Point(6, 58)
        Me.flpAboutPage.Name = "flpAboutPage"
        Me.flpAboutPage.Size = New System.Drawing.Size(317, 427)
        Me.flpAboutPage.TabIndex = 2
        '
        'pnlImageAboutPage
        '
        Me.pnlImageAboutPage.Controls.Add(Me.Label7)
        Me.pnlImageAboutPage.Controls.Add(Me.Label4)
        Me.pnlImageAboutPage.Controls.Add(Me.nudImagePadding)
        Me.pnlImageAboutPage.Controls.Add(Me.Label5)
        Me.pnlImageAboutPage.Controls.Add(Me.btnBrowse)
        Me.pnlImageAboutPage.Location = New System.Drawing.Point(3, 6)
        Me.pnlImageAboutPage.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.pnlImageAboutPage.Name = "pnlImageAboutPage"
        Me.pnlImageAboutPage.Size = New System.Drawing.Size(318, 43)
        Me.pnlImageAboutPage.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(271, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(33, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "pixels"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(133, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Padding:"
        '
        'nudImagePadding
        '
        Me.nudImagePadding.Location = New System.Drawing.Point(188, 17)
        Me.nudImagePadding.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudImagePadding.Name = "nudImagePadding"
        Me.nudImagePadding.Size = New System.Drawing.Size(77, 20)
        Me.nudImagePadding.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Image"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(2, 16)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(104, 23)
        Me.btnBrowse.TabIndex = 0
        Me.btnBrowse.Text = "Load From File ..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'pnlTextAboutPage
        '
        Me.pnlTextAboutPage.Controls.Add(Me.GroupBox2)
        Me.pnlTextAboutPage.Controls.Add(Me.llblAddAboutPageLine)
        Me.pnlTextAboutPage.Controls.Add(Me.lblAboutPageRemainingLines)
        Me.pnlTextAboutPage.Location = New System.Drawing.Point(3, 58)
        Me.pnlTextAboutPage.Margin = New System.Windows.Forms.Padding(3, 6, 3, 4)
        Me.pnlTextAboutPage.Name = "pnlTextAboutPage"
        Me.pnlTextAboutPage.Size = New System.Drawing.Size(318, 143)
        Me.pnlTextAboutPage.TabIndex = 125
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.flpAboutPageTextLines)
        Me.GroupBox2.Location = New System.Drawing.Point(2, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(305, 120)
        Me.GroupBox2.TabIndex = 121
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Text Lines"
        '
        'flpAboutPageTextLines
        '
        Me.flpAboutPageTextLines.AutoScroll = True
        Me.flpAboutPageTextLines.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpAboutPageTextLines.Location = New System.Drawing.Point(3, 16)
        Me.flpAboutPageTextLines.Name = "flpAboutPageTextLines"
        Me.flpAboutPageTextLines.Padding = New System.Windows.Forms.Padding(4, 1, 0, 2)
        Me.flpAboutPageTextLines.Size = New System.Drawing.Size(299, 101)
        Me.flpAboutPageTextLines.TabIndex = 0
        Me.flpAboutPageTextLines.WrapContents = False
        '
        'llblAddAboutPageLine
        '
        Me.llblAddAboutPageLine.AutoSize = True
        Me.llblAddAboutPageLine.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblAddAboutPageLine.LinkColor = System.Drawing.Color.RoyalBlue
        Me.llblAddAboutPageLine.Location = New System.Drawing.Point(169, 123)
        Me.llblAddAboutPageLine.Name = "llblAddAboutPageLine"
        Me.llblAddAboutPageLine.Size = New System.Drawing.Size(68, 13)
        Me.llblAddAboutPageLine.TabIndex = 122
        Me.llblAddAboutPageLine.TabStop = True
        Me.llblAddAboutPageLine.Text = "Add new line"
        '
        'lblAboutPageRemainingLines
        '
        Me.lblAboutPageRemainingLines.AutoSize = True
        Me.lblAboutPageRemainingLines.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAboutPageRemainingLines.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblAboutPageRemainingLines.Location = New System.Drawing.Point(236, 123)
        Me.lblAboutPageRemainingLines.Name = "lblAboutPageRemainingLines"
        Me.lblAboutPageRemainingLines.Size = New System.Drawing.Size(70, 13)
        Me.lblAboutPageRemainingLines.TabIndex = 123
        Me.lblAboutPageRemainingLines.Text = "(0 remaining)"
        '
        'pnlPreviewAboutPage
        '
        Me.pnlPreviewAboutPage.Controls.Add(Me.SplitContainer1)
        Me.pnlPreviewAboutPage.Controls.Add(Me.Label2)
        Me.pnlPreviewAboutPage.Controls.Add(Me.pbAboutPage)
        Me.pnlPreviewAboutPage.Location = New System.Drawing.Point(3, 208)
        Me.pnlPreviewAboutPage.Name = "pnlPreviewAboutPage"
        Me.pnlPreviewAboutPage.Size = New System.Drawing.Size(318, 211)
        Me.pnlPreviewAboutPage.TabIndex = 126
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(4, 48)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.upbLogo)
        Me.SplitContainer1.Size = New System.Drawing.Size(303, 135)
        Me.SplitContainer1.SplitterDistance = 150
        Me.SplitContainer1.SplitterWidth = 1
        Me.SplitContainer1.TabIndex = 15
        '
        'upbLogo
        '
        Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.upbLogo.Appearance = Appearance1
        Me.upbLogo.BorderShadowColor = System.Drawing.Color.Empty
        Me.upbLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upbLogo.Location = New System.Drawing.Point(0, 0)
        Me.upbLogo.Name = "upbLogo"
        Me.upbLogo.Size = New System.Drawing.Size(150, 135)
        Me.upbLogo.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Screen Preview"
        '
        'pbAboutPage
        '
        Me.pbAboutPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAboutPage.Location = New System.Drawing.Point(2, 16)
        Me.pbAboutPage.Name = "pbAboutPage"
        Me.pbAboutPage.Size = New System.Drawing.Size(306, 184)
        Me.pbAboutPage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbAboutPage.TabIndex = 5
        Me.pbAboutPage.TabStop = False
        '
        'cbDisplayStyle
        '
        Me.cbDisplayStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDisplayStyle.FormattingEnabled = True
        Me.cbDisplayStyle.Location = New System.Drawing.Point(12, 31)
        Me.cbDisplayStyle.Name = "cbDisplayStyle"
        Me.cbDisplayStyle.Size = New System.Drawing.Size(304, 21)
        Me.cbDisplayStyle.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(30, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Style"
        '
        'tabPasswords
        '
        Me.tabPasswords.Controls.Add(Me.cbEnablePasswords)
        Me.tabPasswords.Controls.Add(Me.gbPasswords)
        Me.tabPasswords.Location = New System.Drawing.Point(4, 22)
        Me.tabPasswords.Name = "tabPasswords"
        Me.tabPasswords.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPasswords.Size = New System.Drawing.Size(330, 490)
        Me.tabPasswords.TabIndex = 2
        Me.tabPasswords.Text = "Security"
        Me.tabPasswords.UseVisualStyleBackColor = True
        '
        'cbEnablePasswords
        '
        Me.cbEnablePasswords.AutoSize = True
        Me.cbEnablePasswords.Location = New System.Drawing.Point(22, 15)
        Me.cbEnablePasswords.Name = "cbEnablePasswords"
        Me.cbEnablePasswords.Size = New System.Drawing.Size(98, 17)
        Me.cbEnablePasswords.TabIndex = 0
        Me.cbEnablePasswords.Text = "Use passwords"
        Me.cbEnablePasswords.UseVisualStyleBackColor = False
        '
        'gbPasswords
        '
        Me.gbPasswords.Controls.Add(Me.favGroupSecurity)
        Me.gbPasswords.Controls.Add(Me.cbGuestPassword)
        Me.gbPasswords.Controls.Add(Me.cbOperatorPassword)
        Me.gbPasswords.Controls.Add(Me.cbManagerPassword)
        Me.gbPasswords.Controls.Add(Me.Label3)
        Me.gbPasswords.Controls.Add(Me.txtGuestPassword)
        Me.gbPasswords.Controls.Add(Me.txtAdminPassword)
        Me.gbPasswords.Controls.Add(Me.txtOperatorPassword)
        Me.gbPasswords.Controls.Add(Me.txtManagerPassword)
        Me.gbPasswords.Enabled = False
        Me.gbPasswords.Location = New System.Drawing.Point(12, 16)
        Me.gbPasswords.Name = "gbPasswords"
        Me.gbPasswords.Size = New System.Drawing.Size(304, 455)
        Me.gbPasswords.TabIndex = 1
        Me.gbPasswords.TabStop = False
        '
        'favGroupSecurity
        '
        Me.favGroupSecurity.AutoSize = True
        Me.favGroupSecurity.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.favGroupSecurity.FavoriteGroups = CType(resources.GetObject("favGroupSecurity.FavoriteGroups"), System.Collections.Generic.List(Of Braretix.Gpl.Model.Configuration.Common.LcdScreenFavoriteGroupInfo))
        Me.favGroupSecurity.Location = New System.Drawing.Point(17, 227)
        Me.favGroupSecurity.Name = "favGroupSecurity"
        Me.favGroupSecurity.Size = New System.Drawing.Size(273, 204)
        Me.favGroupSecurity.TabIndex = 8
        '
        'cbGuestPassword
        '
        Me.cbGuestPassword.AutoSize = True
        Me.cbGuestPassword.Location = New System.Drawing.Point(19, 173)
        Me.cbGuestPassword.Name = "cbGuestPassword"
        Me.cbGuestPassword.Size = New System.Drawing.Size(105, 17)
        Me.cbGuestPassword.TabIndex = 6
        Me.cbGuestPassword.Text = "Guest password:"
        Me.cbGuestPassword.UseVisualStyleBackColor = False
        '
        'cbOperatorPassword
        '
        Me.cbOperatorPassword.AutoSize = True
        Me.cbOperatorPassword.Location = New System.Drawing.Point(19, 123)
        Me.cbOperatorPassword.Name = "cbOperatorPassword"
        Me.cbOperatorPassword.Size = New System.Drawing.Size(118, 17)
        Me.cbOperatorPassword.TabIndex = 4
        Me.cbOperatorPassword.Text = "Operator password:"
        Me.cbOperatorPassword.UseVisualStyleBackColor = False
        '
        'cbManagerPassword
        '
        Me.cbManagerPassword.AutoSize = True
        Me.cbManagerPassword.Location = New System.Drawing.Point(19, 73)
        Me.cbManagerPassword.Name = "cbManagerPassword"
        Me.cbManagerPassword.Size = New System.Drawing.Size(119, 17)
        Me.cbManagerPassword.TabIndex = 2
        Me.cbManagerPassword.Text = "Manager password:"
        Me.cbManagerPassword.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Administrator password:"
        '
        'txtGuestPassword
        '
        Me.txtGuestPassword.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtGuestPassword.Location = New System.Drawing.Point(18, 191)
        Me.txtGuestPassword.MaxLength = 16
        Me.txtGuestPassword.Name = "txtGuestPassword"
        Me.txtGuestPassword.Size = New System.Drawing.Size(267, 20)
        Me.txtGuestPassword.TabIndex = 7
        '
        'txtAdminPassword
        '
        Me.txtAdminPassword.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtAdminPassword.Location = New System.Drawing.Point(18, 41)
        Me.txtAdminPassword.MaxLength = 16
        Me.txtAdminPassword.Name = "txtAdminPassword"
        Me.txtAdminPassword.Size = New System.Drawing.Size(267, 20)
        Me.txtAdminPassword.TabIndex = 1
        '
        'txtOperatorPassword
        '
        Me.txtOperatorPassword.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtOperatorPassword.Location = New System.Drawing.Point(18, 141)
        Me.txtOperatorPassword.MaxLength = 16
        Me.txtOperatorPassword.Name = "txtOperatorPassword"
        Me.txtOperatorPassword.Size = New System.Drawing.Size(267, 20)
        Me.txtOperatorPassword.TabIndex = 5
        '
        'txtManagerPassword
        '
        Me.txtManagerPassword.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtManagerPassword.Location = New System.Drawing.Point(18, 91)
        Me.txtManagerPassword.MaxLength = 16
        Me.txtManagerPassword.Name = "txtManagerPassword"
        Me.txtManagerPassword.Size = New System.Drawing.Size(267, 20)
        Me.txtManagerPassword.TabIndex = 3
        '
        'tabLanguage
        '
        Me.tabLanguage.Controls.Add(Me.gbDefaultLanguage)
        Me.tabLanguage.Controls.Add(Me.gbLanguage3)
        Me.tabLanguage.Controls.Add(Me.gbLanguage2)
        Me.tabLanguage.Controls.Add(Me.gbLanguage1)
        Me.tabLanguage.Location = New System.Drawing.Point(4, 22)
        Me.tabLanguage.Name = "tabLanguage"
        Me.tabLanguage.Size = New System.Drawing.Size(330, 490)
        Me.tabLanguage.TabIndex = 3
        Me.tabLanguage.Text = "Display Languages"
        Me.tabLanguage.UseVisualStyleBackColor = True
        '
        'gbDefaultLanguage
        '
        Me.gbDefaultLanguage.Controls.Add(Me.cbDefaultLanguage)
        Me.gbDefaultLanguage.Location = New System.Drawing.Point(12, 256)
        Me.gbDefaultLanguage.Name = "gbDefaultLanguage"
        Me.gbDefaultLanguage.Size = New System.Drawing.Size(304, 65)
        Me.gbDefaultLanguage.TabIndex = 3
        Me.gbDefaultLanguage.TabStop = False
        Me.gbDefaultLanguage.Text = "Default Language"
        '
        'cbDefaultLanguage
        '
        Me.cbDefaultLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDefaultLanguage.FormattingEnabled = True
        Me.cbDefaultLanguage.Location = New System.Drawing.Point(16, 26)
        Me.cbDefaultLanguage.Name = "cbDefaultLanguage"
        Me.cbDefaultLanguage.Size = New System.Drawing.Size(270, 21)
        Me.cbDefaultLanguage.TabIndex = 0
        '
        'gbLanguage3
        '
        Me.gbLanguage3.Controls.Add(Me.cbOptionalLanguage)
        Me.gbLanguage3.Controls.Add(Me.cbOptional)
        Me.gbLanguage3.Location = New System.Drawing.Point(12, 158)
        Me.gbLanguage3.Name = "gbLanguage3"
        Me.gbLanguage3.Size = New System.Drawing.Size(304, 92)
        Me.gbLanguage3.TabIndex = 2
        Me.gbLanguage3.TabStop = False
        Me.gbLanguage3.Text = "Language 3"
        '
        'cbOptionalLanguage
        '
        Me.cbOptionalLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOptionalLanguage.Enabled = False
        Me.cbOptionalLanguage.FormattingEnabled = True
        Me.cbOptionalLanguage.Location = New System.Drawing.Point(16, 50)
        Me.cbOptionalLanguage.Name = "cbOptionalLanguage"
        Me.cbOptionalLanguage.Size = New System.Drawing.Size(270, 21)
        Me.cbOptionalLanguage.TabIndex = 1
        '
        'cbOptional
        '
        Me.cbOptional.AutoSize = True
        Me.cbOptional.Location = New System.Drawing.Point(16, 30)
        Me.cbOptional.Name = "cbOptional"
        Me.cbOptional.Size = New System.Drawing.Size(129, 17)
        Me.cbOptional.TabIndex = 0
        Me.cbOptional.Text = "Use custom language"
        Me.cbOptional.UseVisualStyleBackColor = False
        '
        'gbLanguage2
        '
        Me.gbLanguage2.Controls.Add(Me.cbFrench)
        Me.gbLanguage2.Location = New System.Drawing.Point(12, 87)
        Me.gbLanguage2.Name = "gbLanguage2"
        Me.gbLanguage2.Size = New System.Drawing.Size(304, 65)
        Me.gbLanguage2.TabIndex = 1
        Me.gbLanguage2.TabStop = False
        Me.gbLanguage2.Text = "Language 2"
        '
        'cbFrench
        '
        Me.cbFrench.AutoSize = True
        Me.cbFrench.Location = New System.Drawing.Point(16, 30)
        Me.cbFrench.Name = "cbFrench"
        Me.cbFrench.Size = New System.Drawing.Size(114, 17)
        Me.cbFrench.TabIndex = 0
        Me.cbFrench.Text = "Use built-in French"
        Me.cbFrench.UseVisualStyleBackColor = False
        '
        'gbLanguage1
        '
        Me.gbLanguage1.Controls.Add(Me.cbEnglish)
        Me.gbLanguage1.Location = New System.Drawing.Point(12, 16)
        Me.gbLanguage1.Name = "gbLanguage1"
        Me.gbLanguage1.Size = New System.Drawing.Size(304, 65)
        Me.gbLanguage1.TabIndex = 0
        Me.gbLanguage1.TabStop = False
        Me.gbLanguage1.Text = "Language 1"
        '
        'cbEnglish
        '
        Me.cbEnglish.AutoSize = True
        Me.cbEnglish.Location = New System.Drawing.Point(16, 30)
        Me.cbEnglish.Name = "cbEnglish"
        Me.cbEnglish.Size = New System.Drawing.Size(115, 17)
        Me.cbEnglish.TabIndex = 0
        Me.cbEnglish.Text = "Use built-in English"
        Me.cbEnglish.UseVisualStyleBackColor = False
        '
        'OpenImageFileDialog
        '
        Me.OpenImageFileDialog.Filter = "Image Files (*.gif;*.jpg;*.jpeg;*.bmp;*.png|*.gif;*.jpg;*.jpeg;*.bmp;*.png"
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'LcdScreenConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 575)
        Me.Controls.Add(Me.lcdScreenPages)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1957")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.HelpProvider1.SetHelpString(Me, "")
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LcdScreenConfiguration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "LCD Screen Configuration"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.lcdScreenPages.ResumeLayout(False)
        Me.tabMainPage.ResumeLayout(False)
        Me.tabMainPage.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.pbMainPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAboutPage.ResumeLayout(False)
        Me.tabAboutPage.PerformLayout()
        Me.flpAboutPage.ResumeLayout(False)
        Me.pnlImageAboutPage.ResumeLayout(False)
        Me.pnlImageAboutPage.PerformLayout()
        CType(Me.nudImagePadding, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTextAboutPage.ResumeLayout(False)
        Me.pnlTextAboutPage.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.pnlPreviewAboutPage.ResumeLayout(False)
        Me.pnlPreviewAboutPage.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.pbAboutPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPasswords.ResumeLayout(False)
        Me.tabPasswords.PerformLayout()
        Me.gbPasswords.ResumeLayout(False)
        Me.gbPasswords.PerformLayout()
        Me.tabLanguage.ResumeLayout(False)
        Me.gbDefaultLanguage.ResumeLayout(False)
        Me.gbLanguage3.ResumeLayout(False)
        Me.gbLanguage3.PerformLayout()
        Me.gbLanguage2.ResumeLayout(False)
        Me.gbLanguage2.PerformLayout()
        Me.gbLanguage1.ResumeLayout(False)
        Me.gbLanguage1.PerformLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGridBagLayoutManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lcdScreenPages As System.Windows.Forms.TabControl
    Friend WithEvents tabAboutPage As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pbAboutPage As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents cbDisplayStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents OpenImageFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents upbLogo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents lblAboutPageRemainingLines As System.Windows.Forms.Label
    Friend WithEvents llblAddAboutPageLine As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents flpAboutPageTextLines As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tabPasswords As System.Windows.Forms.TabPage
    Friend WithEvents txtManagerPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtAdminPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tabMainPage As System.Windows.Forms.TabPage
    Friend WithEvents lblMainPageRemainingLines As System.Windows.Forms.Label
    Friend WithEvents llblAddMainPageLine As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents flpMainPageTextLines As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbMainPage As System.Windows.Forms.PictureBox
    Friend WithEvents tabLanguage As System.Windows.Forms.TabPage
    Friend WithEvents pnlTextAboutPage As System.Windows.Forms.Panel
    Friend WithEvents pnlImageAboutPage As System.Windows.Forms.Panel
    Friend WithEvents pnlPreviewAboutPage As System.Windows.Forms.Panel
    Friend WithEvents flpAboutPage As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents gbPasswords As System.Windows.Forms.GroupBox
    Friend WithEvents cbEnablePasswords As System.Windows.Forms.CheckBox
    Friend WithEvents cbManagerPassword As System.Windows.Forms.CheckBox
    Friend WithEvents cbGuestPassword As System.Windows.Forms.CheckBox
    Friend WithEvents cbOperatorPassword As System.Windows.Forms.CheckBox
    Friend WithEvents txtGuestPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtOperatorPassword As System.Windows.Forms.TextBox
    Friend WithEvents gbLanguage1 As System.Windows.Forms.GroupBox
    Friend WithEvents gbLanguage2 As System.Windows.Forms.GroupBox
    Friend WithEvents gbLanguage3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbOptional As System.Windows.Forms.CheckBox
    Friend WithEvents cbFrench As System.Windows.Forms.CheckBox
    Friend WithEvents cbEnglish As System.Windows.Forms.CheckBox
    Friend WithEvents cbOptionalLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents gbDefaultLanguage As System.Windows.Forms.GroupBox
    Friend WithEvents cbDefaultLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudImagePadding As System.Windows.Forms.NumericUpDown
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents UltraGridBagLayoutManager1 As Infragistics.Win.Misc.UltraGridBagLayoutManager
    Friend WithEvents favGroupSecurity As LcdScreenFavoritesGroupPermissions
End Class
End Namespace
