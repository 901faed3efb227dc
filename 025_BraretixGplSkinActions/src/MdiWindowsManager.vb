Imports Infragistics.Win.UltraWinTabbedMdi

''' <summary>
''' Gestionnaire de relooking de fenetre
''' </summary>
''' <remarks></remarks>
Public Class MdiWindowsManager
    Inherits Braretix.Gpl.Skin.Actions.Action
    ''' <summary>
    ''' Appareance principale
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Appearance() As UltraAppearanceManager
    ''' <summary>
    ''' Appearance pour l'evenement survol
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HotTrackTabAppearance() As UltraAppearanceManager
    ''' <summary>
    ''' Appearance de la bare tab active
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BackColorApp() As UltraAppearanceManager
    ''' <summary>
    ''' La fenetre principale
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MainForm() As System.Windows.Forms.Form
    ''' <summary>
    ''' La couleur du réceptacle
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BackColor() As Color
    ''' <summary>
    ''' Source of the images placed on the tab-group menu items.
    ''' </summary>
    Public Property Application() As SkinApplication
    ''' <summary>
    ''' Constructeur par defaut
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <param name="app"></param>
    ''' <param name="hotTrackTabAppearance"></param>
    ''' <param name="form"></param>
    ''' <param name="backColor"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner As SkinApplication, ByVal app As UltraAppearanceManager, ByVal backColorApp As UltraAppearanceManager, ByVal hotTrackTabAppearance As UltraAppearanceManager, ByVal form As System.Windows.Forms.Form, ByVal backColor As Color)
        ' Appearances are kept by reference, so a later change to one of the managers affects the
        ' next Execute.
        Me.Application = owner
        Me.Appearance = app
        Me.HotTrackTabAppearance = hotTrackTabAppearance
        Me.BackColorApp = backColorApp
        Me.MainForm = form
        Me.BackColor = backColor

    End Sub
    ''' <summary>
    ''' Applique le relooking de regroupement d'onglets en mode mdi child
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)
        ' Each call adds another InitializeContextMenu handler. Run it once per MDI manager.
        If value IsNot Nothing AndAlso TypeOf value Is UltraTabbedMdiManager Then
            Dim mdiM As UltraTabbedMdiManager = DirectCast(value, UltraTabbedMdiManager)
            ' Attacher l'evenement pour personnaliser le menu contextuel
            AddHandler mdiM.InitializeContextMenu, AddressOf OnInitializeContextMenu
            Me.SetMdiGroupSettings(mdiM.TabGroupSettings)
            Me.Appearance.Execute(mdiM.SplitterAppearance)
            Me.Appearance.Execute(mdiM.Appearance)
            Me.SetTabSettings(mdiM.TabSettings)
            ' The MDI background color is applied last, to the form and to its MdiClient.
            Me.ChangeMdiBackColor()
        End If
    End Sub
    ''' <summary>
    ''' Applique le relooking sur un groupe d'onglet enfants
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub SetMdiGroupSettings(ByVal settings As MdiTabGroupSettings)
        Me.HotTrackTabAppearance.Execute(settings.HotTrackCloseButtonAppearance)
        ' Execute never writes border colors. Setting both of them to the hot-track back color
        ' makes the close button border blend into its fill.
        settings.HotTrackCloseButtonAppearance.BorderColor = Me.HotTrackTabAppearance.BackColor
        settings.HotTrackCloseButtonAppearance.BorderColor2 = Me.HotTrackTabAppearance.BackColor
        Me.Appearance.Execute(settings.TabAreaAppearance)
    End Sub
    ''' <summary>
    ''' Applique le relooking sur chaque onglet
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub SetTabSettings(ByVal settings As MdiTabSettings)
        Me.HotTrackTabAppearance.Execute(settings.HotTrackTabAppearance)
        ' Active and selected tabs share the BackColorApp look, so a selected tab looks the same
        ' as the active one.
        Me.BackColorApp.Execute(settings.ActiveTabAppearance)
        Me.BackColorApp.Execute(settings.SelectedTabAppearance)
        Me.Appearance.Execute(settings.TabAppearance)
    End Sub
    ''' <summary>
    ''' Change le background du child quand il n'y a pas d'enfant afficher
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChangeMdiBackColor()
        ' The area behind the MDI children is the MdiClient control, and setting only the form's
        ' back color would leave it unchanged. With no main form, nothing is changed.
        If Me.MainForm IsNot Nothing Then
            Me.MainForm.BackColor = Me.BackColor
            For Each ctrl As Control In Me.MainForm.Controls
                If TypeOf ctrl Is System.Windows.Forms.MdiClient Then
                    ctrl.BackColor = Me.BackColor
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Initialize le menu contextuel
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnInitializeContextMenu(ByVal sender As Object, ByVal e As MdiTabContextMenuEventArgs)
        e.ContextMenu.Style = Infragistics.Win.IGControls.MenuStyle.VisualStudio2008
        For Each menuItem As System.Windows.Forms.MenuItem In e.ContextMenu.MenuItems
            Dim igMenuItem = TryCast(menuItem, Infragistics.Win.IGControls.IGMenuItem)
            ' Captions are compared with the mnemonic "&" removed. Only these exact English
            ' captions get an icon; any other caption, including a translated one, is left without
            ' an image.
            Select Case igMenuItem.Text.Replace("&", "")
                ' Bouton : v/h
                Case "New Horizontal Tab Group"
                    ' The image is looked up by name through the owning skin application.
                    igMenuItem.Image = Me.Application.GetApplicationImage("TabGroupH")
                Case "New Vertical Tab Group"
                    igMenuItem.Image = Me.Application.GetApplicationImage("TabGroupV")
            End Select
        Next
    End Sub
End Class
