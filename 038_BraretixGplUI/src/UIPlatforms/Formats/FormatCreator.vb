' Runs a dialog where the user picks a port format type and edits its parameters, handing back the
' edited PortFormat after OK. On load it creates one editor per editor type, putting each editor's
' control on its own tab and its name in the combo box, so the combo index, tab index and
' m_Editors index stay aligned. The incoming Format goes to the editor whose supported type
' matches it, and changing the combo selection switches the tab and resizes the form. The
' recent-format button opens a popup of recent and favorite formats through a helper that is
' created on first use, and choosing an entry goes back through SetEditedFormat.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win.UltraWinTabControl
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms.Formats
Public Class FormatCreator

    Private m_Application As GplApplication
    ''' <summary>
    ''' Kept in the same order as the combo items and tabs, so OK, GetEditedFormat and the selection
    ''' handler all index it with cboFormatTypes.SelectedIndex.
    ''' </summary>
    Private m_Editors As New List(Of IFormatEditor)
    ''' <summary>
    ''' Set this before the dialog loads, because Load reads it; after OK it holds the edited
    ''' result.
    ''' </summary>
    Private m_Format As PortFormat
    ''' <summary>
    ''' When False, the combo is disabled on load and the popup menus list only formats of the
    ''' current format's type.
    ''' </summary>
    Private m_AllowFormatTypeChange As Boolean = True
    Private m_RecentFormatHelper As RecentFormatHelper
    ''' <summary>
    ''' An optional explicit list of editor types; when it is Nothing, the platform's editor types
    ''' are used.
    ''' </summary>
    Private m_FormatTypes As List(Of Type)

    Public Property FormatTypes() As List(Of Type)
        Get
            Return m_FormatTypes
        End Get
        Set(ByVal value As List(Of Type))
            m_FormatTypes = value
        End Set
    End Property

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal Value As GplApplication)
            m_Application = Value
        End Set
    End Property

    ''' <summary>
    ''' Created on first access from the project open in Application, so Application must already be
    ''' set.
    ''' </summary>
    Public ReadOnly Property RecentFormatHelper() As RecentFormatHelper
        Get
            If m_RecentFormatHelper Is Nothing Then
                m_RecentFormatHelper = New RecentFormatHelper(Application.ProjectManager.Project)
            End If
            Return m_RecentFormatHelper
        End Get
    End Property

    Public Property Format() As PortFormat
        Get
            Return m_Format
        End Get
        Set(ByVal value As PortFormat)
            m_Format = value
        End Set
    End Property

    Public Property AllowFormatTypeChange() As Boolean
        Get
            Return m_AllowFormatTypeChange
        End Get
        Set(ByVal value As Boolean)
            m_AllowFormatTypeChange = value
        End Set
    End Property

    Private Sub FormatCreator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        ' The editors must exist before SetEditedFormat searches them for a matching type.
        LoadSupportedFormatTypes()
        SetEditedFormat(m_Format)

        If Not AllowFormatTypeChange Then
            cboFormatTypes.Enabled = False
        End If

        Dim bm As Bitmap
        ' An optional customized image for the button; when none is configured, the default
        ' background stays.
        bm = CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Recent")
        If bm IsNot Nothing Then
            btnRecentFormat.BackgroundImage = bm
        End If

        'Invoke custom method here
        CustomizablePropertyManager.InvokeMethod("Window", Me)

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Nothing happens when no type is selected or the editor rejects its input, so the dialog
        ' stays open for correction.
        If cboFormatTypes.SelectedIndex >= 0 AndAlso m_Editors(cboFormatTypes.SelectedIndex).IsFormatValid Then
            m_Format = m_Editors(cboFormatTypes.SelectedIndex).GetEditedFormat
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub LoadSupportedFormatTypes()
        For Each AvailableFormatEditor As Type In If(FormatTypes Is Nothing, m_Application.UIPlatform.GetFormatEditorTypes(), FormatTypes)
            AddFormatEditor(AvailableFormatEditor)
        Next
    End Sub

    Private Sub AddFormatEditor(ByVal editorType As Type)
        Dim editor As IFormatEditor

        ' Uses the parameterless constructor, and the result is assigned to IFormatEditor, so each
        ' type must implement it.
        editor = System.Activator.CreateInstance(editorType)
        m_Editors.Add(editor)
        editor.Application = m_Application
        editor.ErrorProvider = epMain
        editor.Editor.Dock = DockStyle.Fill
        ' Adding to the list, a new tab and the combo together keeps the three indexes equal.
        utabFormats.Tabs.Add.TabPage.Controls.Add(editor.Editor)
        cboFormatTypes.Items.Add(editor.FormatName)
    End Sub

    Private Sub SetEditedFormat(ByVal format As PortFormat)
        Dim formatType As Type = Nothing

        ' A Nothing format gives a Nothing type, which matches only an editor whose
        ' FormatTypeSupported is Nothing; with no match, the selection is left as it was.
        If Not format Is Nothing Then
            formatType = format.GetType
        End If
        For Each editor As IFormatEditor In m_Editors
            ' Exact type identity, so a subclass of a supported type does not match; the first
            ' matching editor wins.
            If editor.FormatTypeSupported Is formatType Then
                editor.EditFormat(format)
                ' Setting the index raises SelectedIndexChanged, which switches the tab and
                ' resizes the form.
                cboFormatTypes.SelectedIndex = m_Editors.IndexOf(editor)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows the same rule as OK, returning Nothing when no type is selected or the input is
    ''' invalid.
    ''' </summary>
    Private Function GetEditedFormat() As PortFormat
        If cboFormatTypes.SelectedIndex >= 0 AndAlso m_Editors(cboFormatTypes.SelectedIndex).IsFormatValid Then
            Return m_Editors(cboFormatTypes.SelectedIndex).GetEditedFormat
        Else
            Return Nothing
        End If
    End Function

    Private Sub cboFormatTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFormatTypes.SelectedIndexChanged
        Dim oldHeight As Integer

        oldHeight = grpParameters.Height
        utabFormats.SelectedTab = utabFormats.Tabs(cboFormatTypes.SelectedIndex)
        grpParameters.Visible = m_Editors(cboFormatTypes.SelectedIndex).HasParameters()
        ' The group height is the lowest child bottom plus the editor's top, plus 30; children
        ' ending at 120 in an editor at top 16 give 166.
        grpParameters.Height = GetMaximumBottomForEditor(m_Editors(cboFormatTypes.SelectedIndex).Editor) + 30
        ' The form grows or shrinks by the change, so going from 200 to 166 shrinks it by 34.
        Height += grpParameters.Height - oldHeight
    End Sub

    Private Function GetMaximumBottomForEditor(ByVal editor As Control) As Integer
        Dim bottom As Integer

        For Each ctrl As Control In editor.Controls
            If ctrl.Bottom > bottom Then
                bottom = ctrl.Bottom
            End If
        Next
        ' An editor with no child controls yields just its own Top.
        Return bottom + editor.Top
    End Function

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        Select Case e.Tool.Key
            Case "RecentFormatList", "FavoriteFormatList"
                ' Each list item carries its configuration element in Tag; the rebuilt format is
                ' routed to its matching editor.
                SetEditedFormat(RecentFormatHelper.CreateFormatFromConfigurationElement(DirectCast(e.ListToolItem.Tag, FormatConfigurationElement)))
            Case "AddToFavoriteFormats"
                ' The Tag was set to the current edited format when the popup was built.
                RecentFormatHelper.AddToFavoriteFormats(DirectCast(e.Tool.SharedProps.Tag, Model.Shapes.Blocks.PortFormat))
            Case "ManageFavoriteFormats"
                Dim fav As New FavoriteFormatManager
                fav.Application = Application
                fav.ShowDialog()
                fav.Dispose()
            Case "ClearRecentFormats"
                If MessageBox.Show("Are-you sure you want to clear the list or recent formats?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    RecentFormatHelper.ClearRecentFormats()
                End If
        End Select
    End Sub

    Private Sub btnRecentFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecentFormat.Click
        Dim currentFormat As PortFormat = GetEditedFormat()
        Dim displayableFormatTypes As New List(Of System.Type)
        Dim menuPosition As Point

        If AllowFormatTypeChange Then
            ' Unlike the loader, this skips types that don't implement IFormatEditor, and it
            ' creates a throwaway instance only to read its supported format type.
            For Each editType As Type In If(FormatTypes Is Nothing, m_Application.UIPlatform.GetFormatEditorTypes(), FormatTypes)
                If GetType(IFormatEditor).IsAssignableFrom(editType) Then
                    Dim editor As IFormatEditor = Activator.CreateInstance(editType)
                    displayableFormatTypes.Add(editor.FormatTypeSupported)
                End If
            Next
        ElseIf currentFormat IsNot Nothing Then
            displayableFormatTypes.Add(currentFormat.GetType)
        End If

        SetupFavoriteFormatsMenu(currentFormat, displayableFormatTypes)
        SetupRecentFormatsMenu(currentFormat, displayableFormatTypes)

        ' Places the popup just below the button's left edge, converted to screen coordinates
        ' through the button's parent.
        menuPosition = btnRecentFormat.Parent.PointToScreen(New Point(btnRecentFormat.Left, btnRecentFormat.Bottom))
        utmMain.ShowPopup("RecentFormatPopup", menuPosition)
    End Sub

    Private Sub SetupFavoriteFormatsMenu(ByVal format As PortFormat, ByVal displayableFormatTypes As List(Of Type))
        Dim ft As ListTool = utmMain.Tools("FavoriteFormatList")

        If ft IsNot Nothing Then
            RecentFormatHelper.FillFavoriteFormatListTool(ft, displayableFormatTypes)
        End If
        ' Adding is enabled only for a valid format that is not already a favorite.
        utmMain.Tools("AddToFavoriteFormats").SharedProps.Enabled = (format IsNot Nothing AndAlso Not RecentFormatHelper.IsPartOfFavoriteFormats(format))
        utmMain.Tools("AddToFavoriteFormats").SharedProps.Tag = format
        utmMain.Tools("ManageFavoriteFormats").SharedProps.Enabled = RecentFormatHelper.HasFavoriteFormats()
    End Sub

    Private Sub SetupRecentFormatsMenu(ByVal format As PortFormat, ByVal displayableFormatTypes As List(Of Type))
        Dim ft As ListTool = utmMain.Tools("RecentFormatList")

        If ft IsNot Nothing Then
            RecentFormatHelper.FillRecentFormatListTool(ft, displayableFormatTypes)
        End If
        ' Clearing is offered only when there is something to clear.
        utmMain.Tools("ClearRecentFormats").SharedProps.Enabled = RecentFormatHelper.HasRecentFormats()
    End Sub

End Class
End Namespace
