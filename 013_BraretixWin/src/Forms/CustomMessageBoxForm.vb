' Shows a modal message box with an optional system icon, a message control supplied by its
' creation info and up to three answer buttons, returning the clicked button's result. Show builds
' the form from a CustomMessageBoxCreationInfo and shows it on the owner. OnLoad fills the
' controls, scales fonts and margins, and sizes the window to fit. A close only goes through once
' a button has set DialogResult. The icon bitmap is disposed when the form closes.
Namespace Forms
Public Class CustomMessageBoxForm

    ''' <summary>
    ''' OR'd into the window class style; 0x200 is the Win32 CS_NOCLOSE style, which disables the
    ''' title-bar close button.
    ''' </summary>
    Private Const CP_DISABLE_CLOSE_BUTTON As Integer = &H200

    Public ReadOnly Property CreationInfo As CustomMessageBoxCreationInfo

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' The close button stays enabled only if some button is the default cancel, because
            ' OnFormClosing blocks any close that leaves DialogResult as None. A Nothing
            ' CreationInfo makes the test false, so the button is disabled.
            If CreationInfo?.Buttons.Any(Function(b) b.IsDefaultCancel) Then
                Return cp
            End If
            cp.ClassStyle = cp.ClassStyle Or CP_DISABLE_CLOSE_BUTTON
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Private, so instances come only from Show, which also disposes them.
    ''' </summary>
    Private Sub New(creationInfo As CustomMessageBoxCreationInfo)
        MyBase.New()
        Me._CreationInfo = creationInfo
        Me.InitializeComponent()
    End Sub

    Public Shared Function Show(creationInfo As CustomMessageBoxCreationInfo) As DialogResult
        Using msgBox As New CustomMessageBoxForm(creationInfo)
            Return msgBox.ShowDialog(creationInfo.Owner)
        End Using
    End Function

    ''' <summary>
    ''' Returns a new bitmap that the caller owns; OnFormClosed disposes it. Information, Hand, Stop
    ''' and Warning share values with the cases shown, so they map too. Unlisted values give
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetIconImage(icon As MessageBoxIcon) As Bitmap
        Select Case icon
            Case MessageBoxIcon.None
                Return Nothing
            Case MessageBoxIcon.Asterisk
                Return SystemIcons.Asterisk.ToBitmap
            Case MessageBoxIcon.Error
                Return SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Exclamation
                Return SystemIcons.Exclamation.ToBitmap
            Case MessageBoxIcon.Question
                Return SystemIcons.Question.ToBitmap
        End Select
        Return Nothing
    End Function

    Private Sub OnLoad(sender As Object, e As EventArgs) Handles Me.Load
        ' Starts at None so that OnFormClosing cancels every close until a button supplies a
        ' result.
        Me.DialogResult = DialogResult.None
        Me.Text = Me.CreationInfo.Caption

        Me.pnlIcon.Visible = Me.CreationInfo.Icon <> MessageBoxIcon.None

        Me.pbIcon.Image = GetIconImage(Me.CreationInfo.Icon)

        'Find all controls and assign default font
        For Each c In Me.Controls
            ' Only top-level controls are set; their children pick up the font through ambient
            ' inheritance.
            c.Font = SystemFonts.MessageBoxFont
        Next

        ' Scale relative to a 9-point font; for example, a 12-point message font gives 12/9 ≈ 1.33
        ' on both axes.
        Dim fontScaleFactor As Single = SystemFonts.MessageBoxFont.Size / 9
        Dim scaler = New ScalingHelper(New SizeF(fontScaleFactor, fontScaleFactor))

        Dim msgCtrl As Control = Me.CreationInfo.GetMessageControl(scaler)
        Me.pnlMessage.Controls.Add(msgCtrl)

        ' Only the right and bottom margins are scaled; left and top keep their designer values.
        Me.pnlMessage.Margin = New Padding(Me.pnlMessage.Margin.Left, Me.pnlMessage.Margin.Top, scaler.ScaleX(Me.pnlMessage.Margin.Right), scaler.ScaleY(Me.pnlMessage.Margin.Bottom))

        ' The first button is required; an empty Buttons array throws here.
        Dim btnInfo1 As CustomMessageBoxButtonInfo = Me.CreationInfo.Buttons(0)
        Me.btnAnswer1.Text = btnInfo1.Text
        Me.btnAnswer1.Visible = True
        Me.btnAnswer1.Tag = btnInfo1.Result
        Me.btnAnswer1.UseMnemonic = btnInfo1.UseMnemonic
        Me.pnlAnswer1.Visible = Me.btnAnswer1.Visible
        If btnInfo1.IsDefaultAccept Then
            Me.AcceptButton = Me.btnAnswer1
            Me.btnAnswer1.Select()
        End If
        If btnInfo1.IsDefaultCancel Then
            Me.CancelButton = Me.btnAnswer1
        End If

        ' Missing buttons are hidden and tagged None. Default flags are applied in order, so a
        ' later button marked accept or cancel replaces an earlier one.
        Dim btnInfo2 As CustomMessageBoxButtonInfo = If(Me.CreationInfo.Buttons.Length >= 2, Me.CreationInfo.Buttons(1), Nothing)
        Me.btnAnswer2.Text = If(btnInfo2?.Text, String.Empty)
        Me.btnAnswer2.Visible = btnInfo2 IsNot Nothing
        Me.btnAnswer2.Tag = If(btnInfo2?.Result, DialogResult.None)
        Me.btnAnswer2.UseMnemonic = If(btnInfo2?.UseMnemonic, False)
        Me.pnlAnswer2.Visible = Me.btnAnswer2.Visible
        If If(btnInfo2?.IsDefaultAccept, False) Then
            Me.AcceptButton = Me.btnAnswer2
            Me.btnAnswer2.Select()
        End If
        If If(btnInfo2?.IsDefaultCancel, False) Then
            Me.CancelButton = Me.btnAnswer2
        End If

        Dim btnInfo3 As CustomMessageBoxButtonInfo = If(Me.CreationInfo.Buttons.Length >= 3, Me.CreationInfo.Buttons(2), Nothing)
        Me.btnAnswer3.Text = If(btnInfo3?.Text, String.Empty)
        Me.btnAnswer3.Visible = btnInfo3 IsNot Nothing
        Me.btnAnswer3.Tag = If(btnInfo3?.Result, DialogResult.None)
        Me.btnAnswer3.UseMnemonic = If(btnInfo3?.UseMnemonic, False)
        Me.pnlAnswer3.Visible = Me.btnAnswer3.Visible
        If If(btnInfo3?.IsDefaultAccept, False) Then
            Me.AcceptButton = Me.btnAnswer3
            Me.btnAnswer3.Select()
        End If
        If If(btnInfo3?.IsDefaultCancel, False) Then
            Me.CancelButton = Me.btnAnswer3
        End If

        'Find and assign max button height
        Dim maxButtonHeight As Integer = {Me.btnAnswer1.PreferredSize.Height,
                                          Me.btnAnswer2.PreferredSize.Height,
                                          Me.btnAnswer3.PreferredSize.Height}.Max

        ' Hidden buttons still take part in the maximum.
        Me.pnlButtons.MinimumSize = New Size(0, maxButtonHeight)

        'Find and assign the minimum width of this form
        Dim minWidth As Integer = Me.pnlButtonPadRight.Parent.RectangleToScreen(Me.pnlButtonPadRight.Bounds).Right - Me.pnlButtonPadLeft.Parent.RectangleToScreen(Me.pnlButtonPadLeft.Bounds).Left
        Dim origSize As Size = Me.ClientSize
        ' Setting the client width first makes Size.Width include the borders, and that outer
        ' width becomes the minimum. The original client size is restored afterwards.
        Me.ClientSize = New Size(minWidth, Me.ClientSize.Height)
        Me.MinimumSize = New Size(Me.Size.Width, 0)
        Me.ClientSize = origSize

        'Enlarge window to fit content
        Dim bestWidth As Integer = (Me.ClientSize.Width + Me.pnlMessagePLaceHolder.GetPreferredSize(New Drawing.Size(0, 0)).Width - Me.pnlMessagePLaceHolder.Width)
        ' The height ends at the footer's bottom edge.
        Dim bestHeight As Integer = pnlFooter.Top + pnlFooter.Height
        Me.ClientSize = New Size(bestWidth, bestHeight)

        'Center form on specified owner
        ' NOTE: CenterToParent() requires the form to already be visible to center
        '       properly, and it will still cause visible flickering.  To my
        '       knowledge this can't really be avoided.
        Me.CenterToParent()
    End Sub

    Private Sub OnFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Blocks Alt+F4, the title-bar close and similar closes unless a button or the cancel
        ' button has set a result.
        e.Cancel = (Me.DialogResult = DialogResult.None)
    End Sub

    Private Sub OnFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The image is detached before disposal so the picture box never holds a disposed bitmap.
        Dim img As Image = Me.pbIcon.Image
        Me.pbIcon.Image = Nothing
        img?.Dispose()
    End Sub

    Private Sub OnAnswerClick(sender As Object, e As EventArgs) Handles btnAnswer1.Click, btnAnswer2.Click, btnAnswer3.Click
        ' Tag holds the DialogResult copied from the button info in OnLoad.
        Me.DialogResult = CType(sender.Tag, DialogResult)
        Me.Close()
    End Sub

End Class
End Namespace
