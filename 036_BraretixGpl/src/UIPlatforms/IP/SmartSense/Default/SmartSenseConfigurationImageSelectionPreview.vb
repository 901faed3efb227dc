' Lets the user pick an image for a SmartSenseCustomImageHolder, shows it, and offers a reset to a
' default bitmap. The caller sets ServiceProvider, DefaultImage and CustomImageHolder, then calls
' UpdateImagePreview. Setting the holder subscribes to its PropertyChanged event: a change to the
' management-enabled flag shows or hides the control, and a change to the image index refreshes
' the preview. Browsing and resetting both write through UpdateCustomImageData and then refresh
' the preview.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls
Imports System.Drawing
Imports System.Windows.Forms

Namespace UIPlatforms.IP.SmartSense.Default

  Partial Public Class SmartSenseConfigurationImageSelectionPreview

    Private m_ServiceProvider As IServiceProvider

    Public Property ServiceProvider() As IServiceProvider
      Get
        Return m_ServiceProvider
      End Get
      Set(ByVal value As IServiceProvider)
        m_ServiceProvider = value
      End Set
    End Property


    Private m_CustomImageHolder As SmartSenseCustomImageHolder

    Public Property CustomImageHolder() As SmartSenseCustomImageHolder
      Get
        Return m_CustomImageHolder
      End Get
      Set(ByVal value As SmartSenseCustomImageHolder)
        ' The old holder is unsubscribed before being replaced, so it no longer drives this
        ' control and reassigning the same holder does not double the handler.
        If m_CustomImageHolder IsNot Nothing Then
          RemoveHandler m_CustomImageHolder.PropertyChanged, AddressOf OnCustomImageHolderPropertyChanged
        End If

        m_CustomImageHolder = value

        If m_CustomImageHolder IsNot Nothing Then
          AddHandler m_CustomImageHolder.PropertyChanged, AddressOf OnCustomImageHolderPropertyChanged
        End If
      End Set
    End Property

    Public ReadOnly Property CustomImageManager() As SmartSenseCustomImageManager
      Get
        If CustomImageHolder Is Nothing Then
          Return Nothing
        End If

        Return CustomImageHolder.CustomImageManager
      End Get
    End Property

    Private m_DefaultImage As Bitmap = Nothing

    Public Property DefaultImage() As Bitmap
      Get
        Return m_DefaultImage
      End Get
      Set(ByVal value As Bitmap)
        m_DefaultImage = value
      End Set
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on m_ResetIcon_Click bind as soon as InitializeResetIcon
    ''' assigns the field.
    ''' </summary>
    Private WithEvents m_ResetIcon As CommonResetIcon = Nothing

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
      MyBase.OnLoad(e)

      ' The icon is created at load and copies ServiceProvider once, so ServiceProvider must be
      ' set before the control loads; later changes do not reach the icon.
      InitializeResetIcon()

      UpdateImageVisibility()
    End Sub

    Private Sub InitializeResetIcon()
      m_ResetIcon = New CommonResetIcon
      m_ResetIcon.Parent = pnlImageConfiguration
      m_ResetIcon.Location = New Point(160, 7)
      m_ResetIcon.ServiceProvider = ServiceProvider
      m_ResetIcon.TooltipMessage = "Reset image"
    End Sub

    Private Sub UpdateImageVisibility()
      LayoutLogic.SuspendLayout(Me)

      ' The control stays hidden when there is no holder, or when the holder's management flag is
      ' False.
      If CustomImageHolder IsNot Nothing AndAlso CustomImageHolder.CustomImageManagementEnabled.Value Then
        Visible = True
      Else
        Visible = False
      End If

      LayoutLogic.ResumeLayout(Me)
    End Sub

    Public Sub UpdateImagePreview()
      Dim bmp As Bitmap = Nothing

      ' With no holder or no current custom image, bmp stays Nothing and the picture box is
      ' cleared.
      Dim customImage As SmartSenseCustomImage = If(CustomImageHolder Is Nothing, Nothing, CustomImageHolder.GetCustomImage())
      If customImage IsNot Nothing Then
        bmp = customImage.Data.Value
      End If

      upbLogo.Image = bmp
    End Sub

    Private Sub OnCustomImageHolderPropertyChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      Select Case True
        ' The changed property is compared by reference against the holder's own properties; any
        ' other change is ignored.
        Case e.RootEvent.Property Is CustomImageHolder.CustomImageManagementEnabled
          UpdateImageVisibility()
        Case e.RootEvent.Property Is CustomImageHolder.CustomImageIndex
          UpdateImagePreview()
      End Select
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
      If OpenImageFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

        Try
          ' The file is read with the control's current Width and Height. The bitmap is disposed
          ' when the Using block ends, after the holder update and the preview refresh.
          Using bmp As Bitmap = ImageTools.GetBitmapFromFile(OpenImageFileDialog.FileName, Width, Height)
            ' Any exception from the holder update is caught by the handlers below as well.
            CustomImageHolder.UpdateCustomImageData(bmp)
            UpdateImagePreview()
          End Using 'bmp

        Catch Ex As OutOfMemoryException
          ' OutOfMemoryException is caught before the general Exception, because the reverse order
          ' would never reach this branch.
          MessageBox.Show("The file can not be read. The file might be too big to load.", ApplicationInformation.ApplicationName, _
            MessageBoxButtons.OK, MessageBoxIcon.Hand)

        Catch Ex As Exception
          MessageBox.Show("The file can not be read. The file might be corrupted or be of an unsupported file format.", ApplicationInformation.ApplicationName, _
            MessageBoxButtons.OK, MessageBoxIcon.Hand)

        End Try 'Try catch

      End If 'Dialog OK
    End Sub

    Private Sub m_ResetIcon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ResetIcon.Click
      ' Clicking the icon moves focus to it before the prompt.
      m_ResetIcon.Focus()

      ' If there is no default image, the method returns without prompting; otherwise any answer
      ' other than Yes cancels.
      If DefaultImage Is Nothing OrElse _
         MessageBox.Show("Are you sure you want to reset to the default image?", ApplicationInformation.ApplicationName, _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then

        Return
      End If

      ' The default image is written through the same path as a browsed file.
      CustomImageHolder.UpdateCustomImageData(DefaultImage)
      UpdateImagePreview()
    End Sub

  End Class 'SmartSenseConfigurationImageSelectionPreview

End Namespace 'Braretix.Gpl.UIPlatforms.IP.SmartSense.Default
