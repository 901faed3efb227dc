Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.UI.Documents
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win.UltraWinToolbars
Imports System.Drawing
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Shared
Imports Braretix.Shared.Runtime

Namespace Panes

    ''' <summary>
    ''' Each node's Tag holds the model object it shows: the project, a document or a shape. Lookups
    ''' compare tags by reference. Model handlers are attached as nodes are created and removed in
    ''' RemoveNode, so nodes must leave the tree through RemoveNode.
    ''' </summary>
    Public Class ProjectExplorer
        Inherits Infragistics.Win.UltraWinTree.UltraTree

#Region "Delegates"

        ''' <summary>
        ''' This delegate is used to use delegate to active again the docuement after removing
        ''' </summary>
        Private Delegate Sub DrawingDocumentEventCallback(ByVal sender As Object, ByVal e As ShapeEventArgs)

#End Region

#Region "Attributes and properties"

#Region "Project Manager"

#Region "Attributes"

        ''' <summary>
        ''' Reference to the Project Manager
        ''' </summary>
        Private WithEvents m_ProjectManager As ProjectManager

        ''' <summary>
        ''' Reference to the project shown by this view
        ''' </summary>
        Private WithEvents m_Project As Project

#End Region

#Region "Properties"

        ''' <summary>
        ''' Get or set the project manager showed by this view
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public Property ProjectManager() As ProjectManager
            Get
                Return m_ProjectManager
            End Get
            Set(ByVal value As ProjectManager)
                ' Assigning the WithEvents fields hooks DocumentAdded and DocumentRemoved on the
                ' new project and unhooks the old one.
                m_ProjectManager = value
                If m_ProjectManager Is Nothing Then
                    m_Project = Nothing
                Else
                    m_Project = m_ProjectManager.Project
                End If

                ' Every assignment rebuilds the tree, and Nothing leaves it empty.
                LoadProject()
            End Set
        End Property

#End Region

#End Region

#Region "Display"

#Region "Attributes"

        ''' <summary>
        ''' bool to know if display shape in project tree
        ''' </summary>
        Private m_DisplayShapes As Boolean = True

        ''' <summary>
        ''' The project node of the tree
        ''' </summary>
        Private m_ProjectNode As UltraTreeNode

        ''' <summary>
        ''' True while the selection is changed by code
        ''' </summary>
        Private m_ManualChange As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Get or set if shapes should be displayed in this tree. Default = True.
        ''' </summary>
        <System.ComponentModel.DefaultValue(True)> _
        <Utils.DCDescription("ProjectExplorer_DisplayShapes_DescriptionAttribute")> _
        <Utils.DCCategory("General_CategoryAttribute_CompanyName")> _
        Public Property DisplayShapes() As Boolean
            Get
                Return m_DisplayShapes
            End Get
            Set(ByVal value As Boolean)
                ' Any assignment rebuilds the whole tree, even one with the same value.
                m_DisplayShapes = value

                ' Reload the view
                LoadProject()
            End Set
        End Property

#End Region

#End Region

#Region "Declarations"

#Region "Attributes"

        ''' <summary>
        ''' Reference to the application
        ''' </summary>
        Private WithEvents m_Application As GplApplication

        ''' <summary>
        ''' Class for customizing treeview drawing
        ''' </summary>
        Private WithEvents m_DrawFilter As New TreeViewDrawFilter

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the application object attached to this control
        ''' </summary>
        ''' <remarks>Required in order to get save the control as a ribbon and set
        ''' default properties
        ''' </remarks>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property Application() As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As GplApplication)
                m_Application = value

                ' IsOnMainUI must be set before Application, because the context menu is
                ' registered only here.
                If m_IsOnMainUI Then
                    m_Application.SetContextMenu(Me, MainContextMenu.Project)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Check if this view is set on the MainForm or not
        ''' </summary>
        Private m_IsOnMainUI As Boolean = True
        ''' <summary>
        ''' When False, the view follows no model property changes, registers no context menu, does
        ''' not pass renames to the model and ignores double clicks.
        ''' </summary>
        Public Property IsOnMainUI() As Boolean
            Get
                Return m_IsOnMainUI
            End Get
            Set(ByVal Value As Boolean)
                m_IsOnMainUI = Value
            End Set
        End Property

        ''' <summary>
        ''' Display mode of the project explorer
        ''' </summary>
        Private m_DisplayMode As ProjectExplorerDisplayMode
        Public Property DisplayMode() As ProjectExplorerDisplayMode
            Get
                Return m_DisplayMode
            End Get
            Set(ByVal Value As ProjectExplorerDisplayMode)
                ' This does not reload the tree. Set it before ProjectManager so that loading uses
                ' it.
                m_DisplayMode = Value
            End Set
        End Property

#End Region

#End Region

#End Region

#Region "Constructor"

        Public Sub New()

            ' No expand in the search if the user put a letter for search this node
            Me.HideSelection = False

            ' No scroll bounds in order to display Y scroll bar
            Me.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem

            ' Allow to rename element in treeview
            Me.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.True

            ' Set the selection type to extended
            Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended

            ' Draw filter
            Me.DrawFilter = m_DrawFilter
            ' Required for DragOver and DragDrop to be raised.
            Me.AllowDrop = True

            ' ShowAll is the default mode.
            Me.m_DisplayMode = ProjectExplorerDisplayMode.ShowAll
        End Sub


#End Region

#Region "Project Manager"

        ''' <summary>
        ''' Treatment when a document is added
        ''' </summary>
        Private Sub m_Project_DocumentAdded(sender As Object, e As Model.DocumentEventArgs) Handles m_Project.DocumentAdded
            AddDocumentIntoView(e.Document)
        End Sub

        ''' <summary>
        ''' Treatment when a document is deleted
        ''' </summary>
        Private Sub m_Project_DocumentRemoved(ByVal sender As Object, ByVal e As Model.DocumentEventArgs) Handles m_Project.DocumentRemoved
            RemoveDocumentFromView(e.Document)
        End Sub

#End Region

#Region "Shapes"

        ''' <summary>
        ''' Treat the notification from the drawing document that informs about a shape added
        ''' </summary>
        ''' <param name="sender">The drawing document containing the shape.</param>
        ''' <param name="e">The event arguments.</param>
        Private Sub OnDrawingDocumentShapeAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)

            ' Check if we can access the view during the handling of an event
            If Me.InvokeRequired Then
                ' The event may be raised off the UI thread. BeginInvoke reposts the same sender
                ' and arguments to the control's thread and returns at once, so the node update
                ' happens after the raiser has moved on.
                BeginInvoke(New DrawingDocumentEventCallback(AddressOf OnDrawingDocumentShapeAdded), _
                            sender, e)
                Return
            End If

            ' Shape events are also hooked on composite blocks shown under shape nodes, so the
            ' search covers the whole tree rather than only the project node's children. When no
            ' node is found, the event is ignored.
            Dim aParentNode As UltraTreeNode = GetNodeFromTag(e.Shape.Document, Nothing)
            If aParentNode IsNot Nothing Then
                ' Shapes are not added to an unloaded node, because LoadNodeContent clears and
                ' rebuilds its children on the first expand. Only the indicator changes: an empty
                ' document goes from Never to Always when its first shape arrives.
                If IsNodeContentLoaded(aParentNode) Then

                    ' Add the shape into the project document node if the content has already been loaded
                    AddShapeIntoView(e.Shape, aParentNode)
                Else

                    ' Refresh the status of the project document node if its content hasn't been loaded yet
                    RefreshUnloadedNodeExpansionIndicator(aParentNode)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Treat the notification from the drawing document that informs about a shape removed
        ''' </summary>
        ''' <param name="sender">The drawing document containing the shape.</param>
        ''' <param name="e">The event arguments.</param>
        Private Sub OnDrawingDocumentShapeRemoved(ByVal sender As Object, ByVal e As ShapeEventArgs)

            ' Check if we can access the view during the handling of an event
            If Me.InvokeRequired Then
                BeginInvoke(New DrawingDocumentEventCallback(AddressOf OnDrawingDocumentShapeRemoved), _
                            sender, e)
                Return
            End If

            Dim aParentNode As UltraTreeNode = GetNodeFromTag(e.Shape.Document, Nothing)
            If aParentNode IsNot Nothing Then
                If IsNodeContentLoaded(aParentNode) Then

                    ' Remove the shape from the project document node if the content has already been loaded
                    RemoveShapeFromView(e.Shape, aParentNode)
                Else

                    ' Refresh the status of the project document node if its content hasn't been loaded yet
                    RefreshUnloadedNodeExpansionIndicator(aParentNode)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Notified method when any project property change
        ''' </summary>
        Private Sub OnObjectPropertyChanged(ByVal sender As Object, ByVal e As Model.PropertyChangedEventArgs)
            Dim aNode As UltraTreeNode = GetNodeFromTag(e.ModifiedObject, Nothing)
            If aNode IsNot Nothing Then
                ' Name updates take the text from NewValue, while a Bounds change re-reads the
                ' shape's current name.
                If e.PropertyName = "Name" Then
                    aNode.Text = CStr(e.NewValue)
                ElseIf e.PropertyName = "Bounds" Then
                    ' Only shapes are expected to report Bounds; any other sender would make this
                    ' cast throw.
                    Dim aShape As Model.Shapes.Shape = CType(e.ModifiedObject, Model.Shapes.Shape)
                    aNode.Text = aShape.Name
                End If
            End If
        End Sub

#End Region

#Region "Project"

        ''' <summary>
        ''' Reload the treeview
        ''' </summary>
        Private Sub LoadProject()
            Me.BeginUpdate()

            ' Remove all nodes from previous loadings
            Dim it As Integer
            ' Iterate backwards because RemoveNode takes each node out of the collection being
            ' walked; going forwards would skip every other node.
            For it = Nodes.Count - 1 To 0 Step -1
                ' RemoveNode also unhooks every node's model events, so objects of the previous
                ' project stop calling into this view.
                RemoveNode(Nodes(it))
            Next
            Me.EndUpdate()

            ' Init the project node
            m_ProjectNode = Nothing

            ' Add the project node with all the nodes
            If Me.m_ProjectManager IsNot Nothing Then
                ' The root node's text is the project name and its tag is the project itself.
                m_ProjectNode = New UltraTreeNode(String.Empty, Me.m_ProjectManager.Project.Properties.Name)
                m_ProjectNode.Tag = Me.m_ProjectManager.Project

                ' Add the project image
                m_ProjectNode.LeftImages.Add(GplApplication.GetApplicationImage("Project"))

                ' Property-change handlers are attached only on the main UI. Elsewhere a renamed
                ' project keeps its old node text.
                If m_IsOnMainUI Then
                    AddHandler Me.m_ProjectManager.Project.PropertyChanged, AddressOf OnObjectPropertyChanged
                End If

                ' Add new nodes in documents
                Me.Nodes.Add(m_ProjectNode)
                For Each aDocument In Me.m_ProjectManager.Project.Documents
                    AddDocumentIntoView(aDocument)
                Next

                ' Select the first document if needed
                If m_ProjectNode.Nodes.Count > 0 Then

                    ' This raises AfterSelect, so the properties pane starts on the first
                    ' document.
                    m_ProjectNode.Nodes(0).Selected = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Remove a node
        ''' </summary>
        ''' <param name="node">The node to remove</param>
        Private Sub RemoveNode(ByVal node As UltraTreeNode)
            Dim it As Integer

            ' Children go first, so each descendant is unhooked before its parent leaves the tree.
            For it = node.Nodes.Count - 1 To 0 Step -1
                RemoveNode(node.Nodes(it))
            Next

            If TypeOf node.Tag Is IDrawingDocument Then
                RemoveHandler DirectCast(node.Tag, IDrawingDocument).ShapeAdded, AddressOf OnDrawingDocumentShapeAdded
                RemoveHandler DirectCast(node.Tag, IDrawingDocument).ShapeRemoved, AddressOf OnDrawingDocumentShapeRemoved
            End If

            If TypeOf node.Tag Is INotifyPropertyChanged Then
                RemoveHandler DirectCast(node.Tag, INotifyPropertyChanged).PropertyChanged, AddressOf OnObjectPropertyChanged
            End If
            ' Clearing the tag releases the model object and keeps a later GetNodeFromTag from
            ' matching a detached node.
            node.Tag = Nothing

            node.Remove()
        End Sub

#End Region

#Region "Documents"

        ''' <summary>
        ''' Add a document in the view
        ''' </summary>
        ''' <param name="document">Document to add</param>
        Private Sub AddDocumentIntoView(ByVal document As IDocument)
            Dim aDocumentNode As UltraTreeNode

            ' Tags are compared by reference, so a second add of the same document instance is
            ' ignored.
            aDocumentNode = GetNodeFromTag(document, Nothing)

            ' We add the document only if there isn't already
            If aDocumentNode Is Nothing Then
                aDocumentNode = New UltraTreeNode(String.Empty, document.Name)
                aDocumentNode.Tag = document

                ' Add the image associated to the type of the document
                Dim documentSupport As Documents.IDocumentSupport = Application.DocumentSupportManager.GetDocumentSupport(document)
                If documentSupport IsNot Nothing Then
                    aDocumentNode.LeftImages.Add(documentSupport.Icon)
                End If

                ' Set the double click behavior
                aDocumentNode.Override.NodeDoubleClickAction = NodeDoubleClickAction.ToggleExpansion

                ' Add handler to display the value of the shape's properties in the node of the 
                ' treeview  when this property changed (Name or Top or width...)
                If TypeOf document Is INotifyPropertyChanged AndAlso Me.m_IsOnMainUI Then
                    AddHandler DirectCast(document, INotifyPropertyChanged).PropertyChanged, AddressOf OnObjectPropertyChanged
                End If

                ' Load the shapes in the document
                If Me.m_DisplayShapes AndAlso Me.m_DisplayMode = ProjectExplorerDisplayMode.ShowAll AndAlso TypeOf document Is IDrawingDocument Then
                    AddHandler DirectCast(document, IDrawingDocument).ShapeAdded, AddressOf OnDrawingDocumentShapeAdded
                    AddHandler DirectCast(document, IDrawingDocument).ShapeRemoved, AddressOf OnDrawingDocumentShapeRemoved
                    RefreshUnloadedNodeExpansionIndicator(aDocumentNode)

                ElseIf Me.m_DisplayShapes AndAlso Me.m_DisplayMode = ProjectExplorerDisplayMode.ShowCustomBlockOnly AndAlso TypeOf document Is IDrawingDocument _
                    AndAlso ContainsCompositeBlocks(CType(document, IDrawingDocument)) Then
                    AddHandler DirectCast(document, IDrawingDocument).ShapeAdded, AddressOf OnDrawingDocumentShapeAdded
                    AddHandler DirectCast(document, IDrawingDocument).ShapeRemoved, AddressOf OnDrawingDocumentShapeRemoved
                    RefreshUnloadedNodeExpansionIndicator(aDocumentNode)
                End If

                ' Add the node in the tree
                Me.m_ProjectNode.Nodes.Add(aDocumentNode)

                ' Ensure the added item is visible on screen and select it
                aDocumentNode.BringIntoView()
                ' Selecting the new node raises AfterSelect, which sends it to the properties
                ' pane.
                aDocumentNode.Selected = True
            End If
        End Sub

        ''' <summary>
        ''' Remove a document from the view
        ''' </summary>
        ''' <param name="document">Document to remove</param>
        Private Sub RemoveDocumentFromView(ByVal document As IDocument)
            Dim projectNode As UltraTreeNode

            ' Remove the corresponding project document node from the view
            projectNode = GetNodeFromTag(document, Nothing)
            If projectNode IsNot Nothing Then
                RemoveNode(projectNode)
            End If
        End Sub

        ''' <summary>
        ''' Fill the given node with all shapes contained in a drawing document
        ''' </summary>
        ''' <param name="document">The drawing document.</param>
        ''' <param name="parentNode">The tree node in which the shapes will be loaded.</param>
        Private Sub LoadDrawingDocumentShapesInNode(ByVal document As IDrawingDocument, ByVal parentNode As UltraTreeNode)
            For Each aShape In document.Shapes
                AddShapeIntoView(aShape, parentNode)
            Next
        End Sub

#End Region

#Region "Shapes"

        ''' <summary>
        ''' Add a shape in the view
        ''' </summary>
        ''' <param name="shape">Shape to add</param>
        ''' <param name="parentNode">Node in which the shape will be added.</param>
        Private Sub AddShapeIntoView(ByVal shape As Shape, ByVal parentNode As UltraTreeNode)

            ' Create the node
            Dim shapeNode As New UltraTreeNode(String.Empty, shape.Name)
            shapeNode.Tag = shape

            ' Create the shape image and add it to node img
            Dim aImage As Image = GetShapeImage(shape)
            If Not aImage Is Nothing Then
                shapeNode.LeftImages.Add(aImage)
            End If

            ' Add handler to display the value of the shape's properties in the node of the 
            ' treeview when this property changed (Name or Top or width...)
            If m_IsOnMainUI Then
                AddHandler shape.PropertyChanged, AddressOf OnObjectPropertyChanged
            End If

            ' Load the sub shapes for composite blocks, if there are any
            If Me.m_DisplayMode = ProjectExplorerDisplayMode.ShowAll AndAlso TypeOf shape Is CompositeBlock Then

                ' Set the double click behavior
                shapeNode.Override.NodeDoubleClickAction = NodeDoubleClickAction.ToggleExpansion

                If CType(shape, CompositeBlock).CanExposeInternalView Then
                    AddHandler DirectCast(shape, IDrawingDocument).ShapeAdded, AddressOf OnDrawingDocumentShapeAdded
                    AddHandler DirectCast(shape, IDrawingDocument).ShapeRemoved, AddressOf OnDrawingDocumentShapeRemoved
                    RefreshUnloadedNodeExpansionIndicator(shapeNode)
                End If

            ElseIf Me.m_DisplayMode = ProjectExplorerDisplayMode.ShowCustomBlockOnly AndAlso TypeOf shape Is CompositeBlock AndAlso CType(shape, CompositeBlock).UserCustomizable Then

                If ContainsCompositeBlocks(CType(CObj(shape), IDrawingDocument)) AndAlso CType(shape, CompositeBlock).CanExposeInternalView Then
                    AddHandler DirectCast(shape, IDrawingDocument).ShapeAdded, AddressOf OnDrawingDocumentShapeAdded
                    AddHandler DirectCast(shape, IDrawingDocument).ShapeRemoved, AddressOf OnDrawingDocumentShapeRemoved
                    RefreshUnloadedNodeExpansionIndicator(shapeNode)
                End If

                ' Add the node in the tree
                parentNode.Nodes.Add(shapeNode)
            End If

            ' Add the node in the tree
            If Me.m_DisplayMode = ProjectExplorerDisplayMode.ShowAll Then
                parentNode.Nodes.Add(shapeNode)
            End If
        End Sub

        ''' <summary>
        ''' retrieve the image of shape and change the color of the image
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <returns></returns>
        Private Function GetShapeImage(ByVal shape As Shape) As System.Drawing.Bitmap
            ' Get shape image and modify it if the shape is a block and if needed
            Dim aImage As Bitmap = CType(shape.GetImage(), Bitmap)
            ' Recoloring happens only when RepaintImage is true for this control type; otherwise
            ' the shape's own image is returned.
            If aImage IsNot Nothing AndAlso CBool(CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "RepaintImage", False)) Then
                If (CustomizablePropertyManager.Exists(shape.GetType(), "ImageReversed")) Then
                    aImage = CType(CustomizablePropertyManager.GetPropertyValue(shape.GetType(), "ImageReversed"), Bitmap)
                Else
                    ' Black unless a tree color for blocks is configured.
                    Dim colorOfImg As Color = Color.Black
                    If (CustomizablePropertyManager.Exists(GetType(Block), "ChangeBlockImageColorInTree")) Then
                        colorOfImg = CType(CustomizablePropertyManager.GetPropertyValue(GetType(Block), "BlockImageColorInTree"), Color)
                    End If
                    aImage = Tools.ImageTools.ConvertToColor(aImage, colorOfImg)
                    ' The converted image is stored per shape type. The first shape of a type pays
                    ' for the conversion, and later shapes of that type take the stored image
                    ' through the branch above.
                    CustomizablePropertyManager.AddPropertyValue(shape.GetType(), "ImageReversed", aImage)
                End If
            End If
            Return aImage
        End Function

        ''' <summary>
        ''' Remove a shape from the view
        ''' </summary>
        ''' <param name="shape">Shape to remove</param>
        ''' <param name="fromDocumentNode">Project document node from which the shape must be removed. If Nothing is given, the node will be looked for through the complete treeview.</param>
        Private Sub RemoveShapeFromView(ByVal shape As Shape, ByVal fromDocumentNode As UltraTreeNode)
            Dim aShapeNode As UltraTreeNode

            ' Remove the corresponding shape node from the view
            aShapeNode = GetNodeFromTag(shape, fromDocumentNode)
            If aShapeNode IsNot Nothing Then
                RemoveNode(aShapeNode)
            End If
        End Sub

#End Region

#Region "Tools"

        ''' <summary>
        ''' Look for a tree node that has the given tag.
        ''' </summary>
        ''' <param name="tag">The tag to be looked for.</param>
        ''' <param name="fromNode">The node from which the search will start. If Nothing is given, the search will start from the plasant root.</param>
        Private Function GetNodeFromTag(ByVal tag As Object, ByVal fromNode As UltraTreeNode) As UltraTreeNode
            Return GetNodeFromTag(tag, fromNode, True)
        End Function

        ''' <summary>
        ''' Look for a tree node that has the given tag.
        ''' </summary>
        ''' <param name="tag">The tag to be looked for.</param>
        ''' <param name="fromNode">The node from which the search will start. If Nothing is given, the search will start from the plasant root.</param>
        ''' <param name="recurse">true to search recursively in sub-nodes, otherwise false.</param>
        Private Function GetNodeFromTag(ByVal tag As Object, ByVal fromNode As UltraTreeNode, ByVal recurse As Boolean) As UltraTreeNode
            ' With Nothing, the search starts from the tree's root nodes.
            Dim nodes As TreeNodesCollection = If(fromNode Is Nothing, Me.Nodes, fromNode.Nodes)

            Dim aReturnNode As UltraTreeNode = Nothing
            Dim aFoundNode As UltraTreeNode
            For Each nodeInList As UltraTreeNode In nodes
                ' Depth-first search where the first match wins. Every lookup may walk the whole
                ' tree.
                If nodeInList.Tag Is tag Then
                    aReturnNode = nodeInList
                    Exit For
                ElseIf recurse Then
                    ' With recurse False, only the direct children are checked. Nested calls use
                    ' the two-argument form, which always recurses.
                    aFoundNode = GetNodeFromTag(tag, nodeInList)
                    If aFoundNode IsNot Nothing Then
                        aReturnNode = aFoundNode
                        Exit For
                    End If
                End If
            Next

            Return aReturnNode
        End Function

        ''' <summary>
        ''' Check whether or not the given drawing document contains composite blocks
        ''' </summary>
        ''' <param name="document">The drawing document in which the presence of composite blocks will be tested.</param>
        ''' <returns>True if the drawing document contains composite blocks, otherwise false.</returns>
        Private Function ContainsCompositeBlocks(ByVal document As IDrawingDocument) As Boolean
            ' Only the direct shapes are checked; composite blocks nested deeper are not counted.
            For Each aShape In document.Shapes
                If TypeOf aShape Is CompositeBlock AndAlso CType(aShape, CompositeBlock).UserCustomizable Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region

#Region "Lazy Loading"

        ''' <summary>
        ''' Check if the given tree node uses lazy loading for loading its content
        ''' </summary>
        ''' <param name="node">The node to be tested.</param>
        ''' <returns>True if the node uses lazy loading, otherwise false.</returns>
        Private Function IsNodeUsingLazyLoading(ByVal node As UltraTreeNode) As Boolean

            ' If the node doesn't contain a drawing document, lazy loading isn't used
            If TypeOf node.Tag Is IDrawingDocument Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Check if the content of the given tree node has already been loaded.
        ''' </summary>
        ''' <param name="node">The node to be tested.</param>
        ''' <returns>True if the content has already been loaded, otherwise false.</returns>
        Private Function IsNodeContentLoaded(ByVal node As UltraTreeNode) As Boolean
            ' The expansion indicator doubles as the loaded flag.
            ' RefreshUnloadedNodeExpansionIndicator sets Never or Always while shapes are pending,
            ' and LoadNodeContent sets it back to Default once they are in, so setting Default on
            ' a drawing-document node anywhere else marks it loaded.
            If IsNodeUsingLazyLoading(node) = False Then

                ' Lazy loading isn't used
                Return True
            Else

                ' Lazy loading is used. The node's content has already been loaded if the expansion indicator is back to its default.
                Return node.Override.ShowExpansionIndicator = ShowExpansionIndicator.Default
            End If
        End Function

        ''' <summary>
        ''' Load the content of the given tree node.
        ''' </summary>
        ''' <param name="node">The node in which to load the content.</param>
        Private Sub LoadNodeContent(ByVal node As UltraTreeNode)
            If IsNodeUsingLazyLoading(node) Then

                ' Remove all nodes from previous loadings
                For i As Integer = node.Nodes.Count - 1 To 0 Step -1
                    RemoveNode(node.Nodes(i))
                Next

                ' The node corresponds to a document node, if the project's load is lazy
                If TypeOf node.Tag Is IDrawingDocument Then

                    ' Load the shapes of the drawing document in the node
                    LoadDrawingDocumentShapesInNode(CType(node.Tag, IDrawingDocument), node)

                    ' As the document content has been loaded the expansion indicator of the document
                    ' is set back to its default as the document node can't have children that haven't been loaded yet.
                    node.Override.ShowExpansionIndicator = ShowExpansionIndicator.Default
                End If
            End If
        End Sub

        ''' <summary>
        ''' Refresh the expansion indicator status of the tree node if its content hasn't
        ''' been loaded yet.
        ''' </summary>
        ''' <param name="node">The node in which to refresh the status of the expansion indicator.</param>
        Private Sub RefreshUnloadedNodeExpansionIndicator(ByVal node As UltraTreeNode)
            If IsNodeUsingLazyLoading(node) Then

                ' The node corresponds to a document node, if the project's load is lazy
                If TypeOf node.Tag Is IDrawingDocument Then
                    ' Check if the document relative to the node has some children
                    If CType(node.Tag, IDrawingDocument).Shapes.Count = 0 Then

                        ' Don't display any expansion indicator for the node if the drawing document pointed out by the node
                        ' doesn't contain any shape
                        node.Override.ShowExpansionIndicator = ShowExpansionIndicator.Never
                    Else

                        ' Draw an expansion indicator for the node as the drawing document pointed out by the node contains
                        ' some shapes
                        node.Override.ShowExpansionIndicator = ShowExpansionIndicator.Always
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Occurs before an UltraTreeNode is expanded.
        ''' </summary>
        ''' <param name="e">A CancelableNodeEventArgs that contains the event data.</param>
        Protected Overrides Sub OnBeforeExpand(ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs)
            ' The base call raises BeforeExpand to listeners first. If one cancels, nothing is
            ' loaded.
            MyBase.OnBeforeExpand(e)
            If Not e.Cancel Then
                If Not IsNodeContentLoaded(e.TreeNode) Then
                    ' Shapes are loaded before the expansion completes, so the node opens onto its
                    ' content.
                    LoadNodeContent(e.TreeNode)
                End If
            End If
        End Sub

#End Region

#Region "Node Event Handlers"

        ''' <summary>
        ''' Allow to rename the selected shape and object changed after this modification
        ''' </summary>
        Private Sub ProjectExplorer_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeEventArgs) Handles Me.AfterLabelEdit
            If IsOnMainUI Then
                ' This re-enables the Delete Object tool turned off in BeforeLabelEdit. It runs
                ' before the Esc check, so the tool comes back even when the edit is cancelled.
                EnableOrDisableTools(True)
                Dim aActiveNode As UltraTreeNode = Me.ActiveNode

                ' If no inf shape is selected
                ' If the user presses Esc the active node is Nothing
                If (aActiveNode Is Nothing OrElse aActiveNode.Tag Is Nothing) Then
                    Return
                End If

                ' Create the command
                Dim aCommand As New Model.Commands.CompositeCommand

                ' Set the new value of shape name property and add the command to the document
                ' If not a shape, tag could be a Project or a document
                If TypeOf aActiveNode.Tag Is Shape Then

                    ' Name
                    If CType(aActiveNode.Tag, Shape).Name <> aActiveNode.Text Then
                        ' The old name is read before the assignment below, so the command holds
                        ' both the old and the new value.
                        aCommand.Commands.Add(New Model.Commands.ChangeShapeProperty(New PropertyChangedEventArgs(aActiveNode.Tag, "Name", CType((CType(aActiveNode.Tag, Shape).Name), Object), CType((aActiveNode.Text), Object))))
                        ' Setting Name raises PropertyChanged, which writes the same text back
                        ' into the node.
                        CType(aActiveNode.Tag, Shape).Name = aActiveNode.Text
                        ' The command is added after the name has already been set.
                        CType(aActiveNode.Tag, Shape).Document.AddCommand(aCommand)
                    End If

                ElseIf TypeOf aActiveNode.Tag Is model.DrawingDocument Then
                    If CType(aActiveNode.Tag, model.DrawingDocument).Name <> aActiveNode.Text Then
                        aCommand.Commands.Add(New Model.Commands.ChangeDrawingDocumentProperty(New PropertyChangedEventArgs(aActiveNode.Tag, "Name", CType((CType(aActiveNode.Tag, model.DrawingDocument).Name), Object), CType((aActiveNode.Text), Object))))
                        CType(aActiveNode.Tag, model.DrawingDocument).Name = aActiveNode.Text
                        CType(aActiveNode.Tag, model.DrawingDocument).AddCommand(aCommand)
                    End If
                ElseIf TypeOf aActiveNode.Tag Is IDocument Then
                    CType(aActiveNode.Tag, IDocument).Name = aActiveNode.Text
                ElseIf TypeOf aActiveNode.Tag Is Project Then
                    CType(aActiveNode.Tag, Project).Name = aActiveNode.Text
                End If

            End If
        End Sub

        ''' <summary>
        ''' Open the selected shape in the properties tab
        ''' </summary>
        Private Sub ProjectExplorer_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles MyBase.AfterSelect
            ' Selection changes made while m_ManualChange is True leave the ribbon and the
            ' properties pane untouched.
            If Not m_ManualChange Then
                If m_ProjectManager IsNot Nothing Then
                    ' If there is no selection, this call will disable project context commands on the ribbon.
                    Me.Application.ActivateOrDeactivateProjectContextCommands()

                    EditSelectedNodesProperties()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Disable the Delete Object command
        ''' </summary>
        Private Sub ProjectExplorer_BeforeLabelEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs) Handles MyBase.BeforeLabelEdit
            EnableOrDisableTools(False)
        End Sub

        ''' <summary>
        ''' Select the double clicked object in order to display the property/behavior in the properties pane
        ''' </summary>
        Private Sub ProjectExplorer_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
            If IsOnMainUI Then
                ' DoubleClick carries no coordinates, so the screen cursor position is converted
                ' to client coordinates to find the node.
                Dim aNode As UltraTreeNode = Me.GetNodeFromPoint(PointToClient(Windows.Forms.Control.MousePosition))

                If aNode IsNot Nothing Then
                    If TypeOf aNode.Tag Is Model.Shapes.Shape Then
                        ' A shape's document is expected to have a DrawingDocumentController; the
                        ' cast throws otherwise.
                        Dim controller As DrawingDocumentController = CType(m_ProjectManager.GetDocumentControllerFromDocument(CType(aNode.Tag, Model.Shapes.Shape).Document, True), DrawingDocumentController)
                        m_ProjectManager.ActivateDocument(controller)
                        ' The document is activated first, then the shape is brought into view in
                        ' it.
                        controller.EnsureGraphicalObjectVisible(CType(aNode.Tag, IGraphicalObject), True)
                    ElseIf TypeOf aNode.Tag Is IDocument Then
                        m_ProjectManager.ActivateDocument(CType(aNode.Tag, IDocument))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Edit the properties of the selected nodes
        ''' </summary>
        Private Sub EditSelectedNodesProperties()
            If m_ProjectManager IsNot Nothing Then

                ' Get the list of selected objects
                Dim aArrayList = New ArrayList
                Dim aNode As UltraTreeNode
                Dim it As NodeEnumerator = SelectedNodes.GetEnumerator
                While it.MoveNext
                    aNode = it.Current
                    ' Every selected node's tag is collected. With extended selection the pane can
                    ' receive the project together with documents and shapes.
                    aArrayList.Add(aNode.Tag)
                End While

                ' Edit the properties of the list of selected objects
                m_ProjectManager.Application.EditObjectProperties(aArrayList.ToArray)
            End If
        End Sub

        ''' <summary>
        ''' Select an object in order to display the property/behavior in the properties pane
        ''' </summary>
        Private Sub ProjectExplorer_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
            ' Returning focus to the tree sends its selection to the properties pane again.
            EditSelectedNodesProperties()
        End Sub

        ''' <summary>
        ''' Select by right clic the clicked node
        ''' </summary>
        Private Sub ProjectExplorer_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim aNode As UltraTreeNode = GetNodeFromPoint(e.Location)
                If Not aNode Is Nothing Then
                    ' Right-click selects and activates the node under the cursor, so the
                    ' selection follows the clicked node.
                    aNode.Selected = True
                    Me.ActiveNode = aNode
                End If
            End If
        End Sub

#End Region

#Region "Tools"

        ''' <summary>
        ''' Enabled or disabled the Delete Object command of the plasant active application
        ''' </summary>
        ''' <param name="enable">enabled of disabled</param>
        Private Sub EnableOrDisableTools(ByVal enable As Boolean)
            Application.ToolBars.Tools("DeleteObject").SharedProps.Enabled = enable
        End Sub

#End Region

#Region "Drag and Drop"

        ''' <summary>
        ''' Initiate the dragging of a node
        ''' </summary>
        Private Sub treeView_SelectionDragStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectionDragStart
            ' Abort early if we have multiple items selected or the selected object cannot be moved
            If Me.SelectedNodes.Count <> 1 OrElse Not IsObjectValidForMove(Me.SelectedNodes(0).Tag) Then
                ' Only a single project document can be dragged; anything else starts no drag.
                Return
            End If

            ' Set the drop line sensitivity based on the height of the dragged node
            m_DrawFilter.EdgeSensitivity = CInt(Me.SelectedNodes(0).Bounds.Height / 2)

            ' The node itself is the drag data. EdgeSensitivity above is half the node height,
            ' rounded to even by CInt: 20 px gives 10, 15 px gives 8 and 13 px gives 6.
            Me.DoDragDrop(Me.SelectedNodes(0), DragDropEffects.Copy Or DragDropEffects.Move)
        End Sub

        ''' <summary>
        ''' Provide feedback of where node will be dragged and dropped
        ''' </summary>
        Private Sub treeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
            ' If we are not dragging a UltraTreeNode Instance or if the data is not a document, then don't allow a move
            If Not e.Data.GetDataPresent(GetType(UltraTreeNode)) OrElse Not TypeOf CType(e.Data.GetData(GetType(UltraTreeNode)), UltraTreeNode).Tag Is Model.IDocument Then
                ' Data from other sources and non-document nodes are refused, and any drop line is
                ' cleared.
                e.Effect = DragDropEffects.None
                m_DrawFilter.ClearDropHighlight()
                Return
            End If

            ' Get the point in the Treeview where the item is dragged
            Dim clientPoint As Point = Me.PointToClient(New Point(e.X, e.Y))

            ' Get node from point
            Dim dropNode As UltraTreeNode = Me.GetNodeFromPoint(clientPoint)
            If dropNode Is Nothing Then
                e.Effect = DragDropEffects.None
                m_DrawFilter.ClearDropHighlight()
                Return
            End If

            ' Only documents of this project can be drop targets.
            If IsObjectValidForMove(dropNode.Tag) Then
                e.Effect = DragDropEffects.Move
                m_DrawFilter.SetDropHighlightNode(dropNode, clientPoint)
            Else
                e.Effect = DragDropEffects.None
                m_DrawFilter.ClearDropHighlight()
            End If
        End Sub

        ''' <summary>
        ''' Move a node by drag and drop
        ''' </summary>
        Private Sub treeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
            ' Check for correct effect (item moves) and check if the current item is a document
            If (e.Effect And DragDropEffects.Move) = DragDropEffects.Move Then
                ' A drag starts only with one selected node, so SelectedNodes(0) is the dragged
                ' document. A drop moves the document in the project list first and then
                ' repositions the tree node, keeping both in the same order. Dropping a node onto
                ' itself does nothing. Dropping below the document at index 2 requests index 3.
                Dim aCurrentDocument As IDocument = CType(Me.SelectedNodes(0).Tag, IDocument)

                ' Make sure a node we want to move is selected and documents aren't the same
                If aCurrentDocument IsNot Nothing AndAlso _
                    m_DrawFilter.DropHightLightNode IsNot Nothing AndAlso _
                    m_DrawFilter.DropHightLightNode IsNot Me.SelectedNodes(0) Then

                    ' Move the document in the project documents list
                    If (m_DrawFilter.DropLinePosition = DropLinePosition.AboveNode) Then
                        ' Move above highlighted node
                        m_Project.Documents.MoveItemToIndex(aCurrentDocument, _
                                                            m_Project.Documents.IndexOf(CType(m_DrawFilter.DropHightLightNode.Tag, IDocument)))
                    Else
                        ' Move below highlighted node
                        m_Project.Documents.MoveItemToIndex(aCurrentDocument, _
                                                            m_Project.Documents.IndexOf(CType(m_DrawFilter.DropHightLightNode.Tag, IDocument)) + 1)
                    End If

                    ' Move the treeview node
                    If (m_DrawFilter.DropLinePosition = DropLinePosition.AboveNode) Then
                        ' Move above highlighted node
                        Me.SelectedNodes(0).Reposition(m_DrawFilter.DropHightLightNode, NodePosition.Previous)
                    Else
                        ' Move below highlighted node
                        Me.SelectedNodes(0).Reposition(m_DrawFilter.DropHightLightNode, NodePosition.Next)
                    End If
                End If
            End If

            ' Clear the hightlight node
            m_DrawFilter.ClearDropHighlight()

        End Sub

        ''' <summary>
        ''' Clear the hightlight node if we leave the project explorer
        ''' </summary>
        Private Sub treeView_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
            m_DrawFilter.ClearDropHighlight()
        End Sub

        ''' <summary>
        ''' Force an invalidate on the tree view to force drawing of nodes
        ''' </summary>
        Private Sub m_DrawFilter_Invalidate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DrawFilter.Invalidate
            ' Any drop-line change repaints the whole tree.
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Determin whether or not we allow dropping to the topmiddle or bottom of the treenode
        ''' </summary>
        Private Sub m_DrawFilter_QueryStateAllowedForNode(ByVal sender As Object, ByVal e As TreeViewDrawFilter.QueryStateAllowedForNodeEventArgs) Handles m_DrawFilter.QueryStateAllowedForNode
            ' Only documents may be dropped above or below a node
            If TypeOf CType(e.Node, UltraTreeNode).Tag Is Model.IDocument Then
                ' Shapes and the project node get no drop line, so documents can land only between
                ' documents.
                e.StatesAllowed = DropLinePosition.AboveNode Or DropLinePosition.BelowNode
            Else
                e.StatesAllowed = DropLinePosition.None
            End If
        End Sub

        ''' <summary>
        ''' Check if the object can be moved
        ''' </summary>
        ''' <param name="obj">Object to check</param>
        ''' <returns>True if the object can be moved</returns>
        Private Function IsObjectValidForMove(ByVal obj As Object) As Boolean
            If TypeOf obj Is IDocument Then
                ' Only documents from the project may be moved.
                Return m_Project.Documents.Contains(CType(obj, IDocument))
            Else
                Return False
            End If
        End Function

#End Region

#Region "IDisposable"

        ' To detect redundant calls
        Private m_disposed As Boolean = False

        ''' <summary>
        ''' Free memory
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_disposed Then
                If disposing Then
                    ' Removing the nodes unhooks the model handlers attached to them.
                    For it As Integer = Nodes.Count - 1 To 0 Step -1
                        RemoveNode(Nodes(it))
                    Next

                    ' Clearing a WithEvents field detaches its Handles-clause handlers, so the
                    ' project manager, project, application and draw filter stop calling into a
                    ' disposed control.
                    Me.m_ProjectManager = Nothing
                    Me.m_Project = Nothing
                    Me.m_Application = Nothing
                    Me.m_DrawFilter = Nothing

                    ' Only a disposing call marks the control as disposed.
                    Me.m_disposed = True
                End If
            End If

            ' Free the base class
            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
