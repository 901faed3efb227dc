Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseDeviceSelection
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
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Panel1 = New System.Windows.Forms.Panel()
        btnCancel = New System.Windows.Forms.Button()
        btnOK = New System.Windows.Forms.Button()
        nweDevice = New Utils.NetworkExplorer()
        Panel1.SuspendLayout()
        CType(nweDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(btnCancel)
        Panel1.Controls.Add(btnOK)
        Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Panel1.Location = New System.Drawing.Point(8, 345)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(380, 50)
        Panel1.TabIndex = 15
        ' 
        ' btnCancel
        ' 
        btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        btnCancel.Location = New System.Drawing.Point(305, 15)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New System.Drawing.Size(75, 23)
        btnCancel.TabIndex = 21
        btnCancel.Text = "Cancel"
        btnCancel.UseVisualStyleBackColor = True
        ' 
        ' btnOK
        ' 
        btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnOK.Location = New System.Drawing.Point(224, 15)
        btnOK.Name = "btnOK"
        btnOK.Size = New System.Drawing.Size(75, 23)
        btnOK.TabIndex = 20
        btnOK.Text = "OK"
        btnOK.UseVisualStyleBackColor = True
        ' 
        ' nweDevice
        ' 
        nweDevice.AllowMultipleSelection = True
        nweDevice.DeviceQuery = Nothing
        nweDevice.Dock = System.Windows.Forms.DockStyle.Fill
        nweDevice.HideSelection = False
        nweDevice.Location = New System.Drawing.Point(8, 8)
        nweDevice.Name = "nweDevice"
        Override1.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Standard
        nweDevice.Override = Override1
        nweDevice.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        nweDevice.Size = New System.Drawing.Size(380, 337)
        nweDevice.TabIndex = 14
        ' 
        ' DatabaseDeviceSelection
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(396, 396)
        Controls.Add(nweDevice)
        Controls.Add(Panel1)
        MaximizeBox = False
        MinimizeBox = False
        MinimumSize = New System.Drawing.Size(311, 233)
        Name = "DatabaseDeviceSelection"
        Padding = New System.Windows.Forms.Padding(8, 8, 8, 1)
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = "Select Device"
        Panel1.ResumeLayout(False)
        CType(nweDevice, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
    Friend WithEvents nweDevice As Utils.NetworkExplorer
    Protected WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
End Namespace
