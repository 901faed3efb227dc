' Keeps a working copy of the schemes in m_Schemes, a list of name and node-list pairs kept
' parallel to the ListBox items by index. Setting SynchronizationSchemeManager loads that copy and
' points the node selector at the document's layout tree. Changing the list selection first stores
' the nodes checked for the scheme being left, then shows the new one. OK stores once more, clears
' the container and rebuilds every scheme from the copy, while Cancel leaves the container
' untouched.
Imports Braretix.Gpl.Layout.[Default].Documents.LayoutTree
Imports Braretix.Gpl.Layout.[Default].Documents.Synchronization
Imports Braretix.Gpl.UI

Namespace Views.Forms
    ''' <summary>
    ''' Edits the layout's synchronization schemes: each scheme is a name and the layout nodes it
    ''' downloads. The edits go to the scheme container only when the dialog is closed with OK.
    ''' </summary>
    Public Class DefaultLayoutSynchronizationSchemesForm
        Inherits Form

        Private m_SynchronizationSchemeManager As DefaultLayoutSynchronizationSchemeManager
        Private m_Schemes As New List(Of KeyValuePair(Of String, List(Of IDefaultLayoutTreeNode)))

        Private WithEvents lstSchemes As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Private WithEvents txtName As New TextBox With {.Dock = DockStyle.Bottom}
        Private WithEvents btnAdd As New Button With {.Text = "Add", .Dock = DockStyle.Bottom}
        Private WithEvents btnRemove As New Button With {.Text = "Remove", .Dock = DockStyle.Bottom}
        Private WithEvents btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom}
        Private btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom}
        ''' <summary>
        ''' Index of the scheme whose nodes the selector currently shows, or -1 for none;
        ''' KeepSelectedNodes writes back to this entry, so it must be reset whenever that entry
        ''' goes away.
        ''' </summary>
        Private m_CurrentIndex As Integer = -1
        Private m_NodeSelector As New DefaultLayoutTreeNodeMultiSelector With {.Dock = DockStyle.Fill}

        Public Property Application As GplApplication

        Public Property SynchronizationSchemeManager As DefaultLayoutSynchronizationSchemeManager
            Get
                Return m_SynchronizationSchemeManager
            End Get
            Set(value As DefaultLayoutSynchronizationSchemeManager)
                m_SynchronizationSchemeManager = value
                LoadSchemes()
            End Set
        End Property

        Public Sub New()
            Me.Text = "Synchronization Schemes"
            Me.Size = New Size(640, 480)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.AcceptButton = btnOk
            Me.CancelButton = btnCancel

            Dim split As New SplitContainer With {.Dock = DockStyle.Fill}
            split.Panel1.Controls.AddRange(New Control() {lstSchemes, txtName, btnRemove, btnAdd})
            split.Panel2.Controls.Add(m_NodeSelector)
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 36}
            btnCancel.Location = New Point(Me.ClientSize.Width - 90, 6)
            btnOk.Location = New Point(Me.ClientSize.Width - 180, 6)
            buttons.Controls.AddRange(New Control() {btnOk, btnCancel})
            Me.Controls.Add(split)
            Me.Controls.Add(buttons)
        End Sub

        Private Sub LoadSchemes()
            m_Schemes.Clear()
            m_CurrentIndex = -1
            lstSchemes.Items.Clear()
            If m_SynchronizationSchemeManager Is Nothing Then Return

            m_NodeSelector.LayoutTree = m_SynchronizationSchemeManager.Document.LayoutTree
            For Each scheme As DefaultLayoutSynchronizationScheme In m_SynchronizationSchemeManager.SchemeContainer.Schemes.Value
                ' References to nodes that no longer exist are dropped.
                Dim nodes = scheme.NodeReferences.Value.Select(Function(r) m_SynchronizationSchemeManager.GetLayoutNodeFromReference(r)).Where(Function(n) n IsNot Nothing).ToList()
                m_Schemes.Add(New KeyValuePair(Of String, List(Of IDefaultLayoutTreeNode))(scheme.Name.Value, nodes))
                lstSchemes.Items.Add(scheme.Name.Value)
            Next
            ' Selecting the first item raises SelectedIndexChanged, which fills the name box and
            ' the node selector.
            If lstSchemes.Items.Count <> 0 Then lstSchemes.SelectedIndex = 0
        End Sub

        Private Sub OnSchemeSelected(sender As Object, e As EventArgs) Handles lstSchemes.SelectedIndexChanged
            ' Must run before m_CurrentIndex changes, so the checked nodes are stored on the
            ' scheme being left, not the one being entered.
            KeepSelectedNodes()
            m_CurrentIndex = lstSchemes.SelectedIndex
            m_NodeSelector.BeginSelectionUpdates()
            ' Clearing and refilling run between Begin and End calls, with End in Finally so an
            ' exception cannot leave updates begun.
            Try
                m_NodeSelector.SelectedNodes.Clear()
                If m_CurrentIndex >= 0 Then
                    txtName.Text = m_Schemes(m_CurrentIndex).Key
                    m_NodeSelector.SelectedNodes.AddRange(m_Schemes(m_CurrentIndex).Value)
                End If
            Finally
                m_NodeSelector.EndSelectionUpdates()
            End Try
        End Sub

        ' Keeps the nodes checked in the tree as the nodes of the scheme shown until now.
        Private Sub KeepSelectedNodes()
            If m_CurrentIndex < 0 OrElse m_CurrentIndex >= m_Schemes.Count Then Return
            ' KeyValuePair is immutable, so the entry is replaced by a new pair; ToList takes a
            ' snapshot so later changes in the selector do not alter the stored list.
            m_Schemes(m_CurrentIndex) = New KeyValuePair(Of String, List(Of IDefaultLayoutTreeNode))(m_Schemes(m_CurrentIndex).Key, m_NodeSelector.SelectedNodes.ToList())
        End Sub

        Private Sub OnNameChanged(sender As Object, e As EventArgs) Handles txtName.Leave
            ' Runs on Leave rather than on each keystroke; a blank name is ignored and the old one
            ' kept, while duplicate names are accepted.
            If lstSchemes.SelectedIndex < 0 OrElse String.IsNullOrWhiteSpace(txtName.Text) Then Return
            Dim index As Integer = lstSchemes.SelectedIndex
            m_Schemes(index) = New KeyValuePair(Of String, List(Of IDefaultLayoutTreeNode))(txtName.Text, m_Schemes(index).Value)
            lstSchemes.Items(index) = txtName.Text
        End Sub

        Private Sub OnAdd(sender As Object, e As EventArgs) Handles btnAdd.Click
            ' Numbering follows the list size: with two schemes, removing "Scheme 1" and adding
            ' yields a second "Scheme 2".
            Dim name As String = $"Scheme {m_Schemes.Count + 1}"
            m_Schemes.Add(New KeyValuePair(Of String, List(Of IDefaultLayoutTreeNode))(name, New List(Of IDefaultLayoutTreeNode)))
            ' Items.Add returns the new index; selecting it stores the previous scheme's nodes and
            ' shows the new, empty one.
            lstSchemes.SelectedIndex = lstSchemes.Items.Add(name)
        End Sub

        Private Sub OnRemove(sender As Object, e As EventArgs) Handles btnRemove.Click
            Dim index As Integer = lstSchemes.SelectedIndex
            If index < 0 Then Return
            ' Reset before removing, since removing the selected item can change the selection and
            ' KeepSelectedNodes must not write the removed scheme's nodes onto whichever entry
            ' then sits at that index.
            m_CurrentIndex = -1
            m_Schemes.RemoveAt(index)
            lstSchemes.Items.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Writes the edited schemes back into the container.
        ''' </summary>
        Private Sub OnOk(sender As Object, e As EventArgs) Handles btnOk.Click
            KeepSelectedNodes()
            Dim schemes = m_SynchronizationSchemeManager.SchemeContainer.Schemes.Value
            ' The container is rebuilt from scratch: old scheme objects are dropped and new ones
            ' created from the working copy, in list order.
            schemes.Clear()
            For Each pair In m_Schemes
                Dim scheme As New DefaultLayoutSynchronizationScheme(pair.Key)
                ' The manager turns nodes back into references, the reverse of the lookup used
                ' when loading.
                scheme.NodeReferences.Value.AddRange(m_SynchronizationSchemeManager.GetLayoutNodeReferences(pair.Value))
                schemes.Add(scheme)
            Next
        End Sub

    End Class
End Namespace
