' Previews an LCD about screen as an image, text lines or both, driven by a
' BacnetLcdScreenResourceViewModel. The Resource setter moves change subscriptions from the old
' view model to the new one. Style changes then re-lay out the split panels, and line inserts,
' removals and edits redraw the text preview. OnLoad reads the resource, so Resource must be set
' before the control loads. The browse button, reset icon and padding box write into the
' resource's AboutImage and AboutImagePadding and then refresh the image preview.
Option Strict On
Option Explicit On
Option Infer Off 

Imports System.Drawing.Imaging
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports System.Drawing.Printing
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Win.Controls
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
''' <summary>
''' To preview the LCD about screen.
''' </summary>
''' <remarks></remarks>
Partial Public Class LcdAboutScreenPreview
  Inherits UserControl

    Private m_ServiceProvider As IServiceProvider
    Public Property ServiceProvider() As IServiceProvider
        Get
            Return m_ServiceProvider
        End Get
        Set(ByVal value As IServiceProvider)
            m_ServiceProvider = value
        End Set
    End Property

    Private m_Resource As BacnetLcdScreenResourceViewModel
  Public Property Resource() As BacnetLcdScreenResourceViewModel
    Get
      Return Me.m_Resource
    End Get
    Set(ByVal value As BacnetLcdScreenResourceViewModel)
            If Me.m_Resource IsNot Nothing Then
                'Remove all handlers
                RemoveHandler Me.m_Resource.AboutScreenStyle.ValueChanged, AddressOf Me.OnScreenStyleChanged
                RemoveHandler Me.m_Resource.AboutScreenLines.Value.Inserted, AddressOf OnLineInserted
                RemoveHandler Me.m_Resource.AboutScreenLines.Value.Removed, AddressOf OnLineRemoved
                ' A newly built delegate still removes the earlier one, since delegates compare
                ' equal by target and method.
                RemoveHandler Me.m_Resource.AboutScreenLines.Value.ItemPropertyChanged, New INotifyItemChangedCollection.ItemPropertyChangedEventHandler(AddressOf Me.OnLineChanged)
            End If
            Me.m_Resource = value

            If Me.m_Resource IsNot Nothing Then
                AddHandler Me.m_Resource.AboutScreenStyle.ValueChanged, AddressOf Me.OnScreenStyleChanged
                AddHandler Me.m_Resource.AboutScreenLines.Value.Inserted, AddressOf OnLineInserted
                AddHandler Me.m_Resource.AboutScreenLines.Value.Removed, AddressOf OnLineRemoved
                AddHandler Me.m_Resource.AboutScreenLines.Value.ItemPropertyChanged, New INotifyItemChangedCollection.ItemPropertyChangedEventHandler(AddressOf Me.OnLineChanged)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Image the reset icon restores; while it is Nothing, clicking reset does nothing.
    ''' </summary>
    Private m_DefaultImage As Bitmap = Nothing
  Public Property DefaultImage() As Bitmap
    Get
      Return Me.m_DefaultImage
    End Get
    Set(ByVal value As Bitmap)
      Me.m_DefaultImage = value
    End Set
  End Property

  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    MyBase.OnLoad(e)
    Me.pbAboutPage.Image = Braretix.Gpl.Info.Odm.OdmInfo.LcdAboutScreenPreview
    ' If this differs from the box's current value, it raises nudImagePadding_ValueChanged, which
    ' writes the same value back to the resource and refreshes the image preview.
    Me.nudImagePadding.Value = Me.Resource.AboutImagePadding.Value
    Me.InitializeResetIcon()
    Me.UpdateLcdScreenPreview()
    Me.UpdateDisplayStyle()
  End Sub

    Private WithEvents m_ResetIcon As CommonResetIcon = Nothing

    Private Sub InitializeResetIcon()
        ' Assigning the WithEvents field connects m_ResetIcon_Click through its Handles clause.
        Me.m_ResetIcon = New CommonResetIcon
        Me.m_ResetIcon.Parent = Me.pnlImageConfiguration
        Me.m_ResetIcon.Location = New System.Drawing.Point(116, 27)
        ' The provider is copied once at load; setting ServiceProvider later does not reach the
        ' icon.
        Me.m_ResetIcon.ServiceProvider = Me.ServiceProvider
        Me.m_ResetIcon.TooltipMessage = "Reset image"
    End Sub

    Public Sub UpdateLcdScreenPreview()
    ' The helper gets the lines, the text panel and the panel's current height; the same panel is
    ' passed whether it is collapsed or not.
    LcdScreenPreviewHelper.UpdateScreenPreview(Resource.AboutScreenLines.Value, Me.SplitContainer1.Panel2, Me.SplitContainer1.Panel2.Height)
  End Sub

  Private Sub UpdateDisplayStyle()
    LayoutLogic.SuspendLayout(Me)

    ' A style other than these three leaves panel visibility as it was and only suspends and
    ' resumes layout.
    Select Case Resource.AboutScreenStyle.Value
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
    Me.upbLogo.Image = Resource.GetAboutImagePreview()
  End Sub

  Private Sub OnLineInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenTextLineInfo))
    UpdateLcdScreenPreview()
  End Sub

  Private Sub OnLineRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenTextLineInfo))
    UpdateLcdScreenPreview()
  End Sub

  Private Sub OnLineChanged(ByVal sender As Object, ByVal e As ItemPropertyValueChangedEventArgs)
    UpdateLcdScreenPreview()
  End Sub

  Private Sub OnScreenStyleChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
    UpdateDisplayStyle()
  End Sub

  Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
    If Me.OpenImageFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
      Try
        ' The file is read against this control's width and height; if reading fails, the
        ' exception comes before the old image is touched and the error message is shown.
        Using bmp As System.Drawing.Bitmap = ImageTools.GetBitmapFromFile(OpenImageFileDialog.FileName, Me.Width, Me.Height)
          If Resource.AboutImage.Value IsNot Nothing Then
            Resource.AboutImage.Value.Dispose()
          End If
          ' A clone is stored because bmp is disposed when the Using block ends; the previous
          ' image is disposed just before being replaced.
          Resource.AboutImage.Value = DirectCast(bmp.Clone, Bitmap)
          UpdateImagePreview()
        End Using
      Catch ex As Exception
        MessageBox.Show("The file can not be read. The file might be corrupted or be of an unsupported file format.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End If
  End Sub

  Private Sub m_ResetIcon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ResetIcon.Click
    Me.m_ResetIcon.Focus()
    If DefaultImage IsNot Nothing AndAlso MessageBox.Show("Are you sure you want to reset to the default image?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
      If Resource.AboutImage.Value IsNot Nothing Then
        Resource.AboutImage.Value.Dispose()
      End If
      ' Cloning keeps DefaultImage itself out of the resource, so a later browse or reset that
      ' disposes AboutImage leaves the default intact.
      Resource.AboutImage.Value = DirectCast(DefaultImage.Clone, Bitmap)
      UpdateImagePreview()
    End If
  End Sub

  Private Sub nudImagePadding_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudImagePadding.ValueChanged
    ' Convert.ToInt32 rounds a decimal to the nearest integer with ties to even, so 2.5 becomes 2
    ' and 3.5 becomes 4.
    Me.Resource.AboutImagePadding.Value = Convert.ToInt32(Me.nudImagePadding.Value)
    UpdateImagePreview()
  End Sub

End Class
End Namespace
