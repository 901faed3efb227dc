' A dialog for choosing a code library or folder node from an embedded code library tree and
' entering a name for an item to place in it. On load, the tree control is configured, filled,
' sized and hosted inside a hidden drop-down button on the folder editor, so the editor behaves
' like a drop-down list. Choosing a node records it and shows its name and icon in the editor. OK
' checks the trimmed name against that node's children, asks before replacing a match, and closes
' with DialogResult.OK. The public properties then give the chosen node, the name, the
' keep-numbers choice and whether a replacement was accepted.
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Win.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Shared.Runtime

Namespace Panes.CodeLibrary
Public Class CodeLibraryNodeSelection
    Private m_Application As GplApplication
    Private m_SelectedLibraryNode As CodeLibraryNode
    ''' <summary>
    ''' Shown in txtName on load, and replaced by the trimmed, validated name when OK succeeds.
    ''' </summary>
    Private m_NodeName As String = String.Empty
    Private m_UnitDropDownButton As DropDownEditorButton
    ''' <summary>
    ''' Becomes True only when the user answers Yes to replacing a child that already has the
    ''' entered name.
    ''' </summary>
    Private m_FileHasBeenOverwritten As Boolean
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Must be set before the form loads, because Load passes it to the tree control before the
    ''' libraries are loaded.
    ''' </summary>
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public ReadOnly Property SelectedLibraryNode() As CodeLibraryNode
        Get
            Return m_SelectedLibraryNode
        End Get
    End Property

    Public Property NodeName() As String
        Get
            Return m_NodeName
        End Get
        Set(ByVal value As String)
            m_NodeName = value
        End Set
    End Property

    Public ReadOnly Property KeepIndexes() As Boolean
        Get
            Return Me.chkKeepNumbers.Checked
        End Get
    End Property
    Public ReadOnly Property FileHasBeenOverwritten() As Boolean
        Get
            Return m_FileHasBeenOverwritten
        End Get
    End Property

    Private Sub CodeLibraryNodeSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' The tree is configured before LoadCodeLibraries so that it loads with these settings in
        ' place.
        Me.clmMain.Application = m_Application
        Me.clmMain.WatchFileForChange = False
        Me.clmMain.MultiSelect = False
        Me.clmMain.LoadCodeLibraries()

        ' Sizing the tree to its maximum height and to the editor's width makes it drop down like
        ' a list under the editor.
        Me.clmMain.Height = Me.clmMain.MaximumHeight
        Me.clmMain.Width = Me.uceLibraryFolder.Width

        Me.txtName.Text = m_NodeName

        'Creates the UltraDropDownButon to drop down the code library manager
        Me.BuildUltraDropDownButton()

        'Call client code customization (TT13365)
        CustomizablePropertyManager.InvokeMethod("Window", Me.clmMain)
    End Sub

    Private Sub clmMain_SelectedNodeChanged(ByVal sender As Object, ByVal e As Model.CodeLibrary.CodeLibraryNodeEventArgs) Handles clmMain.SelectedNodeChanged
        If TypeOf e.Node Is Model.CodeLibrary.CodeLibrary Then
            Me.uceLibraryFolder.Appearance.Image = GplApplication.GetApplicationImage("CodeLibrary")
        Else
            Me.uceLibraryFolder.Appearance.Image = GplApplication.GetApplicationImage("Folder")
        End If
        ' The node name is shown through NullText, because the editor's own value is never set.
        Me.uceLibraryFolder.NullText = e.Node.Name
        ' Closes the hosted tree once a node has been picked.
        Me.uceLibraryFolder.CloseEditorButtonDropDowns()

        m_SelectedLibraryNode = e.Node
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If m_SelectedLibraryNode Is Nothing Then
            Me.epMain.SetError(txtName, "A folder must be selected.")
            Exit Sub
        End If

        Dim libraryNodes As CodeLibraryNodeCollection = m_SelectedLibraryNode.Nodes
        ' Trimming makes "  Main " match a child named "Main".
        Dim nodeName As String = txtName.Text.Trim

        ' The duplicate check runs before the empty-name check, and it only looks at the selected
        ' node's direct children.
        If libraryNodes.Contains(nodeName) Then
            ' The default button is No, so pressing Enter keeps the existing item and returns
            ' focus to the name box.
            If MessageBox.Show( _
                String.Format(My.Resources.UI_Strings.CodeLibraryManager_treeView_AfterLabelEdit_NameAlreadyUsed_Replace, _
                    nodeName, System.Environment.NewLine), _
                ApplicationInformation.ApplicationName, _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                m_FileHasBeenOverwritten = True
            Else
                Me.txtName.Focus()
                Me.txtName.SelectAll()
                Exit Sub
            End If
        End If

        If String.IsNullOrEmpty(nodeName) Then
            Me.epMain.SetError(txtName, "The name cannot be empty.")
            Exit Sub
        End If

        ' Clears any error left by an earlier failed attempt before the dialog closes.
        Me.epMain.SetError(txtName, String.Empty)

        m_NodeName = nodeName
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub uceLibraryFolder_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uceLibraryFolder.KeyDown
        ' Alt+Down opens the hosted tree, the usual keyboard gesture for a drop-down.
        If e.KeyCode = Keys.Down AndAlso e.Alt Then
            m_UnitDropDownButton.DropDown()
        End If
    End Sub

    Private Sub uceLibraryFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uceLibraryFolder.MouseDown
        ' A click on the editor toggles the tree open or closed.
        If m_UnitDropDownButton.IsDroppedDown Then
            uceLibraryFolder.CloseEditorButtonDropDowns()
        Else
            m_UnitDropDownButton.DropDown()
        End If
    End Sub

    Private Sub uceLibraryFolder_BeforeDropDown(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles uceLibraryFolder.BeforeDropDown
        ' Every drop-down request through this event is cancelled, so the tree opens only through
        ' the explicit DropDown calls.
        e.Cancel = True
    End Sub

    Private Sub lnkNewFolder_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNewFolder.LinkClicked
        Dim folderName As String = String.Empty
        ' The new folder goes under the tree's current selection; if nothing is selected, or the
        ' input dialog is cancelled, nothing is created.
        Dim folderNode As CodeLibraryNode = Me.clmMain.SelectedLibraryNode

        If folderNode IsNot Nothing Then
            If InputDialog.GetData("New Folder", String.Format("Enter the name of the new folder to create in '{0}':", folderNode.Name), folderName, "New Folder") Then
                Me.clmMain.AddFolder(folderName, folderNode, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the UltraDropDownButton to show the Code Library Manager Control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BuildUltraDropDownButton()
        ' The button is disabled and invisible, so it only hosts clmMain as its drop-down content
        ' and is opened from code.
        m_UnitDropDownButton = New DropDownEditorButton()
        m_UnitDropDownButton.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.ResizeGripAndAllEdges
        m_UnitDropDownButton.Control = clmMain
        m_UnitDropDownButton.Enabled = False
        m_UnitDropDownButton.Visible = False
        Me.uceLibraryFolder.ButtonsRight.Add(m_UnitDropDownButton)
    End Sub

End Class
End Namespace
