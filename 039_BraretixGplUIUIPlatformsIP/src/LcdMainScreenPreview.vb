' Shows a preview of the LCD main screen: a fixed background image with the resource's main screen
' text lines drawn by LcdScreenPreviewHelper. Setting Resource moves the insert, remove and
' item-change handlers from the old line list to the new one. Each of these events redraws the
' whole preview.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Public Class LcdMainScreenPreview
    Private Const MainPageLineAreaHeight As Integer = 30

#Region "Properties"

#Region "Resource"

    Private m_Resource As IPLcdScreenResource
    Public Property Resource As IPLcdScreenResource
        Get
            Return m_Resource
        End Get
        Set(value As IPLcdScreenResource)
            If m_Resource IsNot Nothing Then
                ' Unhooking the old list stops a replaced resource from still redrawing this
                ' control; the cast reaches the PowerList Inserted and Removed events.
                RemoveHandler CType(m_Resource.MainScreenLines.Value, PowerList(Of LcdScreenTextLineInfo)).Inserted, AddressOf OnLineInserted
                RemoveHandler CType(m_Resource.MainScreenLines.Value, PowerList(Of LcdScreenTextLineInfo)).Removed, AddressOf OnLineRemoved
                RemoveHandler m_Resource.MainScreenLines.Value.ItemPropertyChanged, AddressOf OnLineChanged
            End If

            m_Resource = value

            ' When the value is Nothing, no list is watched and no redraw happens.
            If m_Resource IsNot Nothing Then
                AddHandler CType(m_Resource.MainScreenLines.Value, PowerList(Of LcdScreenTextLineInfo)).Inserted, AddressOf OnLineInserted
                AddHandler CType(m_Resource.MainScreenLines.Value, PowerList(Of LcdScreenTextLineInfo)).Removed, AddressOf OnLineRemoved
                AddHandler m_Resource.MainScreenLines.Value.ItemPropertyChanged, AddressOf OnLineChanged
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Constructors & Destructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Methods"
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Sets the background picture that UpdateScreenPreview draws the lines over.
        Me.pbMainPage.Image = OdmInfo.LcdMainScreenPreviewECY
    End Sub

    Public Sub UpdateLcdScreenPreview()
        ' Requires Resource to be set. Each call passes the full current line list, so every
        ' change redraws all the lines, using a line area height of 30.
        LcdScreenPreviewHelper.UpdateScreenPreview(Me.Resource.MainScreenLines.Value, Me.pbMainPage, MainPageLineAreaHeight)
    End Sub

#Region "Lines Handlers"
    Private Sub OnLineInserted(sender As Object, e As PowerListEventArgs(Of LcdScreenTextLineInfo))
        UpdateLcdScreenPreview()
    End Sub

    Private Sub OnLineRemoved(sender As Object, e As PowerListEventArgs(Of LcdScreenTextLineInfo))
        UpdateLcdScreenPreview()
    End Sub

    Private Sub OnLineChanged(sender As Object, e As ItemPropertyValueChangedEventArgs)
        UpdateLcdScreenPreview()
    End Sub
#End Region

#End Region
End Class
