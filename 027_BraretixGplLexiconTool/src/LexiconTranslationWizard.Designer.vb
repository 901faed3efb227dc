Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabControl
Imports Braretix.Win.Wizard

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LexiconTranslationWizard
    Inherits System.Windows.Forms.Form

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

    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.wmSynchronization.Title = ""
        Me.wmSynchronization.TitleColor = System.Drawing.SystemColors.ControlText
        Me.wmSynchronization.TitleFont = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold)
        Me.wmSynchronization.UseFlatMode = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'LexiconTranslationWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1068, 609)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "2")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(672, 425)
        Me.Name = "LexiconTranslationWizard"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Lexicon Conversion Tool"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents wmSynchronization As WizardManager
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
