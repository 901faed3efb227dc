Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LightAndSunblindModuleConfigurator
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.oflpLightAndSunblindModule = New Braretix.Network.Win.ObjectFlowLayoutPanel()
        Me.epeModules = New Braretix.Network.Win.EnumPropertyEditor()
        Me.tcModule = New System.Windows.Forms.TabControl()
        Me.tabModule = New System.Windows.Forms.TabPage()
        Me.oflpLightAndSunblindModule.SuspendLayout()
        Me.tcModule.SuspendLayout()
        Me.tabModule.SuspendLayout()
        Me.SuspendLayout()
        '
        'oflpLightAndSunblindModule
        '
        Me.oflpLightAndSunblindModule.AutoSize = True
        Me.oflpLightAndSunblindModule.Controls.Add(Me.epeModules)
        Me.oflpLightAndSunblindModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.oflpLightAndSunblindModule.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.oflpLightAndSunblindModule.Location = New System.Drawing.Point(3, 3)
        Me.oflpLightAndSunblindModule.Name = "oflpLightAndSunblindModule"
        Me.oflpLightAndSunblindModule.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.oflpLightAndSunblindModule.Size = New System.Drawing.Size(410, 46)
        Me.oflpLightAndSunblindModule.TabIndex = 2
        '
        'epeModules
        '
        Me.epeModules.AutoSizeEditingControl = False
        Me.epeModules.AutoSizePropertyName = False
        Me.epeModules.DesignEditingControlsLeftOffset = 103
        Me.epeModules.EditingControlWidth = 265
        Me.epeModules.Location = New System.Drawing.Point(3, 11)
        Me.epeModules.Name = "epeModules"
        Me.epeModules.ObjectQuery = "ModuleIdentifier"
        Me.epeModules.PropertyName = "Model type:"
        Me.epeModules.Size = New System.Drawing.Size(404, 23)
        Me.epeModules.TabIndex = 0
        '
        'tcModule
        '
        Me.tcModule.Controls.Add(Me.tabModule)
        Me.tcModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcModule.Location = New System.Drawing.Point(0, 0)
        Me.tcModule.Name = "tcModule"
        Me.tcModule.SelectedIndex = 0
        Me.tcModule.Size = New System.Drawing.Size(424, 78)
        Me.tcModule.TabIndex = 4
        '
        'tabModule
        '
        Me.tabModule.AutoScroll = True
        Me.tabModule.BackColor = System.Drawing.Color.White
        Me.tabModule.Controls.Add(Me.oflpLightAndSunblindModule)
        Me.tabModule.Location = New System.Drawing.Point(4, 22)
        Me.tabModule.Name = "tabModule"
        Me.tabModule.Padding = New System.Windows.Forms.Padding(3)
        Me.tabModule.Size = New System.Drawing.Size(416, 52)
        Me.tabModule.TabIndex = 0
        Me.tabModule.Text = "Module"
        '
        'LightAndSunblindModuleConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tcModule)
        Me.Name = "LightAndSunblindModuleConfigurator"
        Me.Size = New System.Drawing.Size(424, 78)
        Me.oflpLightAndSunblindModule.ResumeLayout(False)
        Me.tcModule.ResumeLayout(False)
        Me.tabModule.ResumeLayout(False)
        Me.tabModule.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents epeModules As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents oflpLightAndSunblindModule As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents tcModule As System.Windows.Forms.TabControl
    Friend WithEvents tabModule As System.Windows.Forms.TabPage
End Class
End Namespace
