Namespace Views
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultLayoutDocumentView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DefaultLayoutDocumentView))
        Me.viewPanel = New System.Windows.Forms.Panel()
        Me.PanelWithDockedListView1 = New Braretix.Gpl.Layout.[Default].PanelWithDockedListView()
        Me.viewPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'viewPanel
        '
        Me.viewPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.viewPanel.Controls.Add(Me.PanelWithDockedListView1)
        Me.viewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.viewPanel.Location = New System.Drawing.Point(12, 12)
        Me.viewPanel.Name = "viewPanel"
        Me.viewPanel.Size = New System.Drawing.Size(551, 402)
        Me.viewPanel.TabIndex = 1
        '
        'PanelWithDockedListView1
        '
        Me.PanelWithDockedListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelWithDockedListView1.Location = New System.Drawing.Point(0, 0)
        Me.PanelWithDockedListView1.Name = "PanelWithDockedListView1"
        Me.PanelWithDockedListView1.Size = New System.Drawing.Size(549, 400)
        Me.PanelWithDockedListView1.TabIndex = 0
        '
        'DefaultLayoutDocumentView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(575, 426)
        Me.Controls.Add(Me.viewPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DefaultLayoutDocumentView"
        Me.Padding = New System.Windows.Forms.Padding(12)
        Me.Text = "DefaultLayoutView"
        Me.viewPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents viewPanel As System.Windows.Forms.Panel
    Friend WithEvents PanelWithDockedListView1 As Braretix.Gpl.Layout.[Default].PanelWithDockedListView
End Class
End Namespace
