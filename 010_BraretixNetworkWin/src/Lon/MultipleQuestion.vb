' Shows a question taken from a QuestionArgs object and writes the user's answer back into that
' same object's Result. Each of the four answer buttons stores its choice, marks the dialog OK and
' closes it. Closing the window any other way leaves DialogResult not OK, so the FormClosing
' handler records Canceled instead. The caller reads the answer from the QuestionArgs it passed
' in.
Imports Braretix.Network.Data.Lon.Lns

Namespace Lon
Public Class MultipleQuestion

#Region "Constructor"

    Public Sub New(ByVal owner As Object, ByVal e As QuestionArgs)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Text = e.Title
        LabelQuestion.Text = e.Question
        LabelMessage.Text = e.Message
        ' The answer is written into this caller-owned object rather than returned.
        m_Question = e
        m_Owner = owner

    End Sub

#End Region

#Region "Properties"

    Private m_Question As QuestionArgs
    Private m_Owner As Object

#End Region


#Region "Methods"

    Private Sub ButtonYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonYes.Click
        m_Question.Result = QuestionResults.Yes
        ' DialogResult is set to OK before Close so that the FormClosing handler keeps this answer
        ' instead of overwriting it with Canceled.
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ButtonNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNo.Click
        m_Question.Result = QuestionResults.No
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ButtonNoToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNoToAll.Click
        m_Question.Result = QuestionResults.NoToAll
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ButtonYesToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonYesToAll.Click
        m_Question.Result = QuestionResults.YesToAll
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub MultipleQuestion_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> DialogResult.OK Then
            m_Question.Result = QuestionResults.Canceled
        End If
    End Sub

#End Region


End Class
End Namespace
