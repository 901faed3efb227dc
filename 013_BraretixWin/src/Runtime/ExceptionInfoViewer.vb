' A dialog built entirely in code that displays one ExceptionInfo. The constructor creates and
' docks the controls, and the Load handler fills the date, time, message and details boxes from
' m_ExceptionInfo and applies any customized icon. The Copy handler reads those same boxes back,
' so what it copies is whatever Load put there.
Option Strict On
Option Explicit On

Imports Braretix.Shared.Runtime

Namespace Runtime
''' <summary>
''' Shows one logged exception: when it happened, its message and the stack traces of the
''' exception and its inner exceptions, which can be copied to the clipboard.
''' </summary>
Public Class ExceptionInfoViewer
    Inherits Form

    ''' <summary>
    ''' Load reads this field without a null check, so showing the form while it is Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Private m_ExceptionInfo As ExceptionInfo

    Private ReadOnly txtDate As New TextBox With {.ReadOnly = True, .Width = 120}
    Private ReadOnly txtTime As New TextBox With {.ReadOnly = True, .Width = 120}
    Private ReadOnly txtMessage As New TextBox With {.ReadOnly = True, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    ''' <summary>
    ''' Turning off word wrap and showing both scroll bars keeps each stack trace line on one row.
    ''' </summary>
    Private ReadOnly txtDetails As New TextBox With {.ReadOnly = True, .Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Private ReadOnly picLogo As New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom, .Size = New Size(48, 48), .Visible = False}
    Private WithEvents btnCopy As New Button With {.Text = "Copy", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    ''' <summary>
    ''' DialogResult OK lets this button close a modal dialog without a click handler. It is both
    ''' AcceptButton and CancelButton, so Enter and Esc also close the dialog with OK.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Text = "OK", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.OK}

    Public Property ExceptionInfo() As ExceptionInfo
        Get
            Return m_ExceptionInfo
        End Get
        Set(ByVal value As ExceptionInfo)
            m_ExceptionInfo = value
        End Set
    End Property

    Public Sub New()
        Me.Text = "Exception"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = True
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(560, 380)
        Me.MinimumSize = New Size(400, 300)
        Me.AcceptButton = btnOK
        Me.CancelButton = btnOK

        Dim header As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 52, .WrapContents = False}
        header.Controls.Add(picLogo)
        header.Controls.Add(New Label With {.Text = "Date:", .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)})
        header.Controls.Add(txtDate)
        header.Controls.Add(New Label With {.Text = "Time:", .AutoSize = True, .Margin = New Padding(3, 6, 3, 3)})
        header.Controls.Add(txtTime)

        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal, .SplitterDistance = 80}
        split.Panel1.Controls.Add(txtMessage)
        split.Panel2.Controls.Add(txtDetails)

        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 36}
        ' Positions use the panel's width before it is docked. With Panel's default width of 200
        ' and Button's default width of 75, OK lands at x 117 and Copy at 34, and the Right
        ' anchors keep those 8-pixel gaps when docking widens the panel.
        btnOK.Location = New Point(buttons.Width - btnOK.Width - 8, 6)
        btnCopy.Location = New Point(btnOK.Left - btnCopy.Width - 8, 6)
        buttons.Controls.Add(btnCopy)
        buttons.Controls.Add(btnOK)

        ' Adding the Fill container first and the bars after it lets the Top and Bottom bars claim
        ' their edges first, so split gets only the space between them.
        Me.Controls.Add(split)
        Me.Controls.Add(buttons)
        Me.Controls.Add(header)
    End Sub

    ''' <summary>
    ''' ExceptionInfo must be set before the form is shown, because Load reads its fields. A
    ''' customized "Icon" (an icon or an image) replaces the form's icon or shows as its logo.
    ''' </summary>
    Private Sub ExceptionInfoViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If CustomizablePropertyManager.Exists(GetType(ExceptionInfoViewer), "Icon") Then
            Dim custom As Object = CustomizablePropertyManager.GetPropertyValue(GetType(ExceptionInfoViewer), "Icon")
            If TypeOf custom Is Icon Then
                Me.Icon = DirectCast(custom, Icon)
            ElseIf TypeOf custom Is Image Then
                picLogo.Image = DirectCast(custom, Image)
                picLogo.Visible = True
            End If
        End If

        Me.txtDate.Text = m_ExceptionInfo.EventDate.ToShortDateString
        Me.txtTime.Text = m_ExceptionInfo.EventDate.ToShortTimeString
        If Not String.IsNullOrEmpty(m_ExceptionInfo.Title) Then Me.Text = m_ExceptionInfo.Title
        Dim message As String = m_ExceptionInfo.GetTextContent()
        If m_ExceptionInfo.Exception IsNot Nothing Then
            ' For example, text content "Import failed" and exception message "File not found"
            ' give two lines, while empty text content shows only the exception message.
            message = If(String.IsNullOrEmpty(message), m_ExceptionInfo.Exception.Message, message & Environment.NewLine & m_ExceptionInfo.Exception.Message)
        End If
        Me.txtMessage.Text = message
        Me.txtDetails.Text = m_ExceptionInfo.GetStackTrace()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        ' The two line breaks keep the text non-empty even when both boxes are empty, because
        ' Clipboard.SetText rejects an empty string.
        Clipboard.SetText(Me.txtMessage.Text & Environment.NewLine & Environment.NewLine & Me.txtDetails.Text)
    End Sub

End Class

End Namespace
