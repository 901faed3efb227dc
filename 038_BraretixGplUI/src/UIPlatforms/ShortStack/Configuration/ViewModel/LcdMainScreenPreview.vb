' Shows a preview of an LCD main screen. On load, the picture box gets its background image. After
' that, any insert, removal or item property change in the assigned resource's main-screen line
' list makes a shared helper redraw the preview with a fixed line-area height. Setting Resource
' moves the three event subscriptions from the old list to the new one, so only the current
' resource triggers redraws.
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Info.Odm

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
Public Class LcdMainScreenPreview


    Public Sub New()
        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Gets or sets the view model resource that stores data.
    ''' </summary>
    ''' <value>A <see cref="ShortStackLcdScreenResourceViewModel"/>.</value>
    Public Property Resource() As ShortStackLcdScreenResourceViewModel
        Get
            Return m_Resource
        End Get
        Set(ByVal value As ShortStackLcdScreenResourceViewModel)
            ' Handlers are detached from the previous list before it is replaced. Otherwise edits
            ' to the old resource would keep redrawing this preview, and that list would keep this
            ' control referenced.
            If (m_Resource IsNot Nothing) Then

                ' Stop listening for property changes...
                RemoveHandler m_Resource.MainScreenLines.Value.Inserted, AddressOf Me.OnLineInserted
                RemoveHandler m_Resource.MainScreenLines.Value.Removed, AddressOf Me.OnLineRemoved
                RemoveHandler m_Resource.MainScreenLines.Value.ItemPropertyChanged, AddressOf Me.OnLineChanged

            End If

            m_Resource = value

            If (m_Resource IsNot Nothing) Then

                ' Start listening for property changes...
                AddHandler m_Resource.MainScreenLines.Value.Inserted, AddressOf Me.OnLineInserted
                AddHandler m_Resource.MainScreenLines.Value.Removed, AddressOf Me.OnLineRemoved
                AddHandler m_Resource.MainScreenLines.Value.ItemPropertyChanged, AddressOf Me.OnLineChanged

            End If
        End Set
    End Property
    Private m_Resource As ShortStackLcdScreenResourceViewModel

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        pbMainPage.Image = OdmInfo.LcdMainScreenPreview

    End Sub

    Public Sub UpdateLcdScreenPreview()
        ' Resource must be set first. With no resource assigned, Me.Resource is Nothing and this
        ' member access throws a NullReferenceException.
        LcdScreenPreviewHelper.UpdateScreenPreview(Me.Resource.MainScreenLines.Value, Me.pbMainPage, MainPageLineAreaHeight)
    End Sub
    Private Const MainPageLineAreaHeight As Integer = 30

    ''' <summary>
    ''' All three handlers ignore their event arguments and redraw the whole preview.
    ''' </summary>
    Private Sub OnLineInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenTextLineInfo))
        UpdateLcdScreenPreview()
    End Sub
    Private Sub OnLineRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenTextLineInfo))
        UpdateLcdScreenPreview()
    End Sub
    Private Sub OnLineChanged(ByVal sender As Object, ByVal e As ItemPropertyValueChangedEventArgs)
        UpdateLcdScreenPreview()
    End Sub

End Class
End Namespace
