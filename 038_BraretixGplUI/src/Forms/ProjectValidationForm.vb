Option Explicit On
Option Strict On

Imports Braretix.Gpl.Model
Imports Braretix.Shared.Runtime

Namespace Forms
''' <summary>
'''   Provides a dialog box to validate the password of the specified project.
''' </summary>
Partial Public Class ProjectValidationForm

  ''' <summary>
  ''' Set by the caller before the dialog is shown; with no project, no password is ever accepted.
  ''' </summary>
  Private _Project As Project

  ''' <summary>
  '''   Initializes a new instance of the <see cref="ProjectValidationForm"/> class.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  '''   Gets or sets the project used to validate the password.
  ''' </summary>
  ''' <value>
  '''   A <see cref="Project"/> that represents the project.
  ''' </value>
  Public Property Project As Project
    Get
      Return _Project
    End Get
    Set(ByVal value As Project)
      _Project = value
    End Set
  End Property

  ''' <summary>
  '''   Handles project password validation requests.
  ''' </summary>
  ''' 
  ''' <param name="sender">
  '''   The source of the event. 
  ''' </param>
  ''' <param name="e">
  '''   An a <see cref="EventArgs"/> that contains the event data. 
  ''' </param>
  Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) _
                             Handles ButtonOK.Click

    ' Validate the password if necessary
    If Project Is Nothing OrElse Not String.Equals(TextBoxPassword.Text, Project.Password) Then
      ' A missing project always fails, and the comparison is ordinal and case-sensitive.
      MessageBox.Show("The password is incorrect. Try again.", _
                      ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      ' DialogResult stays None here, so the dialog remains open for another attempt.
      TextBoxPassword.Focus()
      Exit Sub
    End If

    ' ButtonOK has no DialogResult in the designer, so OK is returned only from here, after a
    ' match.
    DialogResult = Windows.Forms.DialogResult.OK
    Close()

  End Sub

  ''' <summary>
  '''   Handles project validation cancellation.
  ''' </summary>
  ''' 
  ''' <param name="sender">
  '''   The source of the event. 
  ''' </param>
  ''' <param name="e">
  '''   An a <see cref="EventArgs"/> that contains the event data. 
  ''' </param>
  Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) _
                                 Handles ButtonCancel.Click
    ' ButtonCancel is also the form's CancelButton, so pressing Escape arrives here too.
    DialogResult = Windows.Forms.DialogResult.Cancel
    Close()
  End Sub

End Class
End Namespace
