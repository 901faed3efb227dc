Namespace Reports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportConfiguration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnPreview = New System.Windows.Forms.Button
        Me.chkPrintTitle = New System.Windows.Forms.CheckBox
        Me.chkPrintDate = New System.Windows.Forms.CheckBox
        Me.chkPrintDeviceName = New System.Windows.Forms.CheckBox
        Me.chkPrintPageNumbers = New System.Windows.Forms.CheckBox
        Me.chkStartOnNewPage = New System.Windows.Forms.CheckBox
        Me.btnPageSetup = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.clbSubreports = New System.Windows.Forms.CheckedListBox
        Me.clbColumns = New System.Windows.Forms.CheckedListBox
        Me.chkPrintProjectProperties = New System.Windows.Forms.CheckBox
        Me.chkPrintGrid = New System.Windows.Forms.CheckBox
        Me.chkHeaderOnNewPage = New System.Windows.Forms.CheckBox
        Me.chkScale = New System.Windows.Forms.CheckBox
        Me.txtMaxWidth = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.gbSelectedColumns = New System.Windows.Forms.GroupBox
        Me.btnAllColumns = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btlAllTables = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.optAutoAdjust = New System.Windows.Forms.RadioButton
        Me.optWidthFromGrid = New System.Windows.Forms.RadioButton
        Me.epMain = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.btnSaveOptions = New System.Windows.Forms.Button
        Me.gbSelectedColumns.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnPreview
        '
        Me.btnPreview.Location = New System.Drawing.Point(421, 385)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(93, 23)
        Me.btnPreview.TabIndex = 0
        Me.btnPreview.Text = "Print Preview..."
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'chkPrintTitle
        '
        Me.chkPrintTitle.AutoSize = True
        Me.chkPrintTitle.Location = New System.Drawing.Point(6, 19)
        Me.chkPrintTitle.Name = "chkPrintTitle"
        Me.chkPrintTitle.Size = New System.Drawing.Size(80, 17)
        Me.chkPrintTitle.TabIndex = 1
        Me.chkPrintTitle.Text = "Include title"
        Me.chkPrintTitle.UseVisualStyleBackColor = True
        '
        'chkPrintDate
        '
        Me.chkPrintDate.AutoSize = True
        Me.chkPrintDate.Location = New System.Drawing.Point(6, 65)
        Me.chkPrintDate.Name = "chkPrintDate"
        Me.chkPrintDate.Size = New System.Drawing.Size(85, 17)
        Me.chkPrintDate.TabIndex = 1
        Me.chkPrintDate.Text = "Include date"
        Me.chkPrintDate.UseVisualStyleBackColor = True
        '
        'chkPrintDeviceName
        '
        Me.chkPrintDeviceName.AutoSize = True
        Me.chkPrintDeviceName.Location = New System.Drawing.Point(6, 88)
        Me.chkPrintDeviceName.Name = "chkPrintDeviceName"
        Me.chkPrintDeviceName.Size = New System.Drawing.Size(125, 17)
        Me.chkPrintDeviceName.TabIndex = 1
        Me.chkPrintDeviceName.Text = "Include device name"
        Me.chkPrintDeviceName.UseVisualStyleBackColor = True
        '
        'chkPrintPageNumbers
        '
        Me.chkPrintPageNumbers.AutoSize = True
        Me.chkPrintPageNumbers.Location = New System.Drawing.Point(6, 111)
        Me.chkPrintPageNumbers.Name = "chkPrintPageNumbers"
        Me.chkPrintPageNumbers.Size = New System.Drawing.Size(131, 17)
        Me.chkPrintPageNumbers.TabIndex = 1
        Me.chkPrintPageNumbers.Text = "Include page numbers"
        Me.chkPrintPageNumbers.UseVisualStyleBackColor = True
        '
        'chkStartOnNewPage
        '
        Me.chkStartOnNewPage.AutoSize = True
        Me.chkStartOnNewPage.Location = New System.Drawing.Point(6, 134)
        Me.chkStartOnNewPage.Name = "chkStartOnNewPage"
        Me.chkStartOnNewPage.Size = New System.Drawing.Size(166, 17)
        Me.chkStartOnNewPage.TabIndex = 1
        Me.chkStartOnNewPage.Text = "Start each table on new page"
        Me.chkStartOnNewPage.UseVisualStyleBackColor = True
        '
        'btnPageSetup
        '
        Me.btnPageSetup.Location = New System.Drawing.Point(322, 385)
        Me.btnPageSetup.Name = "btnPageSetup"
        Me.btnPageSetup.Size = New System.Drawing.Size(93, 23)
        Me.btnPageSetup.TabIndex = 0
        Me.btnPageSetup.Text = "Page Setup..."
        Me.btnPageSetup.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(520, 385)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(93, 23)
        Me.btnPrint.TabIndex = 0
        Me.btnPrint.Text = "Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(100, 17)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(142, 20)
        Me.txtTitle.TabIndex = 2
        Me.txtTitle.Text = "Resource Report"
        '
        'clbSubreports
        '
        Me.clbSubreports.FormattingEnabled = True
        Me.clbSubreports.Location = New System.Drawing.Point(6, 17)
        Me.clbSubreports.Name = "clbSubreports"
        Me.clbSubreports.Size = New System.Drawing.Size(208, 289)
        Me.clbSubreports.TabIndex = 3
        '
        'clbColumns
        '
        Me.clbColumns.CheckOnClick = True
        Me.clbColumns.FormattingEnabled = True
        Me.clbColumns.Location = New System.Drawing.Point(6, 17)
        Me.clbColumns.Name = "clbColumns"
        Me.clbColumns.Size = New System.Drawing.Size(208, 289)
        Me.clbColumns.TabIndex = 4
        '
        'chkPrintProjectProperties
        '
        Me.chkPrintProjectProperties.AutoSize = True
        Me.chkPrintProjectProperties.Location = New System.Drawing.Point(6, 42)
        Me.chkPrintProjectProperties.Name = "chkPrintProjectProperties"
        Me.chkPrintProjectProperties.Size = New System.Drawing.Size(145, 17)
        Me.chkPrintProjectProperties.TabIndex = 1
        Me.chkPrintProjectProperties.Text = "Include project properties"
        Me.chkPrintProjectProperties.UseVisualStyleBackColor = True
        '
        'chkPrintGrid
        '
        Me.chkPrintGrid.AutoSize = True
        Me.chkPrintGrid.Location = New System.Drawing.Point(6, 21)
        Me.chkPrintGrid.Name = "chkPrintGrid"
        Me.chkPrintGrid.Size = New System.Drawing.Size(67, 17)
        Me.chkPrintGrid.TabIndex = 5
        Me.chkPrintGrid.Text = "Print grid"
        Me.chkPrintGrid.UseVisualStyleBackColor = True
        '
        'chkHeaderOnNewPage
        '
        Me.chkHeaderOnNewPage.AutoSize = True
        Me.chkHeaderOnNewPage.Location = New System.Drawing.Point(6, 44)
        Me.chkHeaderOnNewPage.Name = "chkHeaderOnNewPage"
        Me.chkHeaderOnNewPage.Size = New System.Drawing.Size(166, 17)
        Me.chkHeaderOnNewPage.TabIndex = 5
        Me.chkHeaderOnNewPage.Text = "Repeat header on each page"
        Me.chkHeaderOnNewPage.UseVisualStyleBackColor = True
        '
        'chkScale
        '
        Me.chkScale.AutoSize = True
        Me.chkScale.Location = New System.Drawing.Point(6, 67)
        Me.chkScale.Name = "chkScale"
        Me.chkScale.Size = New System.Drawing.Size(76, 17)
        Me.chkScale.TabIndex = 5
        Me.chkScale.Text = "Scale to fit"
        Me.chkScale.UseVisualStyleBackColor = True
        '
        'txtMaxWidth
        '
        Me.txtMaxWidth.Location = New System.Drawing.Point(123, 62)
        Me.txtMaxWidth.Name = "txtMaxWidth"
        Me.txtMaxWidth.Size = New System.Drawing.Size(53, 20)
        Me.txtMaxWidth.TabIndex = 6
        Me.txtMaxWidth.Text = "100"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(619, 385)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'gbSelectedColumns
        '
        Me.gbSelectedColumns.Controls.Add(Me.btnAllColumns)
        Me.gbSelectedColumns.Controls.Add(Me.clbColumns)
        Me.gbSelectedColumns.Location = New System.Drawing.Point(492, 12)
        Me.gbSelectedColumns.Name = "gbSelectedColumns"
        Me.gbSelectedColumns.Size = New System.Drawing.Size(220, 354)
        Me.gbSelectedColumns.TabIndex = 7
        Me.gbSelectedColumns.TabStop = False
        Me.gbSelectedColumns.Text = "Select Columns"
        '
        'btnAllColumns
        '
        Me.btnAllColumns.Location = New System.Drawing.Point(121, 325)
        Me.btnAllColumns.Name = "btnAllColumns"
        Me.btnAllColumns.Size = New System.Drawing.Size(93, 23)
        Me.btnAllColumns.TabIndex = 5
        Me.btnAllColumns.Text = "Select All"
        Me.btnAllColumns.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btlAllTables)
        Me.GroupBox2.Controls.Add(Me.clbSubreports)
        Me.GroupBox2.Location = New System.Drawing.Point(266, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(220, 354)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Select Tables"
        '
        'btlAllTables
        '
        Me.btlAllTables.Location = New System.Drawing.Point(121, 325)
        Me.btlAllTables.Name = "btlAllTables"
        Me.btlAllTables.Size = New System.Drawing.Size(93, 23)
        Me.btlAllTables.TabIndex = 4
        Me.btlAllTables.Text = "Select All"
        Me.btlAllTables.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkPrintTitle)
        Me.GroupBox3.Controls.Add(Me.chkPrintProjectProperties)
        Me.GroupBox3.Controls.Add(Me.txtTitle)
        Me.GroupBox3.Controls.Add(Me.chkPrintDate)
        Me.GroupBox3.Controls.Add(Me.chkPrintDeviceName)
        Me.GroupBox3.Controls.Add(Me.chkPrintPageNumbers)
        Me.GroupBox3.Controls.Add(Me.chkStartOnNewPage)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(248, 162)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Report Options"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.GroupBox5)
        Me.GroupBox4.Controls.Add(Me.chkPrintGrid)
        Me.GroupBox4.Controls.Add(Me.chkHeaderOnNewPage)
        Me.GroupBox4.Controls.Add(Me.chkScale)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 180)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(248, 186)
        Me.GroupBox4.TabIndex = 10
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Table Options"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label1)
        Me.GroupBox5.Controls.Add(Me.optAutoAdjust)
        Me.GroupBox5.Controls.Add(Me.optWidthFromGrid)
        Me.GroupBox5.Controls.Add(Me.txtMaxWidth)
        Me.GroupBox5.Location = New System.Drawing.Point(7, 91)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(235, 88)
        Me.GroupBox5.TabIndex = 6
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Column Width"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Maximum width:"
        '
        'optAutoAdjust
        '
        Me.optAutoAdjust.AutoSize = True
        Me.optAutoAdjust.Location = New System.Drawing.Point(6, 42)
        Me.optAutoAdjust.Name = "optAutoAdjust"
        Me.optAutoAdjust.Size = New System.Drawing.Size(175, 17)
        Me.optAutoAdjust.TabIndex = 1
        Me.optAutoAdjust.TabStop = True
        Me.optAutoAdjust.Text = "Auto adjust column width to text"
        Me.optAutoAdjust.UseVisualStyleBackColor = True
        '
        'optWidthFromGrid
        '
        Me.optWidthFromGrid.AutoSize = True
        Me.optWidthFromGrid.Location = New System.Drawing.Point(6, 19)
        Me.optWidthFromGrid.Name = "optWidthFromGrid"
        Me.optWidthFromGrid.Size = New System.Drawing.Size(150, 17)
        Me.optWidthFromGrid.TabIndex = 0
        Me.optWidthFromGrid.TabStop = True
        Me.optWidthFromGrid.Text = "Same as Resource Viewer"
        Me.optWidthFromGrid.UseVisualStyleBackColor = True
        '
        'epMain
        '
        Me.epMain.ContainerControl = Me
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'btnSaveOptions
        '
        Me.btnSaveOptions.Enabled = False
        Me.btnSaveOptions.Location = New System.Drawing.Point(520, 385)
        Me.btnSaveOptions.Name = "btnSaveOptions"
        Me.btnSaveOptions.Size = New System.Drawing.Size(93, 23)
        Me.btnSaveOptions.TabIndex = 11
        Me.btnSaveOptions.Text = "OK"
        Me.btnSaveOptions.UseVisualStyleBackColor = True
        Me.btnSaveOptions.Visible = False
        '
        'ReportConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(724, 423)
        Me.Controls.Add(Me.btnSaveOptions)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.gbSelectedColumns)
        Me.Controls.Add(Me.btnPageSetup)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnPreview)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "344")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportConfiguration"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Resource Report Print Options"
        Me.gbSelectedColumns.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents chkPrintTitle As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintDeviceName As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintPageNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents chkStartOnNewPage As System.Windows.Forms.CheckBox
    Friend WithEvents btnPageSetup As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents clbSubreports As System.Windows.Forms.CheckedListBox
    Friend WithEvents clbColumns As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkPrintProjectProperties As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintGrid As System.Windows.Forms.CheckBox
    Friend WithEvents chkHeaderOnNewPage As System.Windows.Forms.CheckBox
    Friend WithEvents chkScale As System.Windows.Forms.CheckBox
    Friend WithEvents txtMaxWidth As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents gbSelectedColumns As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optAutoAdjust As System.Windows.Forms.RadioButton
    Friend WithEvents optWidthFromGrid As System.Windows.Forms.RadioButton
    Friend WithEvents btnAllColumns As System.Windows.Forms.Button
    Friend WithEvents btlAllTables As System.Windows.Forms.Button
    Friend WithEvents epMain As System.Windows.Forms.ErrorProvider
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents btnSaveOptions As System.Windows.Forms.Button
End Class
End Namespace
