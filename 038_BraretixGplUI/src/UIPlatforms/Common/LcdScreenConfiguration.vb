' Edits an LCD screen configuration held in a LcdScreenCustomizableConfigHolder across four tabs:
' main page text lines, the about page (image, text or both), passwords with favorite groups, and
' languages. On Load, each Initialize method copies holder values into controls. From then on,
' event handlers keep the screen previews, the remaining-line labels and the default-language list
' in step with what the user edits. OK validates the language page, then saves the password page,
' which can fail on empty or duplicate passwords, then writes the other pages back into the
' holder, notifies the project and closes. ConfigurationHolder must be set before the form loads,
' and Application before OK is pressed.
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls
Imports Braretix.Win.Forms
Imports Infragistics.Win
Imports Infragistics.Win.Misc

Namespace UIPlatforms.Common
Public Class LcdScreenConfiguration

    Public Property Application As GplApplication
    ''' <summary>
    ''' Wraps m_ConfigHolder; the Initialize and Save methods use both names interchangeably for the
    ''' same holder object.
    ''' </summary>
    Public Property ConfigurationHolder As LcdScreenCustomizableConfigHolder
        Get
            Return m_ConfigHolder
        End Get
        Set(ByVal value As LcdScreenCustomizableConfigHolder)
            m_ConfigHolder = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to CreateTextLine and UpdateRemainingLines as the main page's line limit; callers
    ''' treat a Nothing result from CreateTextLine as no line added.
    ''' </summary>
    Private Const MainPageMaxLines As Integer = 2
    ''' <summary>
    ''' Fixed per-line height for the main page preview, whereas every about page preview call
    ''' passes the full height of SplitContainer1.Panel2 instead.
    ''' </summary>
    Private Const MainPageLineAreaHeight As Integer = 30
    ''' <summary>
    ''' Line limit for the about page, used the same way as MainPageMaxLines.
    ''' </summary>
    Private Const AboutPageMaxLines As Integer = 8

    Private m_ConfigHolder As LcdScreenCustomizableConfigHolder
    ''' <summary>
    ''' Unpadded, scaled and color-reduced source image; each preview is rebuilt from it and it is
    ''' what SaveAboutPage stores. Nothing means no image, which clears the preview.
    ''' </summary>
    Private m_SelectedImage As Bitmap

    ''' <summary>
    ''' The language page is initialized after the others, and its order of assignments matters,
    ''' because the default-language list is built by checkbox handlers firing during that
    ''' initialization.
    ''' </summary>
    Private Sub LcdScreenPageInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Initialize main page.
        InitializeMainPage()

        ' Initialize about page.
        InitializeAboutPage()

        ' Initialize password page.
        InitializePasswordPage()

        ' Initialize language page.
        InitializeLanguagePage()

    End Sub
    ''' <summary>
    ''' Detaches the form's handlers from every text line still in either panel; lines deleted
    ''' earlier were already detached by the delete handlers. The type check skips any other control
    ''' in the panels.
    ''' </summary>
    Private Sub LcdScreenPageInfo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        For Each ctrl As Control In flpMainPageTextLines.Controls
            If TypeOf ctrl Is LcdScreenTextLine Then
                UnregisterMainPageTextLineHandlers(CType(ctrl, LcdScreenTextLine))
            End If
        Next
        For Each ctrl As Control In flpAboutPageTextLines.Controls
            If TypeOf ctrl Is LcdScreenTextLine Then
                UnregisterAboutPageTextLineHandlers(CType(ctrl, LcdScreenTextLine))
            End If
        Next
    End Sub

#Region "OK/Cancel buttons section"

    ''' <summary>
    ''' The language page is checked and the password page saved first, because only these can
    ''' fail, so no page writes to ConfigurationHolder unless every page succeeds.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' Clear all errors.
        errProvider.Clear()

        ' Validation here only reads controls, so a failure leaves the holder untouched and just
        ' switches to the tab that shows the errors.
        If (Not IsLanguagePageValid()) Then
            lcdScreenPages.SelectedTab = tabLanguage
            Exit Sub

        End If

        ' Validates and writes in one call; it returns False before writing anything whenever an
        ' error was set.
        If (Not SavePasswordPage()) Then
            lcdScreenPages.SelectedTab = tabPasswords
            Exit Sub

        End If

        ' Save main page.
        If (Not SaveMainPage()) Then
            lcdScreenPages.SelectedTab = tabMainPage
            Exit Sub

        End If

        If (Not SaveAboutPage()) Then
            lcdScreenPages.SelectedTab = tabAboutPage
            Exit Sub

        End If

        If (Not SaveLanguagePage()) Then
            lcdScreenPages.SelectedTab = tabLanguage
            Exit Sub

        End If
        ' Raised only after every page has been written, so listeners see the complete new
        ' configuration.
        Application.ProjectManager.Project.NotifyProjectChanged()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Nothing is written back: the controls, and the favorite groups taken by Clone(), hold
        ' the edits, so the holder keeps its previous values.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

#Region "About page image handling"

    ''' <summary>
    ''' The chosen file is scaled and color reduced once here. Later padding or style changes start
    ''' again from m_SelectedImage rather than from the file.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' Launch the open file dialog.
        Dim result As DialogResult = OpenImageFileDialog.ShowDialog()
        If (result = Windows.Forms.DialogResult.OK) Then
            ' Encode the image.
            Using encoder As LcdImageEncoder = New LcdImageEncoder(OpenImageFileDialog.FileName)
                m_SelectedImage = encoder.GetScaledAndColorReducedImage()

                ' Update the preview
                UpdateImagePreview()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Because the preview is rebuilt from the unpadded m_SelectedImage, changing the padding
    ''' several times does not accumulate padding.
    ''' </summary>
    Private Sub nudImagePadding_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudImagePadding.ValueChanged
        ' Update image display
        UpdateImagePreview()
    End Sub

    ''' <summary>
    ''' Builds the about page image preview. A fresh encoder wraps m_SelectedImage, takes the
    ''' current padding and a target size chosen from the display style, and GetPreferredImage(True)
    ''' supplies the picture shown in upbLogo.
    ''' </summary>
    Private Sub UpdateImagePreview()

        If (m_SelectedImage Is Nothing) Then
            upbLogo.Image = Nothing
        Else
            ' Add padding to previous image.
            Using encoder As LcdImageEncoder = New LcdImageEncoder(m_SelectedImage)
                encoder.ImagePadding = nudImagePadding.Value

                ' Scale image depending on selected style.
                If (cbDisplayStyle.SelectedIndex = 0) Then
                    ' Index 0 is the first item added in InitializeAboutPage, the ImageAndText
                    ' description, so image-and-text gets a 200 by 180 target and the other styles
                    ' get 400 by 180.
                    encoder.TargetImageSize = New Size(200, 180)
                Else
                    encoder.TargetImageSize = New Size(400, 180)

                End If

                ' Update preview.
                upbLogo.Image = encoder.GetPreferredImage(True)
            End Using

        End If
    End Sub

#End Region

#Region "Main page text lines handling"

    ''' <summary>
    ''' Appends a main page line if the limit allows; a Nothing result means nothing was added, so
    ''' the preview redraw and handler registration are skipped.
    ''' </summary>
    Private Sub llblAddMainPageLine_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddMainPageLine.LinkClicked

        Dim newTextLine As LcdScreenTextLine = LcdScreenConfigurationHelper.CreateTextLine(flpMainPageTextLines, MainPageMaxLines, lblMainPageRemainingLines)

        ' Create the appropriate key if the maximum number of lines is not reached.
        If (newTextLine IsNot Nothing) Then

            ' Update preview.
            LcdScreenConfigurationHelper.UpdateScreenPreview(flpMainPageTextLines, pbMainPage, MainPageLineAreaHeight)

            ' Register for options changes.
            RegisterMainPageTextLineHandlers(newTextLine)

        End If
    End Sub

    ''' <summary>
    ''' Same as the main page version, but the preview is drawn into SplitContainer1.Panel2 using
    ''' its full height.
    ''' </summary>
    Private Sub llblAddAboutPageLine_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddAboutPageLine.LinkClicked

        Dim newTextLine As LcdScreenTextLine = LcdScreenConfigurationHelper.CreateTextLine(flpAboutPageTextLines, AboutPageMaxLines, lblAboutPageRemainingLines)

        ' Create the appropriate key if the maximum number of lines is not reached.
        If (newTextLine IsNot Nothing) Then

            ' Update preview.
            LcdScreenConfigurationHelper.UpdateScreenPreview(flpAboutPageTextLines, SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

            ' Register for options changes.
            RegisterAboutPageTextLineHandlers(newTextLine)

        End If
    End Sub
    ''' <summary>
    ''' Shows the image part, the text part or both, and refreshes only the previews that stay
    ''' visible.
    ''' </summary>
    Private Sub cbDisplayStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbDisplayStyle.SelectedIndexChanged

        ' Do not perform layout while modifying visibility.
        LayoutLogic.SuspendLayout(flpAboutPage)

        ' SelectedIndex is compared with enum members, so InitializeAboutPage must add the items
        ' in the order of the enum's numeric values.
        Select Case cbDisplayStyle.SelectedIndex
            Case LcdScreenAboutPageDisplayStyle.ImageOnly
                pnlTextAboutPage.Visible = False
                pnlImageAboutPage.Visible = True
                SplitContainer1.Panel1Collapsed = False
                SplitContainer1.Panel2Collapsed = True

                UpdateImagePreview()

            Case LcdScreenAboutPageDisplayStyle.TextOnly
                pnlTextAboutPage.Visible = True
                pnlImageAboutPage.Visible = False
                SplitContainer1.Panel1Collapsed = True
                SplitContainer1.Panel2Collapsed = False

                LcdScreenConfigurationHelper.UpdateScreenPreview(flpAboutPageTextLines, SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

            Case LcdScreenAboutPageDisplayStyle.ImageAndText
                pnlTextAboutPage.Visible = True
                pnlImageAboutPage.Visible = True
                SplitContainer1.Panel1Collapsed = False
                SplitContainer1.Panel2Collapsed = False

                UpdateImagePreview()

                LcdScreenConfigurationHelper.UpdateScreenPreview(flpAboutPageTextLines, SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

        End Select

        ' Resumed only after all visibility and collapse changes, so flpAboutPage is laid out once
        ' rather than after each change.
        LayoutLogic.ResumeLayout(flpAboutPage)

    End Sub
    ''' <summary>
    ''' Shared by the color, bold and text events of every main page line; it redraws the whole
    ''' preview from all lines, not just from the one that changed.
    ''' </summary>
    Private Sub OnMainPageTextLineChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Update preview.
        LcdScreenConfigurationHelper.UpdateScreenPreview(flpMainPageTextLines, pbMainPage, MainPageLineAreaHeight)

    End Sub
    Private Sub OnAboutPageTextLineChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Update preview.
        LcdScreenConfigurationHelper.UpdateScreenPreview(flpAboutPageTextLines, SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

    End Sub
    ''' <summary>
    ''' The sender is the line's pbDelete, and its Parent is cast to LcdScreenTextLine, so pbDelete
    ''' must be a direct child of the text line or the cast throws.
    ''' </summary>
    Private Sub OnMainPageTextLineDeleted(ByVal sender As Object, ByVal e As EventArgs)

        ' Find the appropriate text line to remove.
        Dim parent As LcdScreenTextLine = DirectCast(DirectCast(sender, Control).Parent, LcdScreenTextLine)

        ' Unregister text line handlers.
        UnregisterMainPageTextLineHandlers(parent)

        ' Removal, disposal, renaming, the remaining count and the preview all run while layout is
        ' suspended, so the panel reflows only once. Handlers are detached first, so the disposed
        ' line keeps no references to this form.
        LayoutLogic.SuspendLayout(flpMainPageTextLines)
        ' Remove textline.
        flpMainPageTextLines.Controls.Remove(parent)
        parent.Dispose()

        ' Rename all textlines according to their placement.
        LcdScreenConfigurationHelper.UpdateTextLineNames(flpMainPageTextLines)

        ' Update preview.
        LcdScreenConfigurationHelper.UpdateRemainingLines(flpMainPageTextLines, MainPageMaxLines, lblMainPageRemainingLines)
        LcdScreenConfigurationHelper.UpdateScreenPreview(flpMainPageTextLines, pbMainPage, MainPageLineAreaHeight)

        LayoutLogic.ResumeLayout(flpMainPageTextLines)

    End Sub
    ''' <summary>
    ''' Mirror of OnMainPageTextLineDeleted for the about page, using its limit of 8 and the Panel2
    ''' preview.
    ''' </summary>
    Private Sub OnAboutPageTextLineDeleted(ByVal sender As Object, ByVal e As EventArgs)

        ' Find the appropriate text line to remove.
        Dim parent As LcdScreenTextLine = DirectCast(DirectCast(sender, Control).Parent, LcdScreenTextLine)

        ' Unregister text line handlers.
        UnregisterAboutPageTextLineHandlers(parent)

        LayoutLogic.SuspendLayout(flpAboutPageTextLines)
        ' Remove textline.
        flpAboutPageTextLines.Controls.Remove(parent)
        parent.Dispose()

        ' Rename all textlines according to their placement.
        LcdScreenConfigurationHelper.UpdateTextLineNames(flpAboutPageTextLines)

        ' Update preview.
        LcdScreenConfigurationHelper.UpdateRemainingLines(flpAboutPageTextLines, AboutPageMaxLines, lblAboutPageRemainingLines)
        LcdScreenConfigurationHelper.UpdateScreenPreview(flpAboutPageTextLines, SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

        LayoutLogic.ResumeLayout(flpAboutPageTextLines)

    End Sub

#End Region

#Region "Languages handling section"

    ''' <summary>
    ''' Ids 0, 1 and 2 (English, French, optional) are the values stored in DefaultLanguageId.
    ''' Checking a box adds an entry to the default-language list, and unchecking removes the entry
    ''' with that id.
    ''' </summary>
    Private Sub cbEnglish_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbEnglish.CheckedChanged
        UpdateDefaultLanguage(0, "English", cbEnglish.Checked)
    End Sub
    Private Sub cbFrench_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbFrench.CheckedChanged
        UpdateDefaultLanguage(1, "French", cbFrench.Checked)
    End Sub
    ''' <summary>
    ''' Checking the box while no file is selected adds nothing. The id 2 entry is then added later,
    ''' by cbOptionalLanguage_SelectedIndexChanged, once a file is picked.
    ''' </summary>
    Private Sub cbOptional_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbOptional.CheckedChanged

        cbOptionalLanguage.Enabled = cbOptional.Checked
        If (cbOptional.Checked AndAlso (cbOptionalLanguage.SelectedItem IsNot Nothing)) Then
            UpdateDefaultLanguage(2, CType(cbOptionalLanguage.SelectedItem, LcdScreenLanguageFileInfo).Name, cbOptional.Checked)

        ElseIf (Not cbOptional.Checked) Then
            ' Removal matches by id only, so the empty name passed here has no effect.
            UpdateDefaultLanguage(2, String.Empty, cbOptional.Checked)

        End If
    End Sub
    ''' <summary>
    ''' Removes any current id 2 entry before adding one named after the new file, so the list does
    ''' not collect one id 2 entry per file choice. Removing when no id 2 entry exists does nothing.
    ''' </summary>
    Private Sub cbOptionalLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbOptionalLanguage.SelectedIndexChanged
        If (cbOptional.Checked AndAlso (cbOptionalLanguage.SelectedItem IsNot Nothing)) Then
            UpdateDefaultLanguage(2, String.Empty, False)
            UpdateDefaultLanguage(2, CType(cbOptionalLanguage.SelectedItem, LcdScreenLanguageFileInfo).Name, True)
        End If
    End Sub

#End Region

#Region "Password handling section"

    ''' <summary>
    ''' Re-syncs each text box with its own checkbox whenever the whole group is toggled.
    ''' </summary>
    Private Sub cbEnablePasswords_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEnablePasswords.CheckedChanged
        gbPasswords.Enabled = cbEnablePasswords.Checked
        txtManagerPassword.Enabled = cbManagerPassword.Checked
        txtOperatorPassword.Enabled = cbOperatorPassword.Checked
        txtGuestPassword.Enabled = cbGuestPassword.Checked

    End Sub
    Private Sub cbManagerPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbManagerPassword.CheckedChanged

        txtManagerPassword.Enabled = cbManagerPassword.Checked

    End Sub
    Private Sub cbOperatorPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOperatorPassword.CheckedChanged

        txtOperatorPassword.Enabled = cbOperatorPassword.Checked

    End Sub
    Private Sub cbGuestPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbGuestPassword.CheckedChanged

        txtGuestPassword.Enabled = cbGuestPassword.Checked

    End Sub
    ''' <summary>
    ''' Setting Handled discards the typed character; the same filter is applied to all four
    ''' password boxes.
    ''' </summary>
    Private Sub txtAdminPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAdminPassword.KeyPress

        If Not LcdScreenConfigurationHelper.IsValidPasswordCharacter(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub
    Private Sub txtManagerPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtManagerPassword.KeyPress
        If Not LcdScreenConfigurationHelper.IsValidPasswordCharacter(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub
    Private Sub txtOperatorPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOperatorPassword.KeyPress
        If Not LcdScreenConfigurationHelper.IsValidPasswordCharacter(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub
    Private Sub txtGuestPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtGuestPassword.KeyPress
        If Not LcdScreenConfigurationHelper.IsValidPasswordCharacter(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub

#End Region

#Region "Initialization section"

    ''' <summary>
    ''' Each stored line gets a new text line control. Handlers are registered before the values are
    ''' filled in, so each filled field also triggers a preview redraw. The final preview update
    ''' covers the case where no lines are stored.
    ''' </summary>
    Private Sub InitializeMainPage()
        ' Initialize the preview.
        pbMainPage.Image = OdmInfo.LcdMainScreenPreview

        ' Initialize the texts.
        For Each line As LcdScreenTextLineInfo In ConfigurationHolder.MainPageStrings

            ' Add line to the panel.
            Dim textLine As LcdScreenTextLine = LcdScreenConfigurationHelper.CreateTextLine(flpMainPageTextLines, MainPageMaxLines, lblMainPageRemainingLines)
            ' A stored line for which CreateTextLine returns Nothing is dropped, for example
            ' stored lines beyond MainPageMaxLines.
            If (textLine IsNot Nothing) Then
                ' Register for options changes.
                RegisterMainPageTextLineHandlers(textLine)

                ' Fill in option values.
                textLine.txtLine.Text = line.Text
                textLine.cbBold.Checked = line.IsBold
                textLine.cbColorPicker.SelectedText = line.ColorName

            End If
        Next

        ' Update remaining lines.
        LcdScreenConfigurationHelper.UpdateRemainingLines(flpMainPageTextLines, MainPageMaxLines, lblMainPageRemainingLines)

        ' Update preview.
        LcdScreenConfigurationHelper.UpdateScreenPreview(flpMainPageTextLines, pbMainPage, MainPageLineAreaHeight)

    End Sub
    ''' <summary>
    ''' Stored display style, image and padding are loaded before the text lines. Any
    ''' SelectedIndexChanged raised while this runs redraws previews with partly loaded state, so
    ''' the previews are refreshed again at the end.
    ''' </summary>
    Private Sub InitializeAboutPage()
        ' Initialize the preview.
        pbAboutPage.Image = OdmInfo.LcdAboutScreenPreview

        ' Initialize about page options.
        cbDisplayStyle.Items.Add(EnumTools.GetEnumMemberDescription(GetType(LcdScreenAboutPageDisplayStyle), LcdScreenAboutPageDisplayStyle.ImageAndText))
        cbDisplayStyle.Items.Add(EnumTools.GetEnumMemberDescription(GetType(LcdScreenAboutPageDisplayStyle), LcdScreenAboutPageDisplayStyle.ImageOnly))
        cbDisplayStyle.Items.Add(EnumTools.GetEnumMemberDescription(GetType(LcdScreenAboutPageDisplayStyle), LcdScreenAboutPageDisplayStyle.TextOnly))
        ' The stored style is used directly as an item index, matching the index SaveAboutPage
        ' writes. A handler fired here still sees the old m_SelectedImage, so UpdateImagePreview
        ' is called again below.
        cbDisplayStyle.SelectedIndex = ConfigurationHolder.AboutPageDisplayStyle

        m_SelectedImage = m_ConfigHolder.AboutPageImage
        ' A ValueChanged raised here also calls UpdateImagePreview, which is harmless because
        ' m_SelectedImage is already loaded.
        nudImagePadding.Value = m_ConfigHolder.AboutPageImagePadding
        UpdateImagePreview()

        ' Init text fields.
        For Each line As LcdScreenTextLineInfo In ConfigurationHolder.AboutPageStrings

            ' Add line to the panel.
            Dim textLine As LcdScreenTextLine = LcdScreenConfigurationHelper.CreateTextLine(flpAboutPageTextLines, AboutPageMaxLines, lblAboutPageRemainingLines)
            If (textLine IsNot Nothing) Then
                ' Register for options changes.
                RegisterAboutPageTextLineHandlers(textLine)

                ' Fill in option values.
                textLine.txtLine.Text = line.Text
                textLine.cbBold.Checked = line.IsBold
                textLine.cbColorPicker.SelectedText = line.ColorName

            End If
        Next

        ' Update remaining lines.
        LcdScreenConfigurationHelper.UpdateRemainingLines(flpAboutPageTextLines, AboutPageMaxLines, lblAboutPageRemainingLines)

        ' Update preview.
        LcdScreenConfigurationHelper.UpdateScreenPreview(flpAboutPageTextLines, SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

    End Sub
    ''' <summary>
    ''' Passwords are loaded even when their roles are disabled, so they reappear if the user
    ''' re-enables the role.
    ''' </summary>
    Private Sub InitializePasswordPage()
        ' Init passwords.
        cbEnablePasswords.Checked = ConfigurationHolder.UsePasswords
        txtAdminPassword.Text = ConfigurationHolder.AdministratorPassword
        cbManagerPassword.Checked = ConfigurationHolder.UseManagerPassword
        txtManagerPassword.Text = ConfigurationHolder.ManagerPassword
        cbOperatorPassword.Checked = ConfigurationHolder.UseOperatorPassword
        txtOperatorPassword.Text = ConfigurationHolder.OperatorPassword
        cbGuestPassword.Checked = ConfigurationHolder.UseGuestPassword
        txtGuestPassword.Text = ConfigurationHolder.GuestPassword

        ' Init favgroups
        For Each favGroup As LcdScreenFavoriteGroupInfo In ConfigurationHolder.FavoriteGroups
            ' Each group is added as its Clone() result rather than the holder's instance. The
            ' holder's FavoriteGroups list is replaced only in SavePasswordPage.
            favGroupSecurity.FavoriteGroups.Add(favGroup.Clone())
        Next
    End Sub
    ''' <summary>
    ''' At the time cbOptional is set, the file combo is still empty, so no id 2 entry is added yet.
    ''' Setting SelectedItem at the end of the file loop then raises
    ''' cbOptionalLanguage_SelectedIndexChanged, which adds the entry if the box is checked. If no
    ''' file key matches, the optional language gets no entry at all.
    ''' </summary>
    Private Sub InitializeLanguagePage()

        ' Enable builtin Language 1/2
        cbEnglish.Checked = ConfigurationHolder.UseBuiltInEnglish
        cbFrench.Checked = ConfigurationHolder.UseBuiltInFrench

        ' Enable langage 3
        cbOptional.Checked = ConfigurationHolder.UseOptionalLanguage

        ' Fill combo
        Dim defaultLanguageFile As LcdScreenLanguageFileInfo = Nothing
        ' Keys are compared ignoring case; if several files match, the last one wins.
        For Each langFile As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.LanguageFiles
            If String.Equals(langFile.Key, ConfigurationHolder.OptionalLanguageFileKey, StringComparison.InvariantCultureIgnoreCase) Then
                defaultLanguageFile = langFile
            End If
            cbOptionalLanguage.Items.Add(langFile)
        Next
        cbOptionalLanguage.SelectedItem = defaultLanguageFile

        ' Select default language
        For Each item As Object In cbDefaultLanguage.Items
            ' This list is filled only by the CheckedChanged and SelectedIndexChanged handlers
            ' fired by the assignments above, so those assignments must run before this lookup. If
            ' no entry matches DefaultLanguageId, nothing is selected and IsLanguagePageValid will
            ' reject the dialog.
            If DirectCast(item, LcdScreenDefaultLanguageInfo).LanguageId = ConfigurationHolder.DefaultLanguageId Then
                cbDefaultLanguage.SelectedItem = item
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Adding appends a new entry without checking for an existing id, so callers remove first when
    ''' they replace an entry. Removing deletes the first entry with the id, and leaving the loop
    ''' right after Remove stops the enumeration of a collection that has just changed.
    ''' </summary>
    Private Sub UpdateDefaultLanguage(ByVal id As Integer, ByVal name As String, ByVal addLanguage As Boolean)
        If addLanguage Then
            cbDefaultLanguage.Items.Add(New LcdScreenDefaultLanguageInfo(id, name))
        Else
            For Each item As Object In cbDefaultLanguage.Items
                Dim defaultLanguage As LcdScreenDefaultLanguageInfo = DirectCast(item, LcdScreenDefaultLanguageInfo)
                If (id = defaultLanguage.LanguageId) Then
                    cbDefaultLanguage.Items.Remove(item)
                    Exit For
                End If
            Next
        End If
    End Sub

#End Region

#Region "Persistency section"

    ''' <summary>
    ''' Rebuilds MainPageStrings from scratch, in the panel's control order, so the stored order
    ''' matches the order shown on screen.
    ''' </summary>
    Private Function SaveMainPage() As Boolean
        ' Reset texts.
        ConfigurationHolder.MainPageStrings.Clear()

        For Each ctrl As Control In flpMainPageTextLines.Controls
            If TypeOf ctrl Is LcdScreenTextLine Then

                ' Create a new text line.
                Dim line As New LcdScreenTextLineInfo

                ' Set line info.
                line.Text = CType(ctrl, LcdScreenTextLine).txtLine.Text
                line.IsBold = CType(ctrl, LcdScreenTextLine).cbBold.Checked
                line.ColorName = CType(ctrl, LcdScreenTextLine).cbColorPicker.SelectedText

                ' Save key.
                ConfigurationHolder.MainPageStrings.Add(line)

            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' The image and padding are stored whatever the display style is, so a TextOnly configuration
    ''' still keeps its image.
    ''' </summary>
    Private Function SaveAboutPage() As Boolean

        ' Save about page options.
        ConfigurationHolder.AboutPageDisplayStyle = cbDisplayStyle.SelectedIndex

        m_ConfigHolder.AboutPageImage = m_SelectedImage
        m_ConfigHolder.AboutPageImagePadding = nudImagePadding.Value

        ' Reset texts.
        ConfigurationHolder.AboutPageStrings.Clear()

        For Each ctrl As Control In flpAboutPageTextLines.Controls
            If TypeOf ctrl Is LcdScreenTextLine Then
                ' Create a new text line.
                Dim line As New LcdScreenTextLineInfo

                ' Set line info.
                line.Text = CType(ctrl, LcdScreenTextLine).txtLine.Text
                line.IsBold = CType(ctrl, LcdScreenTextLine).cbBold.Checked
                line.ColorName = CType(ctrl, LcdScreenTextLine).cbColorPicker.SelectedText

                ' Save key.
                ConfigurationHolder.AboutPageStrings.Add(line)

            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' When passwords are enabled, the administrator password must be non-empty, and every enabled
    ''' password must differ from the others; the dictionary, keyed by password text, detects
    ''' duplicates. Checks are combined with Or, not OrElse, so every faulty box gets its error
    ''' marker. Disabled roles are never checked, but their text is still saved.
    ''' </summary>
    Private Function SavePasswordPage() As Boolean
        Dim passwords As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim errorFound As Boolean

        If cbEnablePasswords.Checked Then

            ' Always check admin password.
            If String.IsNullOrEmpty(txtAdminPassword.Text) Then
                errProvider.SetError(txtAdminPassword, "Password cannot be empty.")

                ' Flag the verification as bad.
                errorFound = True
            End If

            ' Verify uniqueness for all passwords.
            errorFound = errorFound Or Not IsPasswordUnique(passwords, txtAdminPassword, "Administrator")

            ' Example: with Administrator "1234" and Manager "1234", adding the Manager text
            ' fails, and the error reads "already in use by 'Administrator'".
            If cbManagerPassword.Checked Then
                errorFound = errorFound Or Not IsPasswordUnique(passwords, txtManagerPassword, "Manager")

            End If

            If cbOperatorPassword.Checked Then
                errorFound = errorFound Or Not IsPasswordUnique(passwords, txtOperatorPassword, "Operator")
            End If

            If cbGuestPassword.Checked Then
                errorFound = errorFound Or Not IsPasswordUnique(passwords, txtGuestPassword, "Guest")
            End If

        End If

        If (errorFound) Then
            Return False

        End If

        ' Save properties.
        ConfigurationHolder.UsePasswords = cbEnablePasswords.Checked
        ConfigurationHolder.AdministratorPassword = txtAdminPassword.Text
        ConfigurationHolder.UseManagerPassword = cbManagerPassword.Checked
        ConfigurationHolder.ManagerPassword = txtManagerPassword.Text
        ConfigurationHolder.UseOperatorPassword = cbOperatorPassword.Checked
        ConfigurationHolder.OperatorPassword = txtOperatorPassword.Text
        ConfigurationHolder.UseGuestPassword = cbGuestPassword.Checked
        ConfigurationHolder.GuestPassword = txtGuestPassword.Text

        ConfigurationHolder.FavoriteGroups = favGroupSecurity.FavoriteGroups
        Return True
    End Function
    ''' <summary>
    ''' Dictionary.Add throws when the key already exists; the catch marks the box and names the
    ''' role that added the text first. Empty texts also count, so empty Manager and Operator
    ''' passwords are reported as duplicates of each other.
    ''' </summary>
    Private Function IsPasswordUnique(ByVal passwords As Dictionary(Of String, String), ByVal password As TextBox, ByVal description As String) As Boolean

        Dim isValid As Boolean = True
        Try
            passwords.Add(password.Text, description)
        Catch ex As Exception
            isValid = False
            errProvider.SetError(password, String.Format("Password '{0}' is already in use by '{1}'.", password.Text, passwords.Item(password.Text)))
        End Try

        Return isValid

    End Function
    ''' <summary>
    ''' All three checks run, so every faulty control is marked in one pass. The method only reads
    ''' controls and writes nothing to the holder.
    ''' </summary>
    Private Function IsLanguagePageValid() As Boolean

        Dim errorFound As Boolean
        If Not cbEnglish.Checked AndAlso Not cbFrench.Checked AndAlso Not cbOptional.Checked Then
            errProvider.SetError(cbEnglish, "At least one language must be selected.")
            errProvider.SetError(cbFrench, "At least one language must be selected.")
            errProvider.SetError(cbOptional, "At least one language must be selected.")

            errorFound = True
        End If

        If cbOptional.Checked AndAlso (cbOptionalLanguage.SelectedItem Is Nothing) Then
            errProvider.SetError(cbOptionalLanguage, "A language file must be selected.")
            errorFound = True
        End If

        ' The list holds only entries added by the language checkboxes, so unchecking the selected
        ' language empties the selection and fails this check.
        If (cbDefaultLanguage.SelectedItem Is Nothing) Then
            errProvider.SetError(cbDefaultLanguage, "A default language must be selected.")
            errorFound = True
        End If

        Return Not errorFound
    End Function
    ''' <summary>
    ''' A selected file key is stored even when the optional language is unchecked. With no file
    ''' selected, the previous key stays unchanged.
    ''' </summary>
    Private Function SaveLanguagePage() As Boolean

        ConfigurationHolder.UseBuiltInEnglish = cbEnglish.Checked
        ConfigurationHolder.UseBuiltInFrench = cbFrench.Checked

        ConfigurationHolder.UseOptionalLanguage = cbOptional.Checked
        If (cbOptionalLanguage.SelectedItem IsNot Nothing) Then
            ConfigurationHolder.OptionalLanguageFileKey = CType(cbOptionalLanguage.SelectedItem, LcdScreenLanguageFileInfo).Key
        End If

        If (cbDefaultLanguage.SelectedItem IsNot Nothing) Then
            ConfigurationHolder.DefaultLanguageId = CType(cbDefaultLanguage.SelectedItem, LcdScreenDefaultLanguageInfo).LanguageId
        End If

        Return True
    End Function

#End Region

#Region "Handlers registration/un-registration section"

    ''' <summary>
    ''' Attaches the same handlers used by OnMainPageTextLineDeleted and the Disposed handler for
    ''' removal. AddressOf the same method yields equal delegates, so RemoveHandler can match them.
    ''' </summary>
    Private Sub RegisterMainPageTextLineHandlers(ByVal textLine As LcdScreenTextLine)
        AddHandler textLine.cbColorPicker.SelectedIndexChanged, AddressOf OnMainPageTextLineChanged
        AddHandler textLine.cbBold.CheckedChanged, AddressOf OnMainPageTextLineChanged
        AddHandler textLine.txtLine.TextChanged, AddressOf OnMainPageTextLineChanged
        AddHandler textLine.pbDelete.Click, AddressOf OnMainPageTextLineDeleted
    End Sub
    ''' <summary>
    ''' About page counterpart of RegisterMainPageTextLineHandlers, routed to the about page preview
    ''' and delete handlers.
    ''' </summary>
    Private Sub RegisterAboutPageTextLineHandlers(ByVal textLine As LcdScreenTextLine)
        AddHandler textLine.cbColorPicker.SelectedIndexChanged, AddressOf OnAboutPageTextLineChanged
        AddHandler textLine.cbBold.CheckedChanged, AddressOf OnAboutPageTextLineChanged
        AddHandler textLine.txtLine.TextChanged, AddressOf OnAboutPageTextLineChanged
        AddHandler textLine.pbDelete.Click, AddressOf OnAboutPageTextLineDeleted
    End Sub

    ''' <summary>
    ''' Must mirror RegisterMainPageTextLineHandlers exactly; any handler left attached keeps
    ''' calling this form after the line is removed.
    ''' </summary>
    Private Sub UnregisterMainPageTextLineHandlers(ByVal textLine As LcdScreenTextLine)
        RemoveHandler textLine.cbColorPicker.SelectedIndexChanged, AddressOf OnMainPageTextLineChanged
        RemoveHandler textLine.cbBold.CheckedChanged, AddressOf OnMainPageTextLineChanged
        RemoveHandler textLine.txtLine.TextChanged, AddressOf OnMainPageTextLineChanged
        RemoveHandler textLine.pbDelete.Click, AddressOf OnMainPageTextLineDeleted
    End Sub
    Private Sub UnregisterAboutPageTextLineHandlers(ByVal textLine As LcdScreenTextLine)
        RemoveHandler textLine.cbColorPicker.SelectedIndexChanged, AddressOf OnAboutPageTextLineChanged
        RemoveHandler textLine.cbBold.CheckedChanged, AddressOf OnAboutPageTextLineChanged
        RemoveHandler textLine.txtLine.TextChanged, AddressOf OnAboutPageTextLineChanged
        RemoveHandler textLine.pbDelete.Click, AddressOf OnAboutPageTextLineDeleted
    End Sub

#End Region

    ''' <summary>
    ''' Entry in the default-language combo. LanguageId is what gets saved and matched on removal;
    ''' LanguageName, through ToString, is only the displayed text.
    ''' </summary>
    Private Class LcdScreenDefaultLanguageInfo
        Public Sub New(id As Integer, name As String)
            Me.LanguageId = id
            Me.LanguageName = name
        End Sub
        Public Property LanguageId As Integer
        Public Property LanguageName As String
        Public Overrides Function ToString() As String
            Return LanguageName
        End Function

    End Class
End Class
End Namespace
