Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetObjectSetValueForm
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
        Me.FlowLayoutPanel1 = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.epeMultiState = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeBinary = New Braretix.Network.Win.EnumPropertyEditor()
        Me.npeAnalog = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeWritePriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.bpeOutOfService = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.npeAnalog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeWritePriority, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.epeMultiState)
        Me.FlowLayoutPanel1.Controls.Add(Me.epeBinary)
        Me.FlowLayoutPanel1.Controls.Add(Me.npeAnalog)
        Me.FlowLayoutPanel1.Controls.Add(Me.npeWritePriority)
        Me.FlowLayoutPanel1.Controls.Add(Me.bpeOutOfService)
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(12, 11)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(326, 216)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'epeMultiState
        '
        Me.epeMultiState.Location = New System.Drawing.Point(3, 3)
        Me.epeMultiState.Name = "epeMultiState"
        Me.epeMultiState.ObjectQuery = "MultiStateValue"
        Me.epeMultiState.PropertyName = "Value:"
        Me.epeMultiState.Size = New System.Drawing.Size(322, 25)
        Me.epeMultiState.TabIndex = 0
        '
        'epeBinary
        '
        Me.epeBinary.Location = New System.Drawing.Point(3, 34)
        Me.epeBinary.Name = "epeBinary"
        Me.epeBinary.ObjectQuery = "BinaryValue"
        Me.epeBinary.PropertyName = "Value:"
        Me.epeBinary.Size = New System.Drawing.Size(300, 25)
        Me.epeBinary.TabIndex = 1
        '
        'npeAnalog
        '
        Me.npeAnalog.Location = New System.Drawing.Point(3, 65)
        Me.npeAnalog.Name = "npeAnalog"
        Me.npeAnalog.NumericFormat = "#,0.####"
        Me.npeAnalog.ObjectQuery = "AnalogValue"
        Me.npeAnalog.PropertyName = "Value:"
        Me.npeAnalog.RangeVisible = False
        Me.npeAnalog.Size = New System.Drawing.Size(300, 25)
        Me.npeAnalog.TabIndex = 2
        Me.npeAnalog.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'npeWritePriority
        '
        Me.npeWritePriority.Location = New System.Drawing.Point(3, 96)
        Me.npeWritePriority.MaximumValue = 16.0R
        Me.npeWritePriority.MinimumValue = 1.0R
        Me.npeWritePriority.Name = "npeWritePriority"
        Me.npeWritePriority.ObjectQuery = "WritePriority"
        Me.npeWritePriority.PropertyName = "Write priority:"
        Me.npeWritePriority.Size = New System.Drawing.Size(300, 25)
        Me.npeWritePriority.TabIndex = 3
        Me.npeWritePriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
        '
        'bpeOutOfService
        '
        Me.bpeOutOfService.Location = New System.Drawing.Point(3, 127)
        Me.bpeOutOfService.Name = "bpeOutOfService"
        Me.bpeOutOfService.ObjectQuery = "OutOfService"
        Me.bpeOutOfService.PropertyName = "Out of service:"
        Me.bpeOutOfService.Size = New System.Drawing.Size(322, 25)
        Me.bpeOutOfService.TabIndex = 4
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(262, 239)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(181, 239)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'BacnetObjectSetValueForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(350, 272)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BacnetObjectSetValueForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Object Value"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.npeAnalog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeWritePriority, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FlowLayoutPanel1 As Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents bpeOutOfService As Network.Win.BooleanPropertyEditor
    Friend WithEvents npeWritePriority As Network.Win.NumericPropertyEditor
    Friend WithEvents epeBinary As Network.Win.EnumPropertyEditor
    Friend WithEvents npeAnalog As Network.Win.NumericPropertyEditor
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents epeMultiState As Network.Win.EnumPropertyEditor
End Class
End Namespace
