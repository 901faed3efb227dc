<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetIPNetworkValueGenerator
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.lblDeviceIncrementStep = New System.Windows.Forms.Label()
        Me.nudDeviceIncrementStep = New System.Windows.Forms.NumericUpDown()
        Me.lblObjectIncrementStep = New System.Windows.Forms.Label()
        Me.nudObjectIncrementStep = New System.Windows.Forms.NumericUpDown()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.nudCopies = New System.Windows.Forms.NumericUpDown()
        Me.lblNumberCopies = New System.Windows.Forms.Label()
        Me.nudStartNumber = New System.Windows.Forms.NumericUpDown()
        Me.lblStartNumber = New System.Windows.Forms.Label()
        Me.pnlBody = New System.Windows.Forms.Panel()
        CType(Me.nudDeviceIncrementStep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudObjectIncrementStep, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.nudCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStartNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.SuspendLayout()
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'lblDeviceIncrementStep
        '
        Me.lblDeviceIncrementStep.AutoSize = True
        Me.lblDeviceIncrementStep.Location = New System.Drawing.Point(17, 21)
        Me.lblDeviceIncrementStep.Name = "lblDeviceIncrementStep"
        Me.lblDeviceIncrementStep.Size = New System.Drawing.Size(159, 13)
        Me.lblDeviceIncrementStep.TabIndex = 3
        Me.lblDeviceIncrementStep.Text = "Device instance increment step:"
        '
        'nudDeviceIncrementStep
        '
        Me.nudDeviceIncrementStep.Location = New System.Drawing.Point(183, 19)
        Me.nudDeviceIncrementStep.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudDeviceIncrementStep.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.nudDeviceIncrementStep.Name = "nudDeviceIncrementStep"
        Me.nudDeviceIncrementStep.Size = New System.Drawing.Size(90, 20)
        Me.nudDeviceIncrementStep.TabIndex = 0
        Me.nudDeviceIncrementStep.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblObjectIncrementStep
        '
        Me.lblObjectIncrementStep.AutoSize = True
        Me.lblObjectIncrementStep.Location = New System.Drawing.Point(17, 47)
        Me.lblObjectIncrementStep.Name = "lblObjectIncrementStep"
        Me.lblObjectIncrementStep.Size = New System.Drawing.Size(150, 13)
        Me.lblObjectIncrementStep.TabIndex = 4
        Me.lblObjectIncrementStep.Text = "BACnet object increment step:"
        '
        'nudObjectIncrementStep
        '
        Me.nudObjectIncrementStep.Location = New System.Drawing.Point(183, 45)
        Me.nudObjectIncrementStep.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudObjectIncrementStep.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.nudObjectIncrementStep.Name = "nudObjectIncrementStep"
        Me.nudObjectIncrementStep.Size = New System.Drawing.Size(90, 20)
        Me.nudObjectIncrementStep.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 131)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(294, 38)
        Me.Panel1.TabIndex = 4
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(207, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(126, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'nudCopies
        '
        Me.nudCopies.Location = New System.Drawing.Point(183, 71)
        Me.nudCopies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCopies.Name = "nudCopies"
        Me.nudCopies.Size = New System.Drawing.Size(90, 20)
        Me.nudCopies.TabIndex = 2
        Me.nudCopies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblNumberCopies
        '
        Me.lblNumberCopies.AutoSize = True
        Me.lblNumberCopies.Location = New System.Drawing.Point(17, 73)
        Me.lblNumberCopies.Name = "lblNumberCopies"
        Me.lblNumberCopies.Size = New System.Drawing.Size(93, 13)
        Me.lblNumberCopies.TabIndex = 2
        Me.lblNumberCopies.Text = "Number of copies:"
        '
        'nudStartNumber
        '
        Me.nudStartNumber.Location = New System.Drawing.Point(183, 97)
        Me.nudStartNumber.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudStartNumber.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStartNumber.Name = "nudStartNumber"
        Me.nudStartNumber.Size = New System.Drawing.Size(90, 20)
        Me.nudStartNumber.TabIndex = 3
        Me.nudStartNumber.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblStartNumber
        '
        Me.lblStartNumber.AutoSize = True
        Me.lblStartNumber.Location = New System.Drawing.Point(17, 99)
        Me.lblStartNumber.Name = "lblStartNumber"
        Me.lblStartNumber.Size = New System.Drawing.Size(70, 13)
        Me.lblStartNumber.TabIndex = 2
        Me.lblStartNumber.Text = "Start number:"
        '
        'pnlBody
        '
        Me.pnlBody.Controls.Add(Me.lblDeviceIncrementStep)
        Me.pnlBody.Controls.Add(Me.lblObjectIncrementStep)
        Me.pnlBody.Controls.Add(Me.nudCopies)
        Me.pnlBody.Controls.Add(Me.lblNumberCopies)
        Me.pnlBody.Controls.Add(Me.nudObjectIncrementStep)
        Me.pnlBody.Controls.Add(Me.nudStartNumber)
        Me.pnlBody.Controls.Add(Me.nudDeviceIncrementStep)
        Me.pnlBody.Controls.Add(Me.lblStartNumber)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 0)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(294, 131)
        Me.pnlBody.TabIndex = 6
        '
        'BacnetIPNetworkValueGenerator
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(294, 169)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "1")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BacnetIPNetworkValueGenerator"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Duplicate Network Values"
        CType(Me.nudDeviceIncrementStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudObjectIncrementStep, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.nudCopies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStartNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents lblDeviceIncrementStep As System.Windows.Forms.Label
    Friend WithEvents nudDeviceIncrementStep As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblObjectIncrementStep As System.Windows.Forms.Label
    Friend WithEvents nudObjectIncrementStep As System.Windows.Forms.NumericUpDown
    Protected WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents nudCopies As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNumberCopies As System.Windows.Forms.Label
    Friend WithEvents nudStartNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblStartNumber As System.Windows.Forms.Label
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
End Class
