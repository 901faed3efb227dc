Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenericExtensionConfiguration
    Inherits Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetResourceConfiguration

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
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.epeExtensions = New Braretix.Network.Win.EnumPropertyEditor()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(0, 103)
        Me.Panel1.Size = New System.Drawing.Size(378, 38)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(-213, 3)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(-294, 3)
        '
        'epeExtensions
        '
        Me.epeExtensions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.epeExtensions.AutoResizePropertyNameInContainer = True
        Me.epeExtensions.AutoSizeEditingControl = False
        Me.epeExtensions.EditingControlWidth = 240
        Me.epeExtensions.IgnoreOperationalState = False
        Me.epeExtensions.Location = New System.Drawing.Point(12, 15)
        Me.epeExtensions.Name = "epeExtensions"
        Me.epeExtensions.ObjectQuery = "ExtensionId"
        Me.epeExtensions.PropertyName = "Extension type:"
        Me.epeExtensions.Size = New System.Drawing.Size(354, 23)
        Me.epeExtensions.TabIndex = 22
        '
        'GenericExtensionConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(378, 141)
        Me.Controls.Add(Me.epeExtensions)
        Me.Name = "GenericExtensionConfiguration"
        Me.Text = "Generic Extension Configuration"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.epeExtensions, 0)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents epeExtensions As Braretix.Network.Win.EnumPropertyEditor
End Class
End Namespace
