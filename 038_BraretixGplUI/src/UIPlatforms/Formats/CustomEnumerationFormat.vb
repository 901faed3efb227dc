' Edits an enumeration port format (EnumFormat) with a combo editor that holds no items: its own
' list is cancelled and an EnumerationSelector tree is shown instead through a hidden dropdown
' button. The chosen enumeration's name is shown as the combo's NullText, and that text is the
' state that IsFormatValid and GetEditedFormat check. The host must set Application before Load,
' because Load builds the selector from it, and must set ErrorProvider before validation.
' EditFormat may run before Load; the enumeration it finds is kept in m_EditedEnumeration and
' selected in the tree once Load has created the selector.
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Formats
Public Class CustomEnumerationFormat
    Implements IFormatEditor

    Dim m_Application As GplApplication
    Dim m_ErrorProvider As System.Windows.Forms.ErrorProvider

    Private m_UnitDropDownButton As DropDownEditorButton
    Private WithEvents m_EnumerationSelector As EnumerationSelector

    Private m_EditedEnumeration As Enumeration

    ''' <summary>
    ''' The selector is created in Load and handed to the dropdown button rather than added to
    ''' Controls here, so it is disposed explicitly.
    ''' </summary>
    Private Sub CustomEnumerationFormat_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

        If Not m_EnumerationSelector Is Nothing Then
            m_EnumerationSelector.Dispose()
            m_EnumerationSelector = Nothing
        End If

    End Sub

#Region " IFormatEditor "

    Private ReadOnly Property FormatName As String Implements IFormatEditor.FormatName
        Get
            Return "Enumeration"
        End Get
    End Property

    Private Property _Application As GplApplication Implements IFormatEditor.Application
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private ReadOnly Property FormatTypeSupported As Type Implements IFormatEditor.FormatTypeSupported
        Get
            Return GetType(Braretix.Gpl.Model.Shapes.Blocks.EnumFormat)
        End Get
    End Property

    Private Property _ErrorProvider As ErrorProvider Implements IFormatEditor.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(value As ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    Private ReadOnly Property Editor As Control Implements IFormatEditor.Editor
        Get
            Return Me
        End Get
    End Property

#End Region


#Region " Load "

    Private Sub CustomEnumerationFormat_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' The selector is built here, not in the constructor, so it sees the Application the host
        ' assigned after construction.
        m_EnumerationSelector = New EnumerationSelector
        m_EnumerationSelector.Application = m_Application
        m_EnumerationSelector.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        m_EnumerationSelector.LoadTreeView()
        ' Matching the combo's width makes the dropped tree line up with the editor above it.
        m_EnumerationSelector.Width = UltraComboEditor1.Width

        BuildUltraComboEditor()
        BuildUltraDropDownButton(m_EnumerationSelector)

        ' Applies an EditFormat call that came before Load, when there was no selector to select
        ' in.
        If Not m_EditedEnumeration Is Nothing Then
            m_EnumerationSelector.FindAndLoadEnumerationInTreeView(m_EditedEnumeration)
        End If

        CustomizablePropertyManager.InvokeMethod("Window", MyBase.GetType(), Me)

    End Sub

    Private Sub BuildUltraDropDownButton(ByVal es As EnumerationSelector)

        m_UnitDropDownButton = New DropDownEditorButton()

        m_UnitDropDownButton.Control = es
        m_UnitDropDownButton.Enabled = True
        ' The button is hidden; MouseDown opens and closes its dropdown in code instead.
        m_UnitDropDownButton.Visible = False

        UltraComboEditor1.ButtonsRight.Add(m_UnitDropDownButton)

    End Sub

    Private Sub BuildUltraComboEditor()

        UltraComboEditor1.Site = Me.Site

        UltraComboEditor1.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)
        UltraComboEditor1.TabIndex = 1

        UltraComboEditor1.Appearance.BackColor = Color.White
        UltraComboEditor1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        UltraComboEditor1.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always

    End Sub

#End Region


#Region " UltraComboEditor Dropdown "

    ''' <summary>
    ''' The combo has no list of its own, so its native dropdown is always cancelled and only the
    ''' selector tree appears.
    ''' </summary>
    Protected Sub BeforeDropDown(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraComboEditor1.BeforeDropDown
        e.Cancel = True

    End Sub

    ''' <summary>
    ''' Clicking anywhere on the combo toggles the selector: a click while it is open closes it, and
    ''' any other click opens it.
    ''' </summary>
    Private Sub UltraComboEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraComboEditor1.MouseDown

        If m_UnitDropDownButton.IsDroppedDown = True Then

            UltraComboEditor1.CloseEditorButtonDropDowns()
        Else

            m_UnitDropDownButton.DropDown()
        End If

    End Sub

    ''' <summary>
    ''' Only nodes tagged with an Enumeration are accepted. Other nodes leave the shown name
    ''' unchanged and the dropdown open.
    ''' </summary>
    Private Sub UltraTreeView_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles m_EnumerationSelector.AfterSelect

        If e.NewSelections.Count > 0 Then

            Dim node As UltraTreeNode = e.NewSelections.Item(0)

            If (Not node Is Nothing) AndAlso TypeOf (node.Tag) Is Enumeration Then

                ' The name goes into NullText because the combo holds no value; GetEditedFormat
                ' and IsFormatValid read this text.
                UltraComboEditor1.NullText = node.Text

                UltraComboEditor1.CloseEditorButtonDropDowns()
            End If

        End If

    End Sub

#End Region

#Region " Common Editor Events "

    ''' <summary>
    ''' Opens the configuration dialog with the current tree selection preselected and requires a
    ''' selection for OK. On OK the tree is reloaded so it reflects the dialog's changes.
    ''' </summary>
    Private Sub lnkConfigure_Click(sender As System.Object, e As System.EventArgs) Handles lnkConfigure.Click

        Using form As ConfigureCustomEnumerations = New ConfigureCustomEnumerations

            form.Application = m_Application
            form.NeedEnumerationSelectedForOK = True

            If Not m_EnumerationSelector.SelectedNode Is Nothing Then
                If TypeOf (m_EnumerationSelector.SelectedNode.Tag) Is Enumeration Then
                    form.SelectedEnumeration = CType(m_EnumerationSelector.SelectedNode.Tag, Enumeration)
                End If
            End If

            form.ShowDialog()

            If (form.DialogResult = System.Windows.Forms.DialogResult.OK) Then

                If Not form.SelectedEnumeration Is Nothing Then
                    ' An empty name leaves the previously shown text in place while the tree still
                    ' moves to the returned enumeration.
                    If Not String.IsNullOrEmpty(form.SelectedEnumeration.Name) Then UltraComboEditor1.NullText = form.SelectedEnumeration.Name

                    ReloadCustomEnumerations(form.SelectedEnumeration)
                Else

                    ' Clearing the text makes IsFormatValid fail until a new enumeration is
                    ' picked.
                    UltraComboEditor1.NullText = String.Empty

                    'load everything
                    m_EnumerationSelector.LoadTreeView()
                End If


            End If

        End Using

    End Sub

#End Region

    ''' <summary>
    ''' The format is cast to EnumFormat, so any other PortFormat type throws here. If the
    ''' enumeration is not found in the current project, the editor is left unchanged.
    ''' </summary>
    Private Sub EditFormat(format As PortFormat) Implements IFormatEditor.EditFormat

        If (Not format Is Nothing) Then

            Dim enu = CType(format, EnumFormat)

            Dim key = enu.EnumerationKey
            Dim manager = enu.ManagerKey

            m_EditedEnumeration = enu.GetEnumeration(m_Application.ProjectManager.Project)

            If Not m_EditedEnumeration Is Nothing Then

                UltraComboEditor1.NullText = m_EditedEnumeration.Name

                ' Before Load the selector does not exist yet; the tree selection and validation
                ' then wait for Load.
                If Not m_EnumerationSelector Is Nothing Then

                    m_EnumerationSelector.FindAndLoadEnumerationInTreeView(m_EditedEnumeration)

                    IsFormatValid()

                End If

            End If

        End If

    End Sub

    Private Function GetEditedFormat() As PortFormat Implements IFormatEditor.GetEditedFormat

        ' The result is Nothing while no name is shown or no manager or enumeration is selected.
        ' Otherwise it is built from the selector's current selection, not from m_EditedEnumeration.
        If String.IsNullOrEmpty(UltraComboEditor1.NullText.Trim) OrElse (m_EnumerationSelector.SelectedEnumerationManager Is Nothing) OrElse (m_EnumerationSelector.SelectedEnumeration Is Nothing) Then
            GetEditedFormat = Nothing
        Else
            GetEditedFormat = New EnumFormat(m_EnumerationSelector.SelectedEnumerationManager.ManagerKey, m_EnumerationSelector.SelectedEnumeration.Key)
        End If
    End Function

    Private Function IsFormatValid() As Boolean Implements IFormatEditor.IsFormatValid

        ' Whitespace-only text counts as empty; the error is set on the combo when empty and
        ' cleared otherwise.
        If String.IsNullOrEmpty(UltraComboEditor1.NullText.Trim()) Then
            m_ErrorProvider.SetError(UltraComboEditor1, "An enumeration must be selected.")
            Return False
        Else
            m_ErrorProvider.SetError(UltraComboEditor1, String.Empty)
            Return True
        End If

    End Function

    Private Function HasParameters() As Boolean Implements IFormatEditor.HasParameters
        Return True
    End Function

#Region " Combo Editor "

    ''' <summary>
    ''' The tree is loaded first and the enumeration is then located in the freshly loaded nodes.
    ''' </summary>
    Private Sub ReloadCustomEnumerations(ByVal enumeration As Enumeration)

        m_EnumerationSelector.LoadTreeView()
        m_EnumerationSelector.FindAndLoadEnumerationInTreeView(enumeration)

    End Sub

#End Region

End Class
End Namespace
