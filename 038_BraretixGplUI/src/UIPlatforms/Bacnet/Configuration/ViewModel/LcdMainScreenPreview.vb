' Shows a preview of the main LCD screen for a BACnet resource and redraws it when that resource's
' main-screen lines change. Setting Resource moves the insert, remove and item-change
' subscriptions from the old line list to the new one. Each of those events redraws through
' UpdateLcdScreenPreview, which passes the lines, the picture box and a fixed line-area height to
' LcdScreenPreviewHelper.
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public Class LcdMainScreenPreview

  ''' <summary>
  ''' Height passed to LcdScreenPreviewHelper for the line area of the main page.
  ''' </summary>
  Private Const MainPageLineAreaHeight As Integer = 30

  Private m_Resource As BacnetLcdScreenResourceViewModel
  Public Property Resource As BacnetLcdScreenResourceViewModel
    Set(value As BacnetLcdScreenResourceViewModel)

      ' Unhooking the previous list stops it from still redrawing this preview after a swap;
      ' assigning Nothing leaves no subscriptions.
      If Not m_Resource Is Nothing Then
        RemoveHandler m_Resource.MainScreenLines.Value.Inserted, AddressOf OnLineInserted
        RemoveHandler m_Resource.MainScreenLines.Value.Removed, AddressOf OnLineRemoved
        RemoveHandler m_Resource.MainScreenLines.Value.ItemPropertyChanged, AddressOf OnLineChanged
      End If

      m_Resource = value

      If Not m_Resource Is Nothing Then
        AddHandler m_Resource.MainScreenLines.Value.Inserted, AddressOf OnLineInserted
        AddHandler m_Resource.MainScreenLines.Value.Removed, AddressOf OnLineRemoved
        AddHandler m_Resource.MainScreenLines.Value.ItemPropertyChanged, AddressOf OnLineChanged
      End If
    End Set
    Get
      Return m_Resource
    End Get
  End Property


  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    Me.pbMainPage.Image = CType(OdmInfo.LcdMainScreenPreview, Image)
  End Sub

  ''' <summary>
  ''' Resource must be set before this is called, since it reads Resource.MainScreenLines directly.
  ''' </summary>
  Public Sub UpdateLcdScreenPreview()
    LcdScreenPreviewHelper.UpdateScreenPreview(Resource.MainScreenLines.Value, Me.pbMainPage, MainPageLineAreaHeight)
  End Sub

  ''' <summary>
  ''' All three handlers ignore the event details and redraw the whole preview.
  ''' </summary>
  Private Sub OnLineInserted(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of Braretix.Gpl.Model.Configuration.Common.ViewModel.CommonLcdScreenTextLineInfo))
    UpdateLcdScreenPreview()
  End Sub
  Private Sub OnLineRemoved(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of Braretix.Gpl.Model.Configuration.Common.ViewModel.CommonLcdScreenTextLineInfo))
    UpdateLcdScreenPreview()
  End Sub

  Private Sub OnLineChanged(sender As Object, e As ItemPropertyValueChangedEventArgs)
    UpdateLcdScreenPreview()
  End Sub

End Class
End Namespace
