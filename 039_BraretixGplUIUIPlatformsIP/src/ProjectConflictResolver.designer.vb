<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProjectConflictResolver
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()

                ' Disconnect the panel events
                UnhookPanelEvents(upnlDevice)
                UnhookPanelEvents(upnlDatabase)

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
        Dim Appearance57 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProjectConflictResolver))
        Dim Appearance56 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lnkBackupLocation = New System.Windows.Forms.LinkLabel
        Me.chkBackup = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.upnlDatabase = New Infragistics.Win.Misc.UltraPanel
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.lblDatabaseComputerName = New System.Windows.Forms.Label
        Me.lblDatabase5 = New System.Windows.Forms.Label
        Me.lblDatabase3 = New System.Windows.Forms.Label
        Me.lblDatabase4 = New System.Windows.Forms.Label
        Me.lblDatabaseModifiedBy = New System.Windows.Forms.Label
        Me.lblDatabaseDateModified = New System.Windows.Forms.Label
        Me.picDatabase = New System.Windows.Forms.PictureBox
        Me.lblDatabaseInfo = New System.Windows.Forms.Label
        Me.lblDatabaseChoice = New System.Windows.Forms.Label
        Me.upnlDevice = New Infragistics.Win.Misc.UltraPanel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.lblProject3 = New System.Windows.Forms.Label
        Me.lblProject4 = New System.Windows.Forms.Label
        Me.lblDeviceComputerName = New System.Windows.Forms.Label
        Me.lblDeviceDateModified = New System.Windows.Forms.Label
        Me.lblDeviceModifiedBy = New System.Windows.Forms.Label
        Me.lblProject5 = New System.Windows.Forms.Label
        Me.picDevice = New System.Windows.Forms.PictureBox
        Me.lblDeviceInfo = New System.Windows.Forms.Label
        Me.lblDeviceChoice = New System.Windows.Forms.Label
        Me.lblQuestion = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.upnlDatabase.ClientArea.SuspendLayout()
        Me.upnlDatabase.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.picDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upnlDevice.ClientArea.SuspendLayout()
        Me.upnlDevice.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.picDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(349, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lnkBackupLocation)
        Me.Panel1.Controls.Add(Me.chkBackup)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 322)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(428, 40)
        Me.Panel1.TabIndex = 2
        '
        'lnkBackupLocation
        '
        Me.lnkBackupLocation.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkBackupLocation.Location = New System.Drawing.Point(126, 3)
        Me.lnkBackupLocation.Name = "lnkBackupLocation"
        Me.lnkBackupLocation.Size = New System.Drawing.Size(214, 34)
        Me.lnkBackupLocation.TabIndex = 4
        Me.lnkBackupLocation.TabStop = True
        Me.lnkBackupLocation.Text = "C:\Backup"
        Me.lnkBackupLocation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBackup
        '
        Me.chkBackup.AutoSize = True
        Me.chkBackup.Location = New System.Drawing.Point(12, 12)
        Me.chkBackup.Name = "chkBackup"
        Me.chkBackup.Size = New System.Drawing.Size(103, 17)
        Me.chkBackup.TabIndex = 2
        Me.chkBackup.Text = "Backup projects"
        Me.chkBackup.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.upnlDatabase)
        Me.Panel2.Controls.Add(Me.upnlDevice)
        Me.Panel2.Controls.Add(Me.lblQuestion)
        Me.Panel2.Controls.Add(Me.lblTitle)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(428, 322)
        Me.Panel2.TabIndex = 3
        '
        'upnlDatabase
        '
        Me.upnlDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance57.BorderColor = System.Drawing.Color.White
        Me.upnlDatabase.Appearance = Appearance57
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
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabaseComputerName, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabase5, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabase3, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabase4, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabaseModifiedBy, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDatabaseDateModified, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(79, 49)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(309, 48)
        Me.TableLayoutPanel2.TabIndex = 8
        '
        'lblDatabaseComputerName
        '
        Me.lblDatabaseComputerName.AutoSize = True
        Me.lblDatabaseComputerName.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseComputerName.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseComputerName.Location = New System.Drawing.Point(101, 26)
        Me.lblDatabaseComputerName.Name = "lblDatabaseComputerName"
        Me.lblDatabaseComputerName.Size = New System.Drawing.Size(92, 13)
        Me.lblDatabaseComputerName.TabIndex = 6
        Me.lblDatabaseComputerName.Text = "Computer name:"
        '
        'lblDatabase5
        '
        Me.lblDatabase5.AutoSize = True
        Me.lblDatabase5.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabase5.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabase5.Location = New System.Drawing.Point(3, 26)
        Me.lblDatabase5.Name = "lblDatabase5"
        Me.lblDatabase5.Size = New System.Drawing.Size(92, 13)
        Me.lblDatabase5.TabIndex = 7
        Me.lblDatabase5.Text = "Computer name:"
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
        'lblDatabase4
        '
        Me.lblDatabase4.AutoSize = True
        Me.lblDatabase4.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabase4.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabase4.Location = New System.Drawing.Point(3, 13)
        Me.lblDatabase4.Name = "lblDatabase4"
        Me.lblDatabase4.Size = New System.Drawing.Size(72, 13)
        Me.lblDatabase4.TabIndex = 4
        Me.lblDatabase4.Text = "Modified by:"
        '
        'lblDatabaseModifiedBy
        '
        Me.lblDatabaseModifiedBy.AutoSize = True
        Me.lblDatabaseModifiedBy.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseModifiedBy.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseModifiedBy.Location = New System.Drawing.Point(101, 13)
        Me.lblDatabaseModifiedBy.Name = "lblDatabaseModifiedBy"
        Me.lblDatabaseModifiedBy.Size = New System.Drawing.Size(72, 13)
        Me.lblDatabaseModifiedBy.TabIndex = 4
        Me.lblDatabaseModifiedBy.Text = "Modified by:"
        '
        'lblDatabaseDateModified
        '
        Me.lblDatabaseDateModified.AutoSize = True
        Me.lblDatabaseDateModified.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseDateModified.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDatabaseDateModified.Location = New System.Drawing.Point(101, 0)
        Me.lblDatabaseDateModified.Name = "lblDatabaseDateModified"
        Me.lblDatabaseDateModified.Size = New System.Drawing.Size(83, 13)
        Me.lblDatabaseDateModified.TabIndex = 4
        Me.lblDatabaseDateModified.Text = "Date modified:"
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
        'upnlDevice
        '
        Me.upnlDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance56.BorderColor = System.Drawing.Color.White
        Me.upnlDevice.Appearance = Appearance56
        Me.upnlDevice.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'upnlDevice.ClientArea
        '
        Me.upnlDevice.ClientArea.Controls.Add(Me.TableLayoutPanel1)
        Me.upnlDevice.ClientArea.Controls.Add(Me.picDevice)
        Me.upnlDevice.ClientArea.Controls.Add(Me.lblDeviceInfo)
        Me.upnlDevice.ClientArea.Controls.Add(Me.lblDeviceChoice)
        Me.upnlDevice.Location = New System.Drawing.Point(16, 88)
        Me.upnlDevice.Name = "upnlDevice"
        Me.upnlDevice.Size = New System.Drawing.Size(395, 101)
        Me.upnlDevice.TabIndex = 5
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblProject3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProject4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDeviceComputerName, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDeviceDateModified, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDeviceModifiedBy, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProject5, 0, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(79, 52)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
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
        Me.lblProject4.Size = New System.Drawing.Size(72, 13)
        Me.lblProject4.TabIndex = 4
        Me.lblProject4.Text = "Modified by:"
        '
        'lblDeviceComputerName
        '
        Me.lblDeviceComputerName.AutoSize = True
        Me.lblDeviceComputerName.BackColor = System.Drawing.Color.Transparent
        Me.lblDeviceComputerName.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDeviceComputerName.Location = New System.Drawing.Point(101, 26)
        Me.lblDeviceComputerName.Name = "lblDeviceComputerName"
        Me.lblDeviceComputerName.Size = New System.Drawing.Size(92, 13)
        Me.lblDeviceComputerName.TabIndex = 4
        Me.lblDeviceComputerName.Text = "Computer name:"
        '
        'lblDeviceDateModified
        '
        Me.lblDeviceDateModified.AutoSize = True
        Me.lblDeviceDateModified.BackColor = System.Drawing.Color.Transparent
        Me.lblDeviceDateModified.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDeviceDateModified.Location = New System.Drawing.Point(101, 0)
        Me.lblDeviceDateModified.Name = "lblDeviceDateModified"
        Me.lblDeviceDateModified.Size = New System.Drawing.Size(83, 13)
        Me.lblDeviceDateModified.TabIndex = 4
        Me.lblDeviceDateModified.Text = "Date modified:"
        '
        'lblDeviceModifiedBy
        '
        Me.lblDeviceModifiedBy.AutoSize = True
        Me.lblDeviceModifiedBy.BackColor = System.Drawing.Color.Transparent
        Me.lblDeviceModifiedBy.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDeviceModifiedBy.Location = New System.Drawing.Point(101, 13)
        Me.lblDeviceModifiedBy.Name = "lblDeviceModifiedBy"
        Me.lblDeviceModifiedBy.Size = New System.Drawing.Size(72, 13)
        Me.lblDeviceModifiedBy.TabIndex = 4
        Me.lblDeviceModifiedBy.Text = "Modified by:"
        '
        'lblProject5
        '
        Me.lblProject5.AutoSize = True
        Me.lblProject5.BackColor = System.Drawing.Color.Transparent
        Me.lblProject5.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblProject5.Location = New System.Drawing.Point(3, 26)
        Me.lblProject5.Name = "lblProject5"
        Me.lblProject5.Size = New System.Drawing.Size(92, 13)
        Me.lblProject5.TabIndex = 4
        Me.lblProject5.Text = "Computer name:"
        '
        'picDevice
        '
        Me.picDevice.BackColor = System.Drawing.Color.Transparent
        Me.picDevice.Image = CType(resources.GetObject("picDevice.Image"), System.Drawing.Image)
        Me.picDevice.Location = New System.Drawing.Point(20, 52)
        Me.picDevice.Name = "picDevice"
        Me.picDevice.Size = New System.Drawing.Size(32, 32)
        Me.picDevice.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picDevice.TabIndex = 5
        Me.picDevice.TabStop = False
        '
        'lblDeviceInfo
        '
        Me.lblDeviceInfo.AutoSize = True
        Me.lblDeviceInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblDeviceInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblDeviceInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblDeviceInfo.Location = New System.Drawing.Point(7, 27)
        Me.lblDeviceInfo.Name = "lblDeviceInfo"
        Me.lblDeviceInfo.Size = New System.Drawing.Size(368, 13)
        Me.lblDeviceInfo.TabIndex = 3
        Me.lblDeviceInfo.Text = "Replace the schedule in the database by the one stored in the project."
        '
        'lblDeviceChoice
        '
        Me.lblDeviceChoice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeviceChoice.AutoSize = True
        Me.lblDeviceChoice.BackColor = System.Drawing.Color.Transparent
        Me.lblDeviceChoice.Font = New System.Drawing.Font("Segoe UI", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeviceChoice.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblDeviceChoice.Location = New System.Drawing.Point(6, 1)
        Me.lblDeviceChoice.Name = "lblDeviceChoice"
        Me.lblDeviceChoice.Size = New System.Drawing.Size(222, 21)
        Me.lblDeviceChoice.TabIndex = 0
        Me.lblDeviceChoice.Text = "Use the schedule in the project"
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
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(393, 50)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "The schedule in the project is not the same as the one that is stored in the data" & _
            "base."
        '
        'ProjectConflictResolver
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
        Me.Name = "ProjectConflictResolver"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Project Conflict"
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
        Me.upnlDevice.ClientArea.ResumeLayout(False)
        Me.upnlDevice.ClientArea.PerformLayout()
        Me.upnlDevice.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.picDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblDeviceDateModified As System.Windows.Forms.Label
    Friend WithEvents lblDeviceModifiedBy As System.Windows.Forms.Label
    Friend WithEvents lblProject4 As System.Windows.Forms.Label
    Friend WithEvents lblProject3 As System.Windows.Forms.Label
    Friend WithEvents lblDeviceInfo As System.Windows.Forms.Label
    Friend WithEvents lblDeviceChoice As System.Windows.Forms.Label
    Friend WithEvents picDatabase As System.Windows.Forms.PictureBox
    Friend WithEvents lblDatabaseInfo As System.Windows.Forms.Label
    Friend WithEvents lblDatabase3 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseDateModified As System.Windows.Forms.Label
    Friend WithEvents lblDatabase4 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseModifiedBy As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseChoice As System.Windows.Forms.Label
    Friend WithEvents picDevice As System.Windows.Forms.PictureBox
    Friend WithEvents chkBackup As System.Windows.Forms.CheckBox
    Friend WithEvents lblDatabase5 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseComputerName As System.Windows.Forms.Label
    Friend WithEvents lblProject5 As System.Windows.Forms.Label
    Friend WithEvents lblDeviceComputerName As System.Windows.Forms.Label
    Friend WithEvents lnkBackupLocation As System.Windows.Forms.LinkLabel
    Private WithEvents upnlDevice As Infragistics.Win.Misc.UltraPanel
    Private WithEvents upnlDatabase As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
