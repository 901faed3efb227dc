' Fills the viewer's text boxes from the MessageInfo property when the form loads, so that
' property must be set before the form is shown. Date and time come from the same EventDate, split
' into short date and short time strings.
Option Strict On
Option Explicit On

Imports Braretix.Shared.Runtime


Namespace Runtime
Public Class MessageInfoViewer

    Private m_MessageInfo As MessageInfo

    Public Property MessageInfo() As MessageInfo
        Get
            Return m_MessageInfo
        End Get
        Set(ByVal value As MessageInfo)
            m_MessageInfo = value
        End Set
    End Property

    Private Sub MessageInfoViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtDate.Text = m_MessageInfo.EventDate.ToShortDateString
        Me.txtTime.Text = m_MessageInfo.EventDate.ToShortTimeString
        Me.txtTitle.Text = m_MessageInfo.Title
        Me.txtMessage.Text = m_MessageInfo.Message

        Select Case m_MessageInfo.Severity
            Case MessageSeverity.Error
                Me.txtType.Text = "Error"
            Case MessageSeverity.Warning
                ' Warning severity is displayed as "Important". Any severity not matched here
                ' leaves txtType unchanged.
                Me.txtType.Text = "Important"

            Case MessageSeverity.Information
                Me.txtType.Text = "Information"

        End Select
    End Sub
End Class

End Namespace
