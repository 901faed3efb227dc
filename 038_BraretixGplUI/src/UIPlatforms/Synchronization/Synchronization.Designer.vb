Namespace UIPlatforms.Synchronization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Synchronization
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
        Me.wmSynchronization = New Braretix.Win.Wizard.WizardManager()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'wmSynchronization
        '
        Me.wmSynchronization.PageDescriptionColor = System.Drawing.SystemColors.ControlText
        Me.wmSynchronization.ParentControl = Me
        Me.wmSynchronization.SecondTitleColor = System.Drawing.Color.Empty
        Me.wmSynchronization.Title = "Synchronization"
        Me.wmSynchronization.TitleColor = System.Drawing.SystemColors.ControlText
        Me.wmSynchronization.TitleFont = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold)
        Me.wmSynchronization.UseFlatMode = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'Synchronization
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(779, 606)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "234")
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(672, 425)
        Me.Name = "Synchronization"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Project Synchronization"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wmSynchronization As Braretix.Win.Wizard.WizardManager
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
