' A modal question box with Yes, No and a third button whose caption the caller chooses. The
' shared Show overloads build one, fill its title, text, icon and caption, run it with ShowDialog
' and dispose it. Each button stores its own DialogResult before closing, and the third button
' always stores Ignore. FormClosed turns a None or Cancel result into CancelResult, so closing the
' window without a button gives the caller's chosen value. The check-box overload adds one control
' at run time and copies its state back through a ByRef argument.
Namespace Forms
Public Class MessageBoxYesNoCustom
    Public Property Question() As String
        Get
            Return lblQuestion.Text
        End Get
        Set(ByVal value As String)
            lblQuestion.Text = value
        End Set
    End Property

    Public Property WindowTitle() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property Style() As MessageBoxIcon

    ''' <summary>
    ''' This result replaces None or Cancel in FormClosed when no button has set one; the shared
    ''' Show overloads overwrite it from their cancelResult argument.
    ''' </summary>
    Public Property CancelResult() As DialogResult = DialogResult.Cancel

    Public Shared Function Show(ByVal msg As String, ByVal windowTitle As String, ByVal style As MessageBoxIcon) As DialogResult

        Return Show(msg, windowTitle, style, DialogResult.No, "&Ignore")
    End Function

    Public Shared Function Show(ByVal msg As String, _
                                ByVal windowTitle As String, _
                                ByVal style As MessageBoxIcon, _
                                ByVal cancelResult As DialogResult, _
                                ByVal customButtonName As String) As DialogResult

        Using dlg As MessageBoxYesNoCustom = New MessageBoxYesNoCustom()
            dlg.CenterToParent()
            dlg.Text = windowTitle
            dlg.lblQuestion.Text = msg
            dlg.Custom_Button.Text = customButtonName
            dlg.pbIcon.Image = GetIcon(style).ToBitmap
            dlg.CancelResult = cancelResult
            ' Starts at None so that, when the dialog closes, FormClosed sees either a button's
            ' result or a None/Cancel value to replace.
            dlg.DialogResult = DialogResult.None
            Return dlg.ShowDialog
        End Using
    End Function

    ''' <summary>
    ''' As the five-argument Show, with a check box under the question (for example "do not ask
    ''' again"); checkBoxChecked gives its first state and takes its state when the dialog closes.
    ''' </summary>
    Public Shared Function Show(ByVal msg As String, _
                                ByVal windowTitle As String, _
                                ByVal style As MessageBoxIcon, _
                                ByVal cancelResult As DialogResult, _
                                ByVal customButtonName As String, _
                                ByVal checkBoxText As String, _
                                ByRef checkBoxChecked As Boolean) As DialogResult
        Using dlg As MessageBoxYesNoCustom = New MessageBoxYesNoCustom()
            dlg.CenterToParent()
            dlg.Text = windowTitle
            dlg.lblQuestion.Text = msg
            dlg.Custom_Button.Text = customButtonName
            dlg.pbIcon.Image = GetIcon(style).ToBitmap
            dlg.CancelResult = cancelResult
            ' The check box is docked to the bottom and indented 8 pixels on the left; the form
            ' grows by the box's height so the controls already laid out keep their room.
            Dim checkBox As New CheckBox With {.Text = checkBoxText, .Checked = checkBoxChecked, .Dock = DockStyle.Bottom, .Padding = New Padding(8, 0, 0, 0)}
            dlg.Controls.Add(checkBox)
            dlg.Height += checkBox.Height
            dlg.DialogResult = DialogResult.None
            Dim result As DialogResult = dlg.ShowDialog
            ' The state is read before End Using disposes the dialog and the check box with it, so
            ' the caller gets the state the user left.
            checkBoxChecked = checkBox.Checked
            Return result
        End Using
    End Function
    
    ''' <summary>
    ''' Maps the MessageBoxIcon to a system icon: Warning gives the Exclamation icon, and None or
    ''' any unlisted value falls back to the Warning icon.
    ''' </summary>
    Private Shared Function GetIcon(ByVal style As MessageBoxIcon) As Icon
        Dim icon As Icon = Drawing.SystemIcons.Warning
        Select Case style
            Case Windows.Forms.MessageBoxIcon.Error
                icon = Drawing.SystemIcons.Error
            Case Windows.Forms.MessageBoxIcon.Warning
                icon = Drawing.SystemIcons.Exclamation
            Case Windows.Forms.MessageBoxIcon.Information
                icon = Drawing.SystemIcons.Information
            Case Windows.Forms.MessageBoxIcon.Question
                icon = Drawing.SystemIcons.Question
            Case Windows.Forms.MessageBoxIcon.Warning
                icon = Drawing.SystemIcons.Warning
        End Select

        Return icon
    End Function

    ''' <summary>
    ''' Load runs inside ShowDialog, so a check box added by Show also gets the system message-box
    ''' font; only controls placed directly on the form are changed, and nested ones keep their
    ''' fonts. UseMnemonic makes an ampersand in a caption mark the Alt key letter.
    ''' </summary>
    Private Sub MessageBoxYesNoIgnore_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ctrl As Control
        For Each ctrl In Me.Controls
            ctrl.Font = Drawing.SystemFonts.MessageBoxFont
        Next

        Yes_Button.UseMnemonic = True
        No_Button.UseMnemonic = True
        Custom_Button.UseMnemonic = True
    End Sub

    Private Sub MessageBoxYesNoIgnore_FormClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosed
        ' A result already set by a button is kept; only a None or Cancel result (the close box
        ' on a modal dialog sets Cancel) is replaced by CancelResult.
        If DialogResult = System.Windows.Forms.DialogResult.None OrElse DialogResult = System.Windows.Forms.DialogResult.Cancel Then
            DialogResult = CancelResult
        End If
    End Sub

    Private Sub Yes_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Yes_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub No_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles No_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Private Sub Custom_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Custom_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.Close()
    End Sub

End Class
End Namespace
