' Shows a dialog that lets the user pick one network variable type from a caller-supplied list.
' The caller sets AllowedTypes and CurrentTypeName before the form loads, and the Load handler
' builds one radio button per allowed type. The dialog closes through OK, Cancel, or a
' double-click on a radio button, which acts like OK. Afterwards, SelectedTypeName reports the
' checked button's text.
Imports Braretix.Gpl.Model
Namespace UIPlatforms.ShortStack
Public Class NvTypeSelector

    Private m_CurrentTypeName As String
    Private m_AllowedTypes As List(Of String)

    Public Property CurrentTypeName As String
        Get
            Return m_CurrentTypeName
        End Get
        Set(value As String)
            m_CurrentTypeName = value
        End Set
    End Property

    Public Property AllowedTypes As List(Of String)
        Get
            Return m_AllowedTypes
        End Get
        Set(value As List(Of String))
            m_AllowedTypes = value
        End Set
    End Property

    ReadOnly Property SelectedTypeName As String
        Get
            ' Only an OK result yields a choice, so Cancel or closing the window returns an empty
            ' string.
            If (Me.DialogResult = Windows.Forms.DialogResult.OK) Then
                For Each RadioButton As RadioButton In Me.pnlOptions.Controls
                    If (RadioButton.Checked) Then
                        Return RadioButton.Text
                    End If
                Next
            End If

            Return String.Empty
        End Get
    End Property

    Private Sub NvTypeSelector_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Me.picIcon.Image = System.Drawing.SystemIcons.Question.ToBitmap()

        ' AllowedTypes must be set before Load runs, because the loop below enumerates it
        ' directly.
        Me.pnlOptions.Controls.Clear()
        For Each nvType As String In Me.AllowedTypes
            Dim rdButton As New RadioButton
            rdButton.Text = nvType
            rdButton.AutoSize = True
            ' The current control count is the button's index, so the third button (count 2) sits
            ' at Top 48.
            rdButton.Top = Me.pnlOptions.Controls.Count * 24
            rdButton.Left = 40
            ' Only the first button added starts checked, so an OK straight away returns the first
            ' allowed type.
            rdButton.Checked = Me.pnlOptions.Controls.Count = 0
            AddHandler rdButton.MouseClick, AddressOf OnRadioButtonMouseClick
            Me.pnlOptions.Controls.Add(rdButton)
        Next

        ' Each option adds 24 pixels, so three types give a height of 140 + 72 = 212.
        Me.Height = 140 + Me.AllowedTypes.Count * 24

        Me.lblCurrentType.Text = String.Format("The current type of the network variable is '{0}'.", Me.CurrentTypeName)
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnRadioButtonMouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs)
        ' These Static locals keep their values across calls for this form instance and are shared
        ' by every radio button.
        Static s_lastClickTime As Date = Date.Now
        Static s_sender As Object = Nothing

        ' A second left click on the same button within the system double-click time counts as a
        ' double-click and confirms the dialog.
        If (s_sender Is sender) Then
            'Check if the user double clicked the radio button
            If (e.Button = Windows.Forms.MouseButtons.Left AndAlso Date.Now.Subtract(s_lastClickTime).TotalMilliseconds <= SystemInformation.DoubleClickTime) Then
                Me.btnOK.PerformClick()
            End If
        End If

        ' The sender and time are recorded after every click, so the next click is measured
        ' against this one.
        s_sender = sender
        s_lastClickTime = Date.Now
    End Sub
End Class
End Namespace
