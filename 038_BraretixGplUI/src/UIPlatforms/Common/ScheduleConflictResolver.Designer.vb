Namespace UIPlatforms.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScheduleConflictResolver
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                UnhookPanelEvents(Me.upnlProject)
                UnhookPanelEvents(Me.upnlDatabase)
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScheduleConflictResolver))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkRepeat = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.upnlDatabase = New Infragistics.Win.Misc.UltraPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDatabaseFileSize = New System.Windows.Forms.Label()
        Me.lblDatabase3 = New System.Windows.Forms.Label()
        Me.lblDatabase5 = New System.Windows.Forms.Label()
        Me.lblDatabase4 = New System.Windows.Forms.Label()
        Me.lblDatabaseDateModified = New System.Windows.Forms.Label()
        Me.lblDatabaseVersion = New System.Windows.Forms.Label()
        Me.picDatabase = New System.Windows.Forms.PictureBox()
        Me.lblDatabaseInfo = New System.Windows.Forms.Label()
        Me.lblDatabaseChoice = New System.Windows.Forms.Label()
        Me.upnlProject = New Infragistics.Win.Misc.UltraPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblProject3 = New System.Windows.Forms.Label()
        Me.lblProject4 = New System.Windows.Forms.Label()
        Me.lblProject5 = New System.Windows.Forms.Label()
        Me.lblProjectVersion = New System.Windows.Forms.Label()
        Me.lblProjectDateModified = New System.Windows.Forms.Label()
        Me.lblProjectFileSize = New System.Windows.Forms.Label()
        Me.picProject = New System.Windows.Forms.PictureBox()
        Me.lblProjectInfo = New System.Windows.Forms.Label()
        Me.lblProjectChoice = New System.Windows.Forms.Label()
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.upnlDatabase.ClientArea.SuspendLayout()
        Me.upnlDatabase.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.picDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upnlProject.ClientArea.SuspendLayout()
        Me.upnlProject.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.picProject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.btnCancel.Location = New System.Drawing.Point(349, 9)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkRepeat)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 321)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(428, 41)
        Me.Panel1.TabIndex = 2
        '
        'chkRepeat
        '
        Me.chkRepeat.AutoSize = True
        Me.chkRepeat.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.chkRepeat.Location = New System.Drawing.Point(12, 12)
        Me.chkRepeat.Name = "chkRepeat"
        Me.chkRepeat.Size = New System.Drawing.Size(176, 17)
        Me.chkRepeat.TabIndex = 2
        Me.chkRepeat.Text = "Do this for the next 1 conflict"
        Me.chkRepeat.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.upnlDatabase)
        Me.Panel2.Controls.Add(Me.upnlProject)
        Me.Panel2.Controls.Add(Me.lblQuestion)
        Me.Panel2.Controls.Add(Me.lblTitle)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(428, 321)
        Me.Panel2.TabIndex = 3
        '
        'upnlDatabase
        '
        Me.upnlDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.BorderColor = System.Drawing.Color.White
        Me.upnlDatabase.Appearance = Appearance1
        Me.upnlDatabase.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'upnlDatabase.ClientArea
        '
        Me.upnlDatabase.ClientArea.Controls.Add(Me.TableLayoutPanel2)
        Me.upnlDatabase.ClientArea.Controls.Add(Me.picDatabase)
        Me.upnlDatabase.ClientArea.Controls.Add(Me.lblDatabaseInfo)
        Me.upnlDatabase.ClientArea.Controls.Add(Me.lblDatabaseChoice)
        Me.upnlDatabase.Location = New System.Drawing.Point(16, 201)
        Me.upnlDatabase.Name = "upnlDatabase"
        Me.upnlDatabase.Size = New System.Drawing.Size(395, 101)
        Me.upnlDatabase.TabIndex = 6
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabaseFileSize, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabase3, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabase5, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabase4, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabaseDateModified, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabaseVersion, 1, 1)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(79, 49)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(309, 46)
        Me.TableLayoutPanel2.TabIndex = 8
        '
        'lblDatabaseFileSize
        '
        Me.lblDatabaseFileSize.AutoSize = True
        Me.lblDatabaseFileSize.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseFileSize.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseFileSize.Location = New System.Drawing.Point(92, 26)
        Me.lblDatabaseFileSize.Name = "lblDatabaseFileSize"
        Me.lblDatabaseFileSize.Size = New System.Drawing.Size(50, 13)
        Me.lblDatabaseFileSize.TabIndex = 6
        Me.lblDatabaseFileSize.Text = "File size:"
        '
        'lblDatabase3
        '
        Me.lblDatabase3.AutoSize = True
        Me.lblDatabase3.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabase3.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabase3.Location = New System.Drawing.Point(3, 0)
        Me.lblDatabase3.Name = "lblDatabase3"
        Me.lblDatabase3.Size = New System.Drawing.Size(83, 13)
        Me.lblDatabase3.TabIndex = 4
        Me.lblDatabase3.Text = "Date modified:"
        '
        'lblDatabase5
        '
        Me.lblDatabase5.AutoSize = True
        Me.lblDatabase5.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabase5.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabase5.Location = New System.Drawing.Point(3, 26)
        Me.lblDatabase5.Name = "lblDatabase5"
        Me.lblDatabase5.Size = New System.Drawing.Size(50, 13)
        Me.lblDatabase5.TabIndex = 7
        Me.lblDatabase5.Text = "File size:"
        '
        'lblDatabase4
        '
        Me.lblDatabase4.AutoSize = True
        Me.lblDatabase4.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabase4.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabase4.Location = New System.Drawing.Point(3, 13)
        Me.lblDatabase4.Name = "lblDatabase4"
        Me.lblDatabase4.Size = New System.Drawing.Size(49, 13)
        Me.lblDatabase4.TabIndex = 4
        Me.lblDatabase4.Text = "Version:"
        '
        'lblDatabaseDateModified
        '
        Me.lblDatabaseDateModified.AutoSize = True
        Me.lblDatabaseDateModified.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseDateModified.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseDateModified.Location = New System.Drawing.Point(92, 0)
        Me.lblDatabaseDateModified.Name = "lblDatabaseDateModified"
        Me.lblDatabaseDateModified.Size = New System.Drawing.Size(83, 13)
        Me.lblDatabaseDateModified.TabIndex = 4
        Me.lblDatabaseDateModified.Text = "Date modified:"
        '
        'lblDatabaseVersion
        '
        Me.lblDatabaseVersion.AutoSize = True
        Me.lblDatabaseVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseVersion.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseVersion.Location = New System.Drawing.Point(92, 13)
        Me.lblDatabaseVersion.Name = "lblDatabaseVersion"
        Me.lblDatabaseVersion.Size = New System.Drawing.Size(49, 13)
        Me.lblDatabaseVersion.TabIndex = 4
        Me.lblDatabaseVersion.Text = "Version:"
        '
        'picDatabase
        '
        Me.picDatabase.BackColor = System.Drawing.Color.Transparent
        Me.picDatabase.Image = CType(resources.GetObject("picDatabase.Image"), System.Drawing.Image)
        Me.picDatabase.Location = New System.Drawing.Point(20, 52)
        Me.picDatabase.Name = "picDatabase"
        Me.picDatabase.Size = New System.Drawing.Size(32, 32)
        Me.picDatabase.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picDatabase.TabIndex = 5
        Me.picDatabase.TabStop = False
        '
        'lblDatabaseInfo
        '
        Me.lblDatabaseInfo.AutoSize = True
        Me.lblDatabaseInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblDatabaseInfo.Location = New System.Drawing.Point(7, 27)
        Me.lblDatabaseInfo.Name = "lblDatabaseInfo"
        Me.lblDatabaseInfo.Size = New System.Drawing.Size(368, 13)
        Me.lblDatabaseInfo.TabIndex = 3
        Me.lblDatabaseInfo.Text = "Replace the schedule in the project by the one stored in the database."
        '
        'lblDatabaseChoice
        '
        Me.lblDatabaseChoice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDatabaseChoice.AutoSize = True
        Me.lblDatabaseChoice.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseChoice.Font = New System.Drawing.Font("Segoe UI", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseChoice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblDatabaseChoice.Location = New System.Drawing.Point(6, 1)
        Me.lblDatabaseChoice.Name = "lblDatabaseChoice"
        Me.lblDatabaseChoice.Size = New System.Drawing.Size(236, 21)
        Me.lblDatabaseChoice.TabIndex = 0
        Me.lblDatabaseChoice.Text = "Use the schedule in the database"
        '
        'upnlProject
        '
        Me.upnlProject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.BorderColor = System.Drawing.Color.White
        Me.upnlProject.Appearance = Appearance2
        Me.upnlProject.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'upnlProject.ClientArea
        '
        Me.upnlProject.ClientArea.Controls.Add(Me.TableLayoutPanel1)
        Me.upnlProject.ClientArea.Controls.Add(Me.picProject)
        Me.upnlProject.ClientArea.Controls.Add(Me.lblProjectInfo)
        Me.upnlProject.ClientArea.Controls.Add(Me.lblProjectChoice)
        Me.upnlProject.Location = New System.Drawing.Point(16, 88)
        Me.upnlProject.Name = "upnlProject"
        Me.upnlProject.Size = New System.Drawing.Size(395, 101)
        Me.upnlProject.TabIndex = 5
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblProject3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProject4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProject5, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProjectVersion, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProjectDateModified, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProjectFileSize, 1, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(79, 49)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(309, 45)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'lblProject3
        '
        Me.lblProject3.AutoSize = True
        Me.lblProject3.BackColor = System.Drawing.Color.Transparent
        Me.lblProject3.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProject3.Location = New System.Drawing.Point(3, 0)
        Me.lblProject3.Name = "lblProject3"
        Me.lblProject3.Size = New System.Drawing.Size(83, 13)
        Me.lblProject3.TabIndex = 4
        Me.lblProject3.Text = "Date modified:"
        '
        'lblProject4
        '
        Me.lblProject4.AutoSize = True
        Me.lblProject4.BackColor = System.Drawing.Color.Transparent
        Me.lblProject4.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProject4.Location = New System.Drawing.Point(3, 13)
        Me.lblProject4.Name = "lblProject4"
        Me.lblProject4.Size = New System.Drawing.Size(49, 13)
        Me.lblProject4.TabIndex = 4
        Me.lblProject4.Text = "Version:"
        '
        'lblProject5
        '
        Me.lblProject5.AutoSize = True
        Me.lblProject5.BackColor = System.Drawing.Color.Transparent
        Me.lblProject5.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProject5.Location = New System.Drawing.Point(3, 26)
        Me.lblProject5.Name = "lblProject5"
        Me.lblProject5.Size = New System.Drawing.Size(50, 13)
        Me.lblProject5.TabIndex = 4
        Me.lblProject5.Text = "File size:"
        '
        'lblProjectVersion
        '
        Me.lblProjectVersion.AutoSize = True
        Me.lblProjectVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblProjectVersion.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProjectVersion.Location = New System.Drawing.Point(92, 13)
        Me.lblProjectVersion.Name = "lblProjectVersion"
        Me.lblProjectVersion.Size = New System.Drawing.Size(49, 13)
        Me.lblProjectVersion.TabIndex = 4
        Me.lblProjectVersion.Text = "Version:"
        '
        'lblProjectDateModified
        '
        Me.lblProjectDateModified.AutoSize = True
        Me.lblProjectDateModified.BackColor = System.Drawing.Color.Transparent
        Me.lblProjectDateModified.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProjectDateModified.Location = New System.Drawing.Point(92, 0)
        Me.lblProjectDateModified.Name = "lblProjectDateModified"
        Me.lblProjectDateModified.Size = New System.Drawing.Size(83, 13)
        Me.lblProjectDateModified.TabIndex = 4
        Me.lblProjectDateModified.Text = "Date modified:"
        '
        'lblProjectFileSize
        '
        Me.lblProjectFileSize.AutoSize = True
        Me.lblProjectFileSize.BackColor = System.Drawing.Color.Transparent
        Me.lblProjectFileSize.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProjectFileSize.Location = New System.Drawing.Point(92, 26)
        Me.lblProjectFileSize.Name = "lblProjectFileSize"
        Me.lblProjectFileSize.Size = New System.Drawing.Size(50, 13)
        Me.lblProjectFileSize.TabIndex = 4
        Me.lblProjectFileSize.Text = "File size:"
        '
        'picProject
        '
        Me.picProject.BackColor = System.Drawing.Color.Transparent
        Me.picProject.Image = My.Resources.Resources.Equerre
        Me.picProject.Location = New System.Drawing.Point(20, 52)
        Me.picProject.Name = "picProject"
        Me.picProject.Size = New System.Drawing.Size(32, 32)
        Me.picProject.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picProject.TabIndex = 5
        Me.picProject.TabStop = False
        '
        'lblProjectInfo
        '
        Me.lblProjectInfo.AutoSize = True
        Me.lblProjectInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblProjectInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProjectInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblProjectInfo.Location = New System.Drawing.Point(7, 27)
        Me.lblProjectInfo.Name = "lblProjectInfo"
        Me.lblProjectInfo.Size = New System.Drawing.Size(368, 13)
        Me.lblProjectInfo.TabIndex = 3
        Me.lblProjectInfo.Text = "Replace the schedule in the database by the one stored in the project."
        '
        'lblProjectChoice
        '
        Me.lblProjectChoice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProjectChoice.AutoSize = True
        Me.lblProjectChoice.BackColor = System.Drawing.Color.Transparent
        Me.lblProjectChoice.Font = New System.Drawing.Font("Segoe UI", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectChoice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblProjectChoice.Location = New System.Drawing.Point(6, 1)
        Me.lblProjectChoice.Name = "lblProjectChoice"
        Me.lblProjectChoice.Size = New System.Drawing.Size(222, 21)
        Me.lblProjectChoice.TabIndex = 0
        Me.lblProjectChoice.Text = "Use the schedule in the project"
        '
        'lblQuestion
        '
        Me.lblQuestion.AutoSize = True
        Me.lblQuestion.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblQuestion.Location = New System.Drawing.Point(13, 59)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(192, 13)
        Me.lblQuestion.TabIndex = 0
        Me.lblQuestion.Text = "Select the schedule you want to use"
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(393, 50)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "The schedule in the project is not the same as the one that is stored in the data" & _
            "base."
        '
        'ScheduleConflictResolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(428, 362)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ScheduleConflictResolver"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Schedule Conflict"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.upnlDatabase.ClientArea.ResumeLayout(False)
        Me.upnlDatabase.ClientArea.PerformLayout()
        Me.upnlDatabase.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.picDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upnlProject.ClientArea.ResumeLayout(False)
        Me.upnlProject.ClientArea.PerformLayout()
        Me.upnlProject.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.picProject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblProjectDateModified As System.Windows.Forms.Label
    Friend WithEvents lblProjectVersion As System.Windows.Forms.Label
    Friend WithEvents lblProject4 As System.Windows.Forms.Label
    Friend WithEvents lblProject3 As System.Windows.Forms.Label
    Friend WithEvents lblProjectInfo As System.Windows.Forms.Label
    Friend WithEvents upnlProject As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents lblProjectChoice As System.Windows.Forms.Label
    Friend WithEvents upnlDatabase As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents picDatabase As System.Windows.Forms.PictureBox
    Friend WithEvents lblDatabaseInfo As System.Windows.Forms.Label
    Friend WithEvents lblDatabase3 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseDateModified As System.Windows.Forms.Label
    Friend WithEvents lblDatabase4 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseVersion As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseChoice As System.Windows.Forms.Label
    Friend WithEvents picProject As System.Windows.Forms.PictureBox
    Friend WithEvents chkRepeat As System.Windows.Forms.CheckBox
    Friend WithEvents lblDatabase5 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseFileSize As System.Windows.Forms.Label
    Friend WithEvents lblProject5 As System.Windows.Forms.Label
    Friend WithEvents lblProjectFileSize As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
