' Shows a preview of an LCD about screen for one resource and lets the user edit the screen's
' image and image padding. Setting Resource hooks the control to the resource's style property and
' text-line list, so any change in the model redraws the preview. Resource must be set before the
' control loads, because OnLoad reads from it right away. The display style decides which split
' panels are shown and which previews are refreshed. Both the browse and reset paths dispose the
' resource's current bitmap and then store a clone in its place.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Win.Controls
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Public Class LcdAboutScreenPreview

#Region "Fields"

    Private m_ServiceProvider As IServiceProvider
    Private m_Resource As IPLcdScreenResource
    Private m_DefaultImage As Bitmap = Nothing
    ''' <summary>
    ''' WithEvents lets the Handles clause on m_ResetIcon_Click take effect once InitializeResetIcon
    ''' assigns the icon.
    ''' </summary>
    Private WithEvents m_ResetIcon As CommonResetIcon = Nothing

#End Region

#Region "Public interface"

    Public Property ServiceProvider() As IServiceProvider
        Get
            Return m_ServiceProvider
        End Get
        Set(ByVal value As IServiceProvider)
            m_ServiceProvider = value
        End Set
    End Property

    Public Property Resource() As IPLcdScreenResource
        Get
            Return m_Resource
        End Get
        Set(ByVal value As IPLcdScreenResource)

            ' Handlers are detached from the old resource first, so a replaced resource no longer
            ' redraws this control.
            If (Not m_Resource Is Nothing) Then

                RemoveHandler m_Resource.AboutScreenStyle.ValueChanged, AddressOf OnScreenStyleChanged
                RemoveHandler m_Resource.AboutScreenLines.Value.Inserted, AddressOf OnLineInserted
                RemoveHandler m_Resource.AboutScreenLines.Value.Removed, AddressOf OnLineRemoved
                RemoveHandler m_Resource.AboutScreenLines.Value.ItemPropertyChanged, AddressOf OnLineChanged

            End If

            m_Resource = value

            If (Not m_Resource Is Nothing) Then

                AddHandler m_Resource.AboutScreenStyle.ValueChanged, AddressOf OnScreenStyleChanged
                AddHandler m_Resource.AboutScreenLines.Value.Inserted, AddressOf OnLineInserted
                AddHandler m_Resource.AboutScreenLines.Value.Removed, AddressOf OnLineRemoved
                AddHandler m_Resource.AboutScreenLines.Value.ItemPropertyChanged, AddressOf OnLineChanged

            End If
        End Set
    End Property

    Public Property DefaultImage As Bitmap
        Get
            Return m_DefaultImage
        End Get
        Set(ByVal value As Bitmap)
            m_DefaultImage = value
        End Set
    End Property

#End Region

#Region "Overrides"

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        Me.pbAboutPage.Image = Braretix.Gpl.Info.Odm.OdmInfo.LcdAboutScreenPreview
        ' If this value differs from the box's current value, ValueChanged fires and writes the
        ' same number back to the resource before the reset icon exists.
        Me.nudImagePadding.Value = Me.Resource.AboutImagePadding.Value

        ' Initialize the reset icon.
        InitializeResetIcon()

        ' The text preview is drawn whatever the style is, and UpdateDisplayStyle then refreshes
        ' whichever previews that style shows.
        UpdateLcdScreenPreview()
        UpdateDisplayStyle()

    End Sub

#End Region

#Region "Private methods"

    Private Sub InitializeResetIcon()

        Me.m_ResetIcon = New CommonResetIcon()
        m_ResetIcon.Parent = Me.pnlImageConfiguration
        ' Fixed coordinates inside the image configuration panel.
        m_ResetIcon.Location = New Point(116, 27)

        m_ResetIcon.ServiceProvider = ServiceProvider
        m_ResetIcon.TooltipMessage = "Reset image"

    End Sub

    Public Sub UpdateLcdScreenPreview()

        ' The helper gets the line list, the right-hand panel and that panel's current height.
        LcdScreenPreviewHelper.UpdateScreenPreview(Me.Resource.AboutScreenLines.Value, Me.SplitContainer1.Panel2, SplitContainer1.Panel2.Height)

    End Sub

    Private Sub UpdateDisplayStyle()

        ' Layout is suspended while panels collapse and visibility changes, then resumed once at
        ' the end.
        LayoutLogic.SuspendLayout(Me)

        ' For example, ImageOnly collapses Panel2 and refreshes only the image preview. A value
        ' that matches none of the three cases leaves the layout unchanged.
        Select Case Me.Resource.AboutScreenStyle.Value
            Case LcdScreenAboutPageDisplayStyle.ImageOnly
                Me.SplitContainer1.Panel1Collapsed = False
                Me.SplitContainer1.Panel2Collapsed = True
                Me.pnlImageConfiguration.Visible = True

                UpdateImagePreview()
            Case LcdScreenAboutPageDisplayStyle.TextOnly
                Me.SplitContainer1.Panel1Collapsed = True
                Me.SplitContainer1.Panel2Collapsed = False
                Me.pnlImageConfiguration.Visible = False

                UpdateLcdScreenPreview()
            Case LcdScreenAboutPageDisplayStyle.ImageAndText
                Me.SplitContainer1.Panel1Collapsed = False
                Me.SplitContainer1.Panel2Collapsed = False
                Me.pnlImageConfiguration.Visible = True

                UpdateImagePreview()
                UpdateLcdScreenPreview()
        End Select

        LayoutLogic.ResumeLayout(Me)

    End Sub

    Private Sub UpdateImagePreview()

        ' The preview image is built by the resource, so a new image or padding shows only after
        ' this call.
        upbLogo.Image = Me.Resource.GetAboutImagePreview()

    End Sub

    ''' <summary>
    ''' The insert, remove and property-change handlers each redraw the whole text preview,
    ''' whichever line changed.
    ''' </summary>
    Private Sub OnLineInserted(sender As Object, e As PowerListEventArgs(Of Braretix.Gpl.Model.Configuration.IP.LcdScreenTextLineInfo))

        UpdateLcdScreenPreview()

    End Sub

    Private Sub OnLineRemoved(sender As Object, e As PowerListEventArgs(Of Braretix.Gpl.Model.Configuration.IP.LcdScreenTextLineInfo))

        UpdateLcdScreenPreview()

    End Sub
    Private Sub OnLineChanged(sender As Object, e As ItemPropertyValueChangedEventArgs)

        UpdateLcdScreenPreview()

    End Sub

    ''' <summary>
    ''' A new style value re-runs the panel layout and the previews that go with it.
    ''' </summary>
    Private Sub OnScreenStyleChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        UpdateDisplayStyle()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        If (Me.OpenImageFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then

            Try
                ' The Using block disposes the loaded bitmap at its end, so the resource gets a
                ' clone. Storing img itself would leave the resource holding a disposed bitmap.
                Using img As Bitmap = ImageTools.GetBitmapFromFile(Me.OpenImageFileDialog.FileName, Me.Width, Me.Height)

                    ' The old bitmap is released before it is replaced.
                    If (Me.Resource.AboutImage.Value IsNot Nothing) Then
                        Me.Resource.AboutImage.Value.Dispose()
                    End If

                    Me.Resource.AboutImage.Value = CType(img.Clone(), Bitmap)

                    Me.UpdateImagePreview()

                End Using
            Catch ex As Exception

                ' Any exception in the block, whether from loading, disposing or cloning, shows
                ' this same message.
                Windows.Forms.MessageBox.Show("The file can not be read. The file might be corrupted or be of an unsupported file format.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            End Try
        End If

    End Sub

    Private Sub m_ResetIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ResetIcon.Click
        ' The icon takes focus before the confirmation dialog is shown.
        m_ResetIcon.Focus()

        ' When no default image is set, the click does nothing.
        If (Me.DefaultImage IsNot Nothing) Then
            If (MessageBox.Show("Are you sure you want to reset to the default image?", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then

                If (Me.Resource.AboutImage.Value IsNot Nothing) Then
                    Me.Resource.AboutImage.Value.Dispose()
                End If

                ' A clone is stored so DefaultImage stays valid for later resets, because the next
                ' browse or reset disposes the stored bitmap.
                Me.Resource.AboutImage.Value = CType(Me.DefaultImage.Clone(), Bitmap)

                Me.UpdateImagePreview()
            End If
        End If
    End Sub

    Private Sub nudImagePadding_ValueChanged(sender As System.Object, e As System.EventArgs) Handles nudImagePadding.ValueChanged

        ' Convert.ToInt32 on a Decimal rounds half to even, so a value of 2.5 would be stored as
        ' 2.
        Me.Resource.AboutImagePadding.Value = Convert.ToInt32(Me.nudImagePadding.Value)

        Me.UpdateImagePreview()

    End Sub

    Private Sub nudImagePadding_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles nudImagePadding.KeyPress
        ' Do not allow to enter '-' character
        If (e.KeyChar = "-"c) Then
            ' Marking the key as handled keeps the minus sign out of the box, so typed padding
            ' cannot become negative.
            e.Handled = True

            System.Media.SystemSounds.Exclamation.Play()
        End If
    End Sub

#End Region

End Class
