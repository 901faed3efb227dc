Namespace Printing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageSetupDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.cboPrinter = New System.Windows.Forms.ComboBox()
        Me.gbPrintOrientation = New System.Windows.Forms.GroupBox()
        Me.optPrintPortrait = New System.Windows.Forms.RadioButton()
        Me.optPrintLandscape = New System.Windows.Forms.RadioButton()
        Me.cboPaperSize = New System.Windows.Forms.ComboBox()
        Me.lblPrintHeight = New System.Windows.Forms.Label()
        Me.lblPrintWidth = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.picPrintOrientation = New System.Windows.Forms.PictureBox()
        Me.epMain = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.gbPrinter = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gbPaper = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboSource = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbMargins = New System.Windows.Forms.GroupBox()
        Me.txtBottom = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtTop = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRight = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtLeft = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optSizeAsPrinter = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCustomHeight = New System.Windows.Forms.TextBox()
        Me.txtCustomWidth = New System.Windows.Forms.TextBox()
        Me.cboPredefined = New System.Windows.Forms.ComboBox()
        Me.optSizeCustom = New System.Windows.Forms.RadioButton()
        Me.optSizePredefined = New System.Windows.Forms.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.optZoomFit = New System.Windows.Forms.RadioButton()
        Me.optZoomTo = New System.Windows.Forms.RadioButton()
        Me.cboZoom = New System.Windows.Forms.ComboBox()
        Me.gbOrientation = New System.Windows.Forms.GroupBox()
        Me.optPortrait = New System.Windows.Forms.RadioButton()
        Me.optLandscape = New System.Windows.Forms.RadioButton()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.picOrientation = New System.Windows.Forms.PictureBox()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.RadioButton9 = New System.Windows.Forms.RadioButton()
        Me.RadioButton8 = New System.Windows.Forms.RadioButton()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbPrintOrientation.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picPrintOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.FlowLayoutPanel3.SuspendLayout()
        Me.gbPrinter.SuspendLayout()
        Me.gbPaper.SuspendLayout()
        Me.gbMargins.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbOrientation.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.picOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(212, 408)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'cboPrinter
        '
        Me.cboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinter.FormattingEnabled = True
        Me.cboPrinter.Location = New System.Drawing.Point(71, 19)
        Me.cboPrinter.Name = "cboPrinter"
        Me.cboPrinter.Size = New System.Drawing.Size(223, 21)
        Me.cboPrinter.TabIndex = 0
        '
        'gbPrintOrientation
        '
        Me.gbPrintOrientation.Controls.Add(Me.optPrintPortrait)
        Me.gbPrintOrientation.Controls.Add(Me.optPrintLandscape)
        Me.gbPrintOrientation.Location = New System.Drawing.Point(3, 243)
        Me.gbPrintOrientation.Name = "gbPrintOrientation"
        Me.gbPrintOrientation.Size = New System.Drawing.Size(162, 82)
        Me.gbPrintOrientation.TabIndex = 2
        Me.gbPrintOrientation.TabStop = False
        Me.gbPrintOrientation.Text = "Orientation"
        '
        'optPrintPortrait
        '
        Me.optPrintPortrait.AutoSize = True
        Me.optPrintPortrait.Location = New System.Drawing.Point(18, 19)
        Me.optPrintPortrait.Name = "optPrintPortrait"
        Me.optPrintPortrait.Size = New System.Drawing.Size(58, 17)
        Me.optPrintPortrait.TabIndex = 0
        Me.optPrintPortrait.TabStop = True
        Me.optPrintPortrait.Text = "Portrait"
        Me.optPrintPortrait.UseVisualStyleBackColor = True
        '
        'optPrintLandscape
        '
        Me.optPrintLandscape.AutoSize = True
        Me.optPrintLandscape.Location = New System.Drawing.Point(18, 42)
        Me.optPrintLandscape.Name = "optPrintLandscape"
        Me.optPrintLandscape.Size = New System.Drawing.Size(78, 17)
        Me.optPrintLandscape.TabIndex = 1
        Me.optPrintLandscape.TabStop = True
        Me.optPrintLandscape.Text = "Landscape"
        Me.optPrintLandscape.UseVisualStyleBackColor = True
        '
        'cboPaperSize
        '
        Me.cboPaperSize.DropDownHeight = 400
        Me.cboPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaperSize.FormattingEnabled = True
        Me.cboPaperSize.IntegralHeight = False
        Me.cboPaperSize.Location = New System.Drawing.Point(71, 19)
        Me.cboPaperSize.Name = "cboPaperSize"
        Me.cboPaperSize.Size = New System.Drawing.Size(223, 21)
        Me.cboPaperSize.TabIndex = 0
        '
        'lblPrintHeight
        '
        Me.lblPrintHeight.Location = New System.Drawing.Point(17, 30)
        Me.lblPrintHeight.Name = "lblPrintHeight"
        Me.lblPrintHeight.Size = New System.Drawing.Size(50, 13)
        Me.lblPrintHeight.TabIndex = 3
        Me.lblPrintHeight.Text = "height"
        Me.lblPrintHeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPrintWidth
        '
        Me.lblPrintWidth.Location = New System.Drawing.Point(66, 65)
        Me.lblPrintWidth.Name = "lblPrintWidth"
        Me.lblPrintWidth.Size = New System.Drawing.Size(56, 13)
        Me.lblPrintWidth.TabIndex = 3
        Me.lblPrintWidth.Text = "width"
        Me.lblPrintWidth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.picPrintOrientation)
        Me.GroupBox1.Controls.Add(Me.lblPrintHeight)
        Me.GroupBox1.Controls.Add(Me.lblPrintWidth)
        Me.GroupBox1.Location = New System.Drawing.Point(171, 243)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(162, 82)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'picPrintOrientation
        '
        Me.picPrintOrientation.Location = New System.Drawing.Point(69, 13)
        Me.picPrintOrientation.Name = "picPrintOrientation"
        Me.picPrintOrientation.Size = New System.Drawing.Size(50, 50)
        Me.picPrintOrientation.TabIndex = 4
        Me.picPrintOrientation.TabStop = False
        '
        'epMain
        '
        Me.epMain.ContainerControl = Me
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(6, 9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(352, 392)
        Me.TabControl1.TabIndex = 4
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.FlowLayoutPanel3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage1.Size = New System.Drawing.Size(344, 366)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Print Setup"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel3
        '
        Me.FlowLayoutPanel3.Controls.Add(Me.gbPrinter)
        Me.FlowLayoutPanel3.Controls.Add(Me.gbPaper)
        Me.FlowLayoutPanel3.Controls.Add(Me.gbMargins)
        Me.FlowLayoutPanel3.Controls.Add(Me.gbPrintOrientation)
        Me.FlowLayoutPanel3.Controls.Add(Me.GroupBox1)
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanel3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(338, 360)
        Me.FlowLayoutPanel3.TabIndex = 14
        '
        'gbPrinter
        '
        Me.gbPrinter.Controls.Add(Me.Label2)
        Me.gbPrinter.Controls.Add(Me.cboPrinter)
        Me.gbPrinter.Location = New System.Drawing.Point(3, 3)
        Me.gbPrinter.Name = "gbPrinter"
        Me.gbPrinter.Size = New System.Drawing.Size(330, 58)
        Me.gbPrinter.TabIndex = 13
        Me.gbPrinter.TabStop = False
        Me.gbPrinter.Text = "Printer"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Name:"
        '
        'gbPaper
        '
        Me.gbPaper.Controls.Add(Me.Label3)
        Me.gbPaper.Controls.Add(Me.cboPaperSize)
        Me.gbPaper.Controls.Add(Me.cboSource)
        Me.gbPaper.Controls.Add(Me.Label1)
        Me.gbPaper.Location = New System.Drawing.Point(3, 67)
        Me.gbPaper.Name = "gbPaper"
        Me.gbPaper.Size = New System.Drawing.Size(330, 82)
        Me.gbPaper.TabIndex = 11
        Me.gbPaper.TabStop = False
        Me.gbPaper.Text = "Paper"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Source:"
        '
        'cboSource
        '
        Me.cboSource.DropDownHeight = 400
        Me.cboSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSource.FormattingEnabled = True
        Me.cboSource.IntegralHeight = False
        Me.cboSource.Location = New System.Drawing.Point(71, 52)
        Me.cboSource.Name = "cboSource"
        Me.cboSource.Size = New System.Drawing.Size(223, 21)
        Me.cboSource.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Size:"
        '
        'gbMargins
        '
        Me.gbMargins.Controls.Add(Me.txtBottom)
        Me.gbMargins.Controls.Add(Me.Label7)
        Me.gbMargins.Controls.Add(Me.txtTop)
        Me.gbMargins.Controls.Add(Me.Label6)
        Me.gbMargins.Controls.Add(Me.txtRight)
        Me.gbMargins.Controls.Add(Me.Label5)
        Me.gbMargins.Controls.Add(Me.txtLeft)
        Me.gbMargins.Controls.Add(Me.Label4)
        Me.gbMargins.Location = New System.Drawing.Point(3, 155)
        Me.gbMargins.Name = "gbMargins"
        Me.gbMargins.Size = New System.Drawing.Size(330, 82)
        Me.gbMargins.TabIndex = 12
        Me.gbMargins.TabStop = False
        Me.gbMargins.Text = "Margins (inches)"
        '
        'txtBottom
        '
        Me.txtBottom.Location = New System.Drawing.Point(233, 53)
        Me.txtBottom.Name = "txtBottom"
        Me.txtBottom.Size = New System.Drawing.Size(61, 20)
        Me.txtBottom.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(182, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Bottom:"
        '
        'txtTop
        '
        Me.txtTop.Location = New System.Drawing.Point(71, 50)
        Me.txtTop.Name = "txtTop"
        Me.txtTop.Size = New System.Drawing.Size(61, 20)
        Me.txtTop.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 53)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Top:"
        '
        'txtRight
        '
        Me.txtRight.Location = New System.Drawing.Point(233, 24)
        Me.txtRight.Name = "txtRight"
        Me.txtRight.Size = New System.Drawing.Size(61, 20)
        Me.txtRight.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(182, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Right:"
        '
        'txtLeft
        '
        Me.txtLeft.Location = New System.Drawing.Point(71, 24)
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.Size = New System.Drawing.Size(61, 20)
        Me.txtLeft.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(28, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Left:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.FlowLayoutPanel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage2.Size = New System.Drawing.Size(344, 366)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Page Size"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBox3)
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBox4)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbOrientation)
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBox6)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(338, 360)
        Me.FlowLayoutPanel1.TabIndex = 9
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.FlowLayoutPanel2)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(330, 176)
        Me.GroupBox3.TabIndex = 19
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Size"
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel2.Controls.Add(Me.Panel1)
        Me.FlowLayoutPanel2.Controls.Add(Me.Panel2)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.FlowLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(324, 157)
        Me.FlowLayoutPanel2.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optSizeAsPrinter)
        Me.Panel1.Location = New System.Drawing.Point(2, 2)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(322, 20)
        Me.Panel1.TabIndex = 2
        '
        'optSizeAsPrinter
        '
        Me.optSizeAsPrinter.AutoSize = True
        Me.optSizeAsPrinter.Checked = True
        Me.optSizeAsPrinter.Location = New System.Drawing.Point(12, 2)
        Me.optSizeAsPrinter.Name = "optSizeAsPrinter"
        Me.optSizeAsPrinter.Size = New System.Drawing.Size(119, 17)
        Me.optSizeAsPrinter.TabIndex = 2
        Me.optSizeAsPrinter.TabStop = True
        Me.optSizeAsPrinter.Text = "Same as printer size"
        Me.optSizeAsPrinter.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.txtCustomHeight)
        Me.Panel2.Controls.Add(Me.txtCustomWidth)
        Me.Panel2.Controls.Add(Me.cboPredefined)
        Me.Panel2.Controls.Add(Me.optSizeCustom)
        Me.Panel2.Controls.Add(Me.optSizePredefined)
        Me.Panel2.Location = New System.Drawing.Point(2, 22)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(322, 132)
        Me.Panel2.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(119, 100)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "X"
        '
        'txtCustomHeight
        '
        Me.txtCustomHeight.Location = New System.Drawing.Point(142, 97)
        Me.txtCustomHeight.Name = "txtCustomHeight"
        Me.txtCustomHeight.Size = New System.Drawing.Size(61, 20)
        Me.txtCustomHeight.TabIndex = 12
        '
        'txtCustomWidth
        '
        Me.txtCustomWidth.Location = New System.Drawing.Point(56, 97)
        Me.txtCustomWidth.Name = "txtCustomWidth"
        Me.txtCustomWidth.Size = New System.Drawing.Size(61, 20)
        Me.txtCustomWidth.TabIndex = 11
        '
        'cboPredefined
        '
        Me.cboPredefined.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPredefined.FormattingEnabled = True
        Me.cboPredefined.Location = New System.Drawing.Point(56, 37)
        Me.cboPredefined.Name = "cboPredefined"
        Me.cboPredefined.Size = New System.Drawing.Size(223, 21)
        Me.cboPredefined.TabIndex = 10
        '
        'optSizeCustom
        '
        Me.optSizeCustom.AutoSize = True
        Me.optSizeCustom.Location = New System.Drawing.Point(12, 68)
        Me.optSizeCustom.Name = "optSizeCustom"
        Me.optSizeCustom.Size = New System.Drawing.Size(121, 17)
        Me.optSizeCustom.TabIndex = 8
        Me.optSizeCustom.Text = "Custom size (inches)"
        Me.optSizeCustom.UseVisualStyleBackColor = True
        '
        'optSizePredefined
        '
        Me.optSizePredefined.AutoSize = True
        Me.optSizePredefined.Location = New System.Drawing.Point(12, 9)
        Me.optSizePredefined.Name = "optSizePredefined"
        Me.optSizePredefined.Size = New System.Drawing.Size(100, 17)
        Me.optSizePredefined.TabIndex = 9
        Me.optSizePredefined.Text = "Pre-defined size"
        Me.optSizePredefined.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.optZoomFit)
        Me.GroupBox4.Controls.Add(Me.optZoomTo)
        Me.GroupBox4.Controls.Add(Me.cboZoom)
        Me.GroupBox4.Location = New System.Drawing.Point(3, 185)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(330, 82)
        Me.GroupBox4.TabIndex = 20
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Print Zoom"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(154, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(15, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "%"
        '
        'optZoomFit
        '
        Me.optZoomFit.AutoSize = True
        Me.optZoomFit.Location = New System.Drawing.Point(18, 46)
        Me.optZoomFit.Name = "optZoomFit"
        Me.optZoomFit.Size = New System.Drawing.Size(96, 17)
        Me.optZoomFit.TabIndex = 6
        Me.optZoomFit.TabStop = True
        Me.optZoomFit.Text = "Fit to one page"
        Me.optZoomFit.UseVisualStyleBackColor = True
        '
        'optZoomTo
        '
        Me.optZoomTo.AutoSize = True
        Me.optZoomTo.Location = New System.Drawing.Point(18, 23)
        Me.optZoomTo.Name = "optZoomTo"
        Me.optZoomTo.Size = New System.Drawing.Size(69, 17)
        Me.optZoomTo.TabIndex = 6
        Me.optZoomTo.TabStop = True
        Me.optZoomTo.Text = "Adjust to:"
        Me.optZoomTo.UseVisualStyleBackColor = True
        '
        'cboZoom
        '
        Me.cboZoom.DropDownHeight = 400
        Me.cboZoom.FormattingEnabled = True
        Me.cboZoom.IntegralHeight = False
        Me.cboZoom.Items.AddRange(New Object() {"400", "200", "100", "50", "25"})
        Me.cboZoom.Location = New System.Drawing.Point(96, 22)
        Me.cboZoom.Name = "cboZoom"
        Me.cboZoom.Size = New System.Drawing.Size(56, 21)
        Me.cboZoom.TabIndex = 5
        '
        'gbOrientation
        '
        Me.gbOrientation.Controls.Add(Me.optPortrait)
        Me.gbOrientation.Controls.Add(Me.optLandscape)
        Me.gbOrientation.Location = New System.Drawing.Point(3, 273)
        Me.gbOrientation.Name = "gbOrientation"
        Me.gbOrientation.Size = New System.Drawing.Size(162, 82)
        Me.gbOrientation.TabIndex = 21
        Me.gbOrientation.TabStop = False
        Me.gbOrientation.Text = "Orientation"
        '
        'optPortrait
        '
        Me.optPortrait.AutoSize = True
        Me.optPortrait.Location = New System.Drawing.Point(18, 19)
        Me.optPortrait.Name = "optPortrait"
        Me.optPortrait.Size = New System.Drawing.Size(58, 17)
        Me.optPortrait.TabIndex = 2
        Me.optPortrait.TabStop = True
        Me.optPortrait.Text = "Portrait"
        Me.optPortrait.UseVisualStyleBackColor = True
        '
        'optLandscape
        '
        Me.optLandscape.AutoSize = True
        Me.optLandscape.Location = New System.Drawing.Point(18, 42)
        Me.optLandscape.Name = "optLandscape"
        Me.optLandscape.Size = New System.Drawing.Size(78, 17)
        Me.optLandscape.TabIndex = 2
        Me.optLandscape.TabStop = True
        Me.optLandscape.Text = "Landscape"
        Me.optLandscape.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.picOrientation)
        Me.GroupBox6.Controls.Add(Me.lblHeight)
        Me.GroupBox6.Controls.Add(Me.lblWidth)
        Me.GroupBox6.Location = New System.Drawing.Point(171, 273)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(162, 82)
        Me.GroupBox6.TabIndex = 22
        Me.GroupBox6.TabStop = False
        '
        'picOrientation
        '
        Me.picOrientation.Location = New System.Drawing.Point(69, 13)
        Me.picOrientation.Name = "picOrientation"
        Me.picOrientation.Size = New System.Drawing.Size(50, 50)
        Me.picOrientation.TabIndex = 4
        Me.picOrientation.TabStop = False
        '
        'lblHeight
        '
        Me.lblHeight.Location = New System.Drawing.Point(17, 30)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(50, 13)
        Me.lblHeight.TabIndex = 3
        Me.lblHeight.Text = "height"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblWidth
        '
        Me.lblWidth.Location = New System.Drawing.Point(66, 65)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(56, 13)
        Me.lblWidth.TabIndex = 3
        Me.lblWidth.Text = "width"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RadioButton9
        '
        Me.RadioButton9.AutoSize = True
        Me.RadioButton9.Location = New System.Drawing.Point(18, 46)
        Me.RadioButton9.Name = "RadioButton9"
        Me.RadioButton9.Size = New System.Drawing.Size(96, 17)
        Me.RadioButton9.TabIndex = 6
        Me.RadioButton9.TabStop = True
        Me.RadioButton9.Text = "Fit to one page"
        Me.RadioButton9.UseVisualStyleBackColor = True
        '
        'RadioButton8
        '
        Me.RadioButton8.AutoSize = True
        Me.RadioButton8.Location = New System.Drawing.Point(18, 23)
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Size = New System.Drawing.Size(69, 17)
        Me.RadioButton8.TabIndex = 6
        Me.RadioButton8.TabStop = True
        Me.RadioButton8.Text = "Adjust to:"
        Me.RadioButton8.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownHeight = 400
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.IntegralHeight = False
        Me.ComboBox1.Items.AddRange(New Object() {"400%", "200%", "100%", "50%", "25%"})
        Me.ComboBox1.Location = New System.Drawing.Point(96, 22)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(78, 21)
        Me.ComboBox1.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(138, 118)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(14, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "X"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(157, 115)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(61, 20)
        Me.TextBox5.TabIndex = 6
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(71, 115)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(61, 20)
        Me.TextBox6.TabIndex = 5
        '
        'ComboBox3
        '
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Items.AddRange(New Object() {"Letter (8.5in X 11in)", "Legal (8.5in X 14in)", "Tabloid (11in X 17in)", "A4 (210mm X 294mm)", "A3 (297mm X 420mm)", "A2 (420mm X 594mm)"})
        Me.ComboBox3.Location = New System.Drawing.Point(71, 65)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(223, 21)
        Me.ComboBox3.TabIndex = 4
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(18, 19)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(119, 17)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Same as printer size"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(18, 92)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(121, 17)
        Me.RadioButton3.TabIndex = 0
        Me.RadioButton3.Text = "Custom size (inches)"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(18, 42)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(100, 17)
        Me.RadioButton2.TabIndex = 0
        Me.RadioButton2.Text = "Pre-defined size"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'PageSetupDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(364, 447)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "326")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PageSetupDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Page Setup"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbPrintOrientation.ResumeLayout(False)
        Me.gbPrintOrientation.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.picPrintOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.FlowLayoutPanel3.ResumeLayout(False)
        Me.gbPrinter.ResumeLayout(False)
        Me.gbPrinter.PerformLayout()
        Me.gbPaper.ResumeLayout(False)
        Me.gbPaper.PerformLayout()
        Me.gbMargins.ResumeLayout(False)
        Me.gbMargins.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.gbOrientation.ResumeLayout(False)
        Me.gbOrientation.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        CType(Me.picOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents cboPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents gbPrintOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents optPrintPortrait As System.Windows.Forms.RadioButton
    Friend WithEvents optPrintLandscape As System.Windows.Forms.RadioButton
    Friend WithEvents cboPaperSize As System.Windows.Forms.ComboBox
    Friend WithEvents lblPrintHeight As System.Windows.Forms.Label
    Friend WithEvents lblPrintWidth As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents epMain As System.Windows.Forms.ErrorProvider
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents gbMargins As System.Windows.Forms.GroupBox
    Friend WithEvents txtBottom As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtTop As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtRight As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLeft As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gbPrinter As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbPaper As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboSource As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RadioButton9 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents picPrintOrientation As System.Windows.Forms.PictureBox
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents UltraFlowLayoutManager1 As Infragistics.Win.Misc.UltraFlowLayoutManager
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents optZoomFit As System.Windows.Forms.RadioButton
    Friend WithEvents optZoomTo As System.Windows.Forms.RadioButton
    Friend WithEvents cboZoom As System.Windows.Forms.ComboBox
    Friend WithEvents gbOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents optPortrait As System.Windows.Forms.RadioButton
    Friend WithEvents optLandscape As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents picOrientation As System.Windows.Forms.PictureBox
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optSizeAsPrinter As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtCustomHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtCustomWidth As System.Windows.Forms.TextBox
    Friend WithEvents cboPredefined As System.Windows.Forms.ComboBox
    Friend WithEvents optSizeCustom As System.Windows.Forms.RadioButton
    Friend WithEvents optSizePredefined As System.Windows.Forms.RadioButton
    Friend WithEvents FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
End Class
End Namespace
