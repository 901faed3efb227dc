Imports Infragistics.Win.UltraWinTree
Imports Braretix.Win.Controls
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
''' <summary>
''' This form is designed to provide a framework for all selection interface.
''' Most of them are already coded in the class and methods are overridable to
''' let the developer accomodate the behavior to his particular ons.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class GenericSelectionForm
    Inherits System.Windows.Forms.Form
#Region " Member variables "

    Private m_MultiSelect As Boolean
    Private ReadOnly m_ColumnDefinitions As New ObjectSelectionColumnDefinitionCollection
    Private ReadOnly m_SelectedObjects As New List(Of Object)
    Private m_SelectionCallback As Action(Of List(Of Object))
    Private m_SelectionPredicate As Func(Of Object, Boolean)
    Private ReadOnly m_ObjectNodes As New Dictionary(Of Object, UltraTreeNode)
    Private m_InitialFilter As String

    Private ReadOnly m_Actions As New Dictionary(Of String, Action)
    Private m_DisableOKButton As Boolean = False
    Private ReadOnly m_EditableColumnKeys As New List(Of String)
    Private m_IsFirstLoad As Boolean = True

#End Region

#Region " Properties "

    ''' <summary>
    ''' Liste des objets selectionnables
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected MustOverride ReadOnly Property SelectableObjects() As IList(Of Object)

    Protected Property InitializeFocusOn As Boolean = True

    ''' <summary>
    ''' Permet de selectionner plusieurs objets
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MultipleSelect As Boolean
        Get
            Return Me.m_MultiSelect
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiSelect = value
        End Set
    End Property

    Public ReadOnly Property ColumnDefinitions() As ObjectSelectionColumnDefinitionCollection
        Get
            Return m_ColumnDefinitions
        End Get
    End Property

    Public ReadOnly Property SelectedObjects() As List(Of Object)
        Get
            Return Me.m_SelectedObjects
        End Get
    End Property

    Public Property SelectionCallback() As Action(Of List(Of Object))
        Get
            Return Me.m_SelectionCallback
        End Get
        Set(ByVal value As Action(Of List(Of Object)))
            Me.m_SelectionCallback = value
        End Set
    End Property

    Public Property SelectionPredicate() As Func(Of Object, Boolean)
        Get
            Return Me.m_SelectionPredicate
        End Get
        Set(ByVal value As Func(Of Object, Boolean))
            Me.m_SelectionPredicate = value
        End Set
    End Property

    Public Property InitialFilter() As String
        Get
            Return Me.m_InitialFilter
        End Get
        Set(ByVal value As String)
            Me.m_InitialFilter = value
        End Set
    End Property

    Protected ReadOnly Property ButtonOk() As System.Windows.Forms.Button
        Get
            Return Me.btnOk
        End Get
    End Property

    Protected ReadOnly Property ButtonCancel() As System.Windows.Forms.Button
        Get
            Return Me.btnCancel
        End Get
    End Property

    Protected ReadOnly Property ButtonAdd() As System.Windows.Forms.Button
        Get
            Return Me.btnAdd
        End Get
    End Property

    Protected ReadOnly Property BottomPanel() As Panel
        Get
            Return Me.pnlBottom
        End Get
    End Property

    Protected ReadOnly Property LabelSelectionCount() As System.Windows.Forms.Label
        Get
            Return Me.lbSelectionCount
        End Get
    End Property

    Protected ReadOnly Property FilterText() As UltraTextEditor
        Get
            Return Me.txtFilter
        End Get
    End Property

    Public ReadOnly Property Toolbars() As UltraToolbarsManager
        Get
            Return Me.utmMain
        End Get
    End Property

    Protected ReadOnly Property Actions() As Dictionary(Of String, Action)
        Get
            Return m_Actions
        End Get
    End Property

    Public Property DisableOKButton() As Boolean
        Get
            Return m_DisableOKButton
        End Get
        Set(ByVal value As Boolean)
            m_DisableOKButton = value
        End Set
    End Property

    Protected ReadOnly Property TreeViewControl() As UltraTree
        Get
            Return Me.treeView
        End Get
    End Property

    Protected ReadOnly Property IsFirstLoad() As Boolean
        Get
            Return m_IsFirstLoad
        End Get
    End Property

#End Region

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    End Sub

    Protected Overridable Sub Form_OnLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' One-time setup only. FillTreeView, the restored selection and the initial filter below
        ' run on every Load.
        If Me.IsFirstLoad Then
            'Design time should not define a search bar.
            Me.UltraPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
            Me.UltraPanel1.Appearance.BorderColor = SystemColors.ActiveBorder
            AllowDrop = True

            'Initialize the tree view
            Me.treeView.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.MultiColumn
            Me.treeView.ColumnSettings.AutoGenerateColumnSets = False
            Me.treeView.HideSelection = False
            Me.treeView.Override.SelectionType = If(MultipleSelect, Infragistics.Win.UltraWinTree.SelectType.Extended, Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag)
            Me.treeView.SelectionBehavior = If(MultipleSelect, Infragistics.Win.UltraWinTree.SelectionBehavior.AppendSelection, Infragistics.Win.UltraWinTree.SelectionBehavior.ReplaceSelection)
            Me.InitializeColumns()
            AddHandler Me.treeView.CellValueChanged, AddressOf Me.OnCellValueChanged

            'Allo les customizations dans child form (couleur, visibility, ...)
            CustomizablePropertyManager.InvokeMethod("Window", Me)
        End If

        'Populate the tree view with all data
        Me.FillTreeView()

        'Set objects selection previously set
        If Me.SelectedObjects.Count <> 0 Then
            ' Objects no longer in SelectableObjects, or rejected by the predicate, have no node
            ' and are silently dropped from the restored selection.
            Me.SetTreeSelectedObjects(Me.SelectedObjects)
        End If

        'Set Filterinh text previously set
        If Not String.IsNullOrEmpty(Me.InitialFilter) Then
            ' Setting Text raises ValueChanged and filters the nodes just filled above.
            ' Form_OnClosed clears the filter, so InitialFilter is reapplied on each opening.
            Me.txtFilter.Text = Me.InitialFilter
        End If

        ' Deferred with BeginInvoke so it runs after Load has returned. SelectionCallback and
        ' DisableOKButton are read at that later moment, and focusing the filter here happens once
        ' the form is on screen.
        Me.BeginInvoke(DirectCast(Sub()
                                      If (Me.SelectionCallback IsNot Nothing OrElse Me.DisableOKButton) Then
                                          Me.btnAdd.Visible = (Me.SelectionCallback IsNot Nothing)
                                          ' With a callback, or DisableOKButton, the form works as
                                          ' a picker that only closes through Close. Add is shown
                                          ' only when there is a callback to receive the
                                          ' selection.
                                          Me.ButtonOk.Visible = False

                                          Me.ButtonCancel.Text = "Close"

                                          If Me.SelectionCallback IsNot Nothing Then
                                              Me.AcceptButton = Me.btnAdd
                                          End If
                                      Else
                                          Me.AcceptButton = Me.ButtonOk
                                          Me.btnAdd.Visible = False
                                          Me.ButtonOk.Visible = True

                                          Me.ButtonCancel.Text = "Cancel"

                                          ' OK mode hides Add, so the count label moves to Add's
                                          ' X, from 82 to 11 with the designer layout.
                                          Me.lbSelectionCount.Location = New System.Drawing.Point(Me.btnAdd.Location.X, Me.lbSelectionCount.Location.Y)
                                      End If

                                      If Me.InitializeFocusOn Then
                                          Me.FilterText.Focus()
                                      End If
                                  End Sub, Action))
    End Sub

    Protected Overridable Sub Form_OnClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Protected Overridable Sub Form_OnClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'We clear any filter to prepare for a new opening
        Me.FilterText.Clear()
        ' After the first close, a later Load on this same instance skips the column set, the
        ' selection mode and the CellValueChanged handler. Changing MultipleSelect or
        ' ColumnDefinitions after the first show has no effect. Registering the handler again
        ' would call OnCellValueChanged twice per change.
        m_IsFirstLoad = False
    End Sub

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        'On va valider les données
        If Not IsDataValid() Then
            Return
        End If

        'On va lire la selection de l'utilisateur
        Me.ApplyTreeSelection()

        'On va faire disparaitre la fenetre
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OnCancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        'On va faire disparaitre la fenetre
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnAddClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        'On va appliquer la selection de l'utilisateur
        Me.ApplyTreeSelection()
    End Sub

    Private Sub OnFilterClearClick(ByVal sender As Object, ByVal e As EditorButtonEventArgs) Handles txtFilter.EditorButtonClick
        'On vide le filtre
        Me.FilterText.Clear()
        Me.FilterText.Focus()
    End Sub

    Private Sub OnFilterKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtFilter.KeyDown
        'Si situation de la fleche du bas, on va mettre le focus sur le root de la structure.
        If e.KeyCode = Keys.Down Then
            treeView.Focus()
            If treeView.Nodes.Count > 0 Then
                treeView.Nodes(0).Selected = True
            End If
            ' The editor does not also handle the arrow. The first root node is selected, and with
            ' it focus leaves the filter.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub treeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeView.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                e.SuppressKeyPress = True
                ' Enter mirrors the buttons: with a callback it adds and the window stays open,
                ' otherwise it goes through OK and its validation.
                If Me.SelectionCallback IsNot Nothing Then
                    Me.ApplyTreeSelection()
                Else
                    'On va faire impppresser sur le bouton OK
                    Me.btnOk.PerformClick()
                End If

            Case Keys.Down, Keys.Up
                'On va sauver les changement en cours si TreeView en mode edition
                Try
                    Dim laActiveCell As UltraTreeNodeCell = Me.treeView.ActiveCell
                    If laActiveCell IsNot Nothing AndAlso laActiveCell.IsInEditMode Then
                        ' EndEdit(False) commits the edit instead of cancelling it. DoEvents lets
                        ' the commit's events run before the arrow moves to another node.
                        laActiveCell.EndEdit(False)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Catch ex As Exception
                End Try
            Case Keys.A
                If (e.Modifiers And Keys.Control) = Keys.Control Then
                    ' Only visible root-level nodes are added, so rows hidden by the filter are
                    ' not selected.
                    treeView.SelectedNodes.AddRange(treeView.Nodes.OfType(Of UltraTreeNode).Where(Function(n) n.Visible).ToArray(), True)
                End If
        End Select
    End Sub

    Protected Overridable Sub treeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeView.DoubleClick
        ' Only a left double-click, or one without mouse data, that landed on a node confirms.
        ' Clicks on headers or empty space are ignored.
        If Not TypeOf (e) Is MouseEventArgs OrElse CType(e, MouseEventArgs).Button = System.Windows.Forms.MouseButtons.Left Then
            Dim elem = CType(sender, UltraTree).UIElement.LastElementEntered
            If elem IsNot Nothing AndAlso TypeOf elem.GetContext(GetType(UltraTreeNode)) Is UltraTreeNode Then
                If Me.SelectionCallback IsNot Nothing Then
                    Me.ApplyTreeSelection()
                Else
                    'On va faire impppresser sur le bouton OK
                    Me.btnOk.PerformClick()
                End If
            End If
        End If
    End Sub

    Protected Overridable Sub treeView_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeView.AfterSelect
        If MultipleSelect Then
            ' The count label is updated only in multi-select mode and otherwise keeps its text.
            If Me.treeView.SelectedNodes.Count = 0 Then
                lbSelectionCount.Text = String.Empty
            ElseIf Me.treeView.SelectedNodes.Count = 1 Then
                lbSelectionCount.Text = "1 item selected"
            Else
                lbSelectionCount.Text = String.Format("{0} items selected", Me.treeView.SelectedNodes.Count)
            End If
        End If
    End Sub

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles utmMain.ToolClick
        'On va executer l'action associee a l'outil dans le dico
        If Me.Actions.ContainsKey(e.Tool.Key) Then
            ' Tools with no entry in Actions do nothing when clicked.
            Me.Actions(e.Tool.Key).Invoke()
        End If
    End Sub

    Protected Sub ClearTreeView()
        Dim treeViewNodeEnum As NodeEnumerator = Me.treeView.Nodes.GetEnumerator()
        While treeViewNodeEnum.MoveNext()
            Dim level1Node As UltraTreeNode = treeViewNodeEnum.Current
            ' Each root node is reported while it is still in the tree. RemoveObjectNode reports
            ' it after detaching it, and child nodes are not reported at all.
            Me.OnTreeNodeRemoved(level1Node)
        End While

        Me.m_ObjectNodes.Clear()
        Me.treeView.Nodes.Clear()
    End Sub

    Protected Sub FillTreeView()
        Me.ClearTreeView()

        'On va inserer les elements sans les headers
        If Me.SelectableObjects IsNot Nothing Then
            For Each objx In Me.SelectableObjects
                If Me.IsObjectSelectable(objx) Then
                    Me.InsertObjectNode(objx)
                End If
            Next
        End If
    End Sub

    Protected Function GetObjectNode(ByVal obj As Object) As UltraTreeNode
        Dim node As UltraTreeNode = Nothing
        If Me.m_ObjectNodes.TryGetValue(obj, node) Then
            Return node
        End If

        Return Nothing
    End Function

    Protected Function InsertObjectNode(ByVal obj As Object) As UltraTreeNode
        Dim objectNode = Me.GetObjectNode(obj)
        If objectNode IsNot Nothing Then
            Return objectNode
        End If

        objectNode = New UltraTreeNode()
        objectNode.Tag = obj
        ' Objects are keyed by their own Equals and GetHashCode. Equal objects in
        ' SelectableObjects share one node, because InsertObjectNode returns the node that already
        ' exists.
        Me.m_ObjectNodes.Add(obj, objectNode)
        Me.treeView.Nodes.Add(objectNode)
        Me.FillObjectNodeCells(obj, objectNode)

        Me.OnTreeNodeAdded(objectNode)

        Return objectNode
    End Function

    Protected Overridable Sub OnTreeNodeAdded(ByVal node As UltraTreeNode)

    End Sub

    Protected Sub RemoveObjectNode(ByVal obj As Object)
        Dim objectNode = Me.GetObjectNode(obj)
        If objectNode IsNot Nothing Then
            Me.treeView.Nodes.Remove(objectNode)
            Me.m_ObjectNodes.Remove(obj)

            ' The node is already out of the tree and the map when overrides see it.
            Me.OnTreeNodeRemoved(objectNode)
        End If
    End Sub

    Protected Overridable Sub OnTreeNodeRemoved(ByVal node As UltraTreeNode)

    End Sub

    Private Sub FillObjectNodeCells(ByVal obj As Object, ByVal objectNode As UltraTreeNode)
        'On va aller chercher les valeurs
        For Each columnDef In Me.ColumnDefinitions
            Dim value As Object = Nothing
            ' Columns with no binding info for this object's type are skipped and their cell stays
            ' empty.
            If Me.TryGetObjectValueForCell(obj, columnDef, value) Then
                'Ajouter le filtre maintenant
                Dim cell = objectNode.Cells(columnDef.Key)
                Me.SetCellValue(cell, value)
            End If
        Next
    End Sub

    Protected Function TryGetObjectValueForCell(ByVal obj As Object, ByVal key As String, ByRef value As Object) As Boolean
        'On va recuperer le bon element dans la liste
        Dim columnDefinition = Me.ColumnDefinitions.FirstOrDefault(Function(cd) (cd.Key = key))
        If columnDefinition Is Nothing Then
            Return False
        End If

        Return TryGetObjectValueForCell(obj, columnDefinition, value)
    End Function
    Private Function TryGetObjectValueForCell(ByVal obj As Object, ByVal columnDefinition As ObjectSelectionColumnDefinition, ByRef value As Object) As Boolean
        'On va recuperer le bit binding info lie au type de cet object
        Dim objectBindingInfo = columnDefinition.BindingInfos.GetObjectBindingInfo(obj)
        If objectBindingInfo Is Nothing Then
            Return False
        End If

        'On va aller chercher le value
        value = objectBindingInfo.GetObjectValue(obj)
        Return True
    End Function

    Protected Overridable Sub SetCellValue(ByVal cell As UltraTreeNodeCell, ByVal value As Object)
        ' A Nothing value leaves the cell as it was, so RefreshObjectNodeCells keeps a stale value
        ' instead of blanking the cell.
        If value Is Nothing Then Return
        cell.Value = value
    End Sub

    Public Sub SetCellActionOption(ByVal value As CellClickAction)
        Me.treeView.Override.CellClickAction = value
    End Sub

    Protected Sub RefreshObjectNodeCells(ByVal obj As Object)
        Dim objectNode = Me.GetObjectNode(obj)
        If objectNode IsNot Nothing Then
            Me.FillObjectNodeCells(obj, objectNode)
        End If
    End Sub

    Protected Function IsObjectSelectable(ByVal obj As Object) As Boolean
        ' With no predicate everything is selectable. It is checked only in FillTreeView, not by
        ' InsertObjectNode.
        If Me.SelectionPredicate IsNot Nothing AndAlso Not Me.SelectionPredicate.Invoke(obj) Then
            Return False
        End If

        Return True
    End Function

    Private Sub InitializeColumns()
        Dim columnSet As New UltraTreeColumnSet()
        columnSet.Key = "treeViewColumnSet"
        columnSet.AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
        'Creations des colonnes de base, ne pas oublier la premiere qui est hidden
        Me.InternalInitializeColumns()

        'On va generer les colonnes des niveaux a partir des bind specifies
        If Me.ColumnDefinitions.Count <> 0 Then
            For Each columnDefinition In Me.ColumnDefinitions
                Dim column As New UltraTreeNodeColumn()
                column.Key = columnDefinition.Key
                column.Text = columnDefinition.Text
                column.SortComparer = columnDefinition.SortComparer
                columnSet.Columns.Add(column)

                'We set the PreferredLabelSize after we add the column because
                'this property is not defined otherwise
                column.LayoutInfo.PreferredLabelSize = New Size(columnDefinition.PreferedWidth, columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            Next
        Else
            ' Without column definitions one placeholder column is shown, no cells are filled and
            ' the filter can match nothing.
            Dim generalColumn As New Infragistics.Win.UltraWinTree.UltraTreeNodeColumn
            generalColumn.Key = "noInfo"
            generalColumn.Text = "No information"
            columnSet.Columns.Add(generalColumn)
        End If
        Me.treeView.ColumnSettings.RootColumnSet = columnSet
        ' Nodes are inserted flat at root level, so the first column gets no expander.
        columnSet.Columns(0).CanShowExpansionIndicator = Infragistics.Win.DefaultableBoolean.[False]
    End Sub

    Protected Overridable Sub InternalInitializeColumns()

    End Sub

    Protected Overridable Sub OnCellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)

    End Sub

    Protected Function GetColumn(ByVal key As String) As UltraTreeNodeColumn
        Dim columnEnumerator = Me.treeView.ColumnSettings.RootColumnSet.Columns.GetEnumerator()
        Dim column As UltraTreeNodeColumn
        While columnEnumerator.MoveNext()
            column = columnEnumerator.Current
            If column.Key = key Then
                Return column
            End If
        End While

        Return Nothing
    End Function

    Protected Sub ResetTreeViewSort()
        Dim columnEnumerator = Me.treeView.ColumnSettings.RootColumnSet.Columns.GetEnumerator()
        While columnEnumerator.MoveNext()
            Dim column = columnEnumerator.Current
            column.SortType = SortType.None
        End While
    End Sub

    Public Function GetTreeSelectedObjects() As IEnumerable(Of Object)
        Return Me.GetTreeSelectedObjects(True)
    End Function

    Public Function GetTreeSelectedObjects(ByVal includeHiddenObjects As Boolean) As IEnumerable(Of Object)
        'On assume que la selection a ete preparee en premier pas le biais d'un filtre ou pas
        'On va retourner les nodes qui sont visibles
        'contenant un niveau 3
        Dim selectedLevel3 As New List(Of Object)()
        Dim treeViewNodeEnum As NodeEnumerator = Me.treeView.SelectedNodes.GetEnumerator()
        While treeViewNodeEnum.MoveNext()
            Dim level3Node = treeViewNodeEnum.Current
            If includeHiddenObjects OrElse level3Node.Visible Then
                ' Tag holds the object passed to InsertObjectNode, not the node.
                selectedLevel3.Add(level3Node.Tag)
            End If
        End While

        Return selectedLevel3
    End Function

    Public Sub SetTreeSelectedObjects(ByVal objects As IEnumerable(Of Object))
        LayoutLogic.SuspendLayout(Me.treeView)
        Me.treeView.BeginUpdate()
        'First, on va mettre tous les nodes dans la structure afin d'etre sur
        Dim nodes As New List(Of UltraTreeNode)
        For Each objx In objects
            Dim node = Me.GetObjectNode(objx)
            If node IsNot Nothing Then nodes.Add(node)
        Next

        'On va supprimer toute selection avant de refaire la selection
        Me.treeView.SelectedNodes.Clear()
        ' Nodes are selected in the order of the given objects, and the first one found becomes
        ' the active node.
        For Each node As UltraTreeNode In nodes
            'On met le node en selection
            node.Selected = True
            node.BringIntoView()
        Next
        Me.treeView.EndUpdate()

        'On va mettre le focus sur le premier element de la selection
        If nodes.Count > 0 Then
            Me.treeView.ActiveNode = nodes(0)
            nodes(0).BringIntoView()
        End If
        LayoutLogic.ResumeLayout(Me.treeView)
    End Sub

    Protected Overridable Sub ApplyTreeSelection()
        'On va construire la liste des selected pour etre certain de pouvoir les re-selectionner
        'plus tard
        Me.SelectedObjects.Clear()
        ' The overload without arguments includes nodes hidden by the filter, so a selection made
        ' before narrowing the filter is still applied.
        Me.SelectedObjects.AddRange(Me.GetTreeSelectedObjects())

        'On va supprimer la selection
        Me.treeView.SelectedNodes.Clear()

        'On va appeler callback si assign (delayed et la window reste ouverte
        'afin de pouvoir enchainer les selections.
        If Me.SelectionCallback IsNot Nothing Then
            Me.SelectionCallback.Invoke(Me.m_SelectedObjects)
        End If

        'On va remettre le focus dans le text du filtre afin
        'de pouvoir enchainer les filtres au besoin
        Me.FilterText.Focus()
    End Sub

    Private Sub txtFilter_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFilter.ValueChanged
        ' The caret position is saved so typing continues at the same place after filtering and
        ' refocusing.
        Dim selectionStart = Me.txtFilter.SelectionStart
        'On va appliquer un filtre sur les elements
        Me.ApplyFilter()

        Me.txtFilter.Focus()
        Me.txtFilter.SelectionStart = selectionStart
        'On va montrer ou pas le X
        Me.txtFilter.ButtonsRight(0).Visible = Not String.IsNullOrEmpty(Me.txtFilter.Text)
    End Sub

    Protected Overridable Sub ApplyFilter()
        LayoutLogic.SuspendLayout(Me)
        Me.treeView.BeginUpdate()
        Try
            'On va parcourir la structure et set le visible en consequence
            Me.FilterObjects(txtFilter.Text, Me.treeView.Nodes)
        Finally
            Me.treeView.EndUpdate()
            ' The active node follows the first selected node even when the filter has hidden it.
            If Me.treeView.SelectedNodes.Count > 0 Then
                Me.treeView.ActiveNode = Me.treeView.SelectedNodes(0)
            End If
            LayoutLogic.ResumeLayout(Me)
        End Try
    End Sub

    Private Sub FilterObjects(ByVal filter As String, ByVal currentNodeCollection As TreeNodesCollection)
        'On va parcourir tous les nodes actuels
        Dim nodeEnumerator = currentNodeCollection.GetEnumerator()
        Dim node As UltraTreeNode
        While nodeEnumerator.MoveNext()
            node = nodeEnumerator.Current

            'On applique visibility que s'il n'y a pas un cas special ou l'utilisaeur override
            If node.HasNodes Then
                'On va appliquer la meme chose sur les level2
                FilterObjects(filter, node.Nodes)
                ' A node with children is shown only if one of its children survived the filter.
                ' It is expanded only while a filter is typed, so clearing the filter collapses
                ' it.
                node.Visible = node.HasVisibleNodes
                node.Expanded = node.Visible AndAlso Not String.IsNullOrEmpty(filter)
            Else
                Dim isVisible As Boolean = False
                Try
                    'Check for filtering conditions
                    For Each columnDefinition In Me.ColumnDefinitions
                        'On va chercher la bonne cell et voir si la value like du filter en lowercase
                        If TextTools.IsTextLike(node.Cells(columnDefinition.Key).Text.ToLower(), ("*" + filter + "*").ToLower()) Then
                            isVisible = True
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                End Try

                ' If reading a cell throws, the node is hidden rather than the error surfacing.
                node.Visible = isVisible
            End If
        End While
    End Sub

    Protected Overridable Function IsDataValid() As Boolean
        'On va verifier si un child a une erreur
        If ObjectBindingHelper.IsChildInError(Me) Then Return False

        Return True
    End Function

    Protected Overridable Sub TreeViewNodeCellExitingEditMode(ByVal sender As Object, ByVal e As BeforeCellExitEditModeEventArgs) Handles treeView.BeforeCellExitEditMode

    End Sub

    Protected Sub AddEditableColumnKeys(ByVal ParamArray keys() As String)
        Me.m_EditableColumnKeys.AddRange(keys)
    End Sub

    Protected Overridable Sub UpdateNode(ByVal node As UltraTreeNode)

    End Sub
    Private Sub treeView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles treeView.MouseUp
        Dim lNode As UltraTreeNode = Me.treeView.GetNodeFromPoint(e.Location)
        If lNode IsNot Nothing Then UpdateNode(lNode)
    End Sub
    Private Sub treeView_AfterCellActivate(sender As Object, e As EventArgs) Handles treeView.AfterCellActivate
        'if a cell get activated and it is a edition cell, we need to update
        If Me.treeView.ActiveCell IsNot Nothing AndAlso Me.m_EditableColumnKeys.Contains(Me.treeView.ActiveCell.Column.Key) Then
            ' Only columns registered through AddEditableColumnKeys trigger UpdateNode on
            ' activation. MouseUp over any node triggers it as well.
            UpdateNode(Me.treeView.ActiveNode)
        End If
    End Sub

    Protected Overridable Sub TreeView_BeforeCellEnterEditMode(sender As Object, e As BeforeCellEnterEditModeEventArgs) Handles treeView.BeforeCellEnterEditMode

    End Sub
End Class
