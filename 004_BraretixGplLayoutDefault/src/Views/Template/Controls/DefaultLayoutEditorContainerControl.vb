' Hosts the editable groups of variable editors for a layout template and keeps the layout tree,
' the project's changed state and the generated controls in step. Each group node becomes a
' PropertyGroup that holds one collection property. DynamicUIBuilder turns those groups into
' controls, and the editor-created hooks attach the shared service manager and change listeners to
' each new editor. Context-menu, collection and variable-manager handlers first change the layout
' nodes, then mirror the change in m_PropertyGroup, then call BuildUI to regenerate the controls.
' The constructor must create the services before the builder, because the builder is wired to the
' editor creator.
Imports System.ComponentModel
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Gpl.Layout.Default.Views.Template.Editors
Imports Braretix.Gpl.Layout.Default.Views.Template.Services
Imports Braretix.Gpl.Layout.Default.Views.Template.UIGeneration
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls

Namespace Views.Template.Controls

    ''' <summary>
    ''' Contains all of the layout editors and the groups.
    ''' </summary>
    Partial Public Class DefaultLayoutEditorContainerControl
        Inherits UserControl

#Region "Fields"

        ''' <summary>
        ''' Associated layout template.
        ''' </summary>
        Private m_LayoutTemplate As DefaultLayoutTemplate

        ''' <summary>
        ''' Single service provider handed to every created editor in OnEditorCreated, so all
        ''' editors share the same layout, mouse, selection and tooltip service instances registered
        ''' in InitializeEditorServices.
        ''' </summary>
        Private m_PropertyEditorServiceManager As New DefaultLayoutPropertyEditorServiceManager

        'Editor Services.
        Private m_PropertyEditorLayoutService As DefaultLayoutPropertyEditorLayoutService

        ''' <summary>
        ''' Registered with the service manager only; this class never calls it directly.
        ''' </summary>
        Private m_PropertyEditorMouseEventsService As DefaultLayoutPropertyEditorMouseEventsService

        ''' <summary>
        ''' Declared WithEvents so OnEditorSelectionChanged can forward its SelectionChanged event;
        ''' the class also calls it to clear and prune the selection.
        ''' </summary>
        Private WithEvents m_PropertyEditorSelectionService As DefaultLayoutPropertyEditorSelectionService

        ''' <summary>
        ''' Registered with the service manager only; editors reach it through their
        ''' ServiceProvider.
        ''' </summary>
        Private m_PropertyEditorTooltipService As DefaultLayoutPropertyEditorTooltipService

        'The Dynamic ui component.
        Private m_EditorCreator As DefaultLayoutPropertyEditorCreator
        ''' <summary>
        ''' Source handed to DynamicUIBuilder on every rebuild. It holds one PropertyGroup per group
        ''' node, and each has the editor collection property at Properties(0), which
        ''' FillEditorGroup, ToggleDisplayMode and the menu handlers all rely on.
        ''' </summary>
        Private m_PropertyGroup As New PropertyGroupCollection

        ''' <summary>
        ''' WithEvents so ContextMenuStrip_Opening can cancel the menu in runtime mode.
        ''' </summary>
        Private WithEvents m_GroupLabelContextMenu As ContextMenuStrip
        ''' <summary>
        ''' Raises GroupStyled for each group header it styles, which lets OnGroupStyled hook
        ''' right-clicks on the group labels.
        ''' </summary>
        Private m_Styler As DefaultLayoutLabelUIStyler
        ''' <summary>
        ''' Maps each group's editor collection instance, created in InsertEditorGroup, back to the
        ''' layout node it came from, so collection and menu handlers can edit the tree from the UI
        ''' object they receive.
        ''' </summary>
        Private m_GroupDictionary As New Dictionary(Of DefaultLayoutEditorCollection, DefaultLayoutEditorGroupNode)

        ''' <summary>
        ''' Live layout editors. OnEditorCreated adds them and OnLayoutEditorDisposing removes them;
        ''' the variable lookups search only this list.
        ''' </summary>
        Private m_LayoutEditors As New List(Of IDefaultLayoutPropertyEditor)
        ''' <summary>
        ''' Index into m_PropertyGroup of the group whose label was last right-clicked.
        ''' Group_LabelClick sets it before the menu shows, and each menu item handler reads it.
        ''' </summary>
        Private m_CurrentClickedGroup As Integer
        ''' <summary>
        ''' Regenerates the panel contents from m_PropertyGroup; set up in CreateDynamicUIBuilder.
        ''' </summary>
        Private m_DynamicUIBuilder As DynamicUIBuilder
#End Region

#Region "Properties"

        ''' <summary>
        ''' Associated layout template.
        ''' </summary>
        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate
            Get
                Return Me.m_LayoutTemplate
            End Get
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Signature for SelectedEditorsChanged, which passes an array snapshot of the editors
        ''' selected at the moment of the change.
        ''' </summary>
        Public Delegate Sub SelectedEditorsChangedEventHandler(sender As Object, e As SelectedEditorsChangedArgs)

        ''' <summary>
        ''' Raised from OnEditorSelectionChanged whenever the selection service reports a change.
        ''' </summary>
        Public Event SelectedEditorsChanged As SelectedEditorsChangedEventHandler

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(layout As DefaultLayoutTemplate)

            ' The template must not be Nothing here, because the very next lines subscribe to its
            ' variable manager; OnDispose undoes these subscriptions.
            Me.m_LayoutTemplate = layout

            ' Variable changes can turn a placeholder editor into a real one or leave editors
            ' pointing at a stale variable, so each handler decides whether the whole UI must be
            ' rebuilt.
            AddHandler Me.m_LayoutTemplate.VariableManager.VariableAdded, New VariableManager.VariableAddedEventHandler(AddressOf OnVariableAdded)
            AddHandler Me.m_LayoutTemplate.VariableManager.VariableRemoved, New VariableManager.VariableRemovedEventHandler(AddressOf OnVariableRemoved)
            AddHandler Me.m_LayoutTemplate.VariableManager.VariableFullNameChanged, New VariableManager.VariableFullNameChangedEventHandler(AddressOf OnVariableFullNameChanged)
            AddHandler Me.m_LayoutTemplate.VariableManager.VariableTypeChanged, New VariableManager.VariableTypeChangedEventHandler(AddressOf OnVariableTypeChanged)

            'Initialize components.
            Me.InitializeComponent()
            ' Must run before CreateDynamicUIBuilder: the builder takes m_EditorCreator, which is
            ' assigned here, and subscribes to its events, which would fail on Nothing.
            Me.InitializeEditorServices()

            ' The menu is built once and reused for every group label.
            Me.CreateGroupContextMenu()
            Me.CreateDynamicUIBuilder()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Creates the application property editor services.
        ''' </summary>
        Private Sub InitializeEditorServices()

            'Property Editor UI Creator
            Me.m_EditorCreator = New DefaultLayoutPropertyEditorCreator(Me.LayoutTemplate)


            'Property Editor Layout Service.
            m_PropertyEditorLayoutService = New DefaultLayoutPropertyEditorLayoutService()
            ' Each service is created, kept in its own field and then registered, so editors can
            ' resolve it through the manager while this class can still call it directly.
            m_PropertyEditorServiceManager.RegisterService(m_PropertyEditorLayoutService)

            'Property Editor Mouse Events Service.
            m_PropertyEditorMouseEventsService = New DefaultLayoutPropertyEditorMouseEventsService()
            m_PropertyEditorServiceManager.RegisterService(m_PropertyEditorMouseEventsService)

            'Property Editor Selection Service.
            m_PropertyEditorSelectionService = New DefaultLayoutPropertyEditorSelectionService(Me.LayoutTemplate)
            ' Unlike the other services, the selection service needs the template.
            m_PropertyEditorServiceManager.RegisterService(m_PropertyEditorSelectionService)

            'Property Editor Tooltip Service.
            m_PropertyEditorTooltipService = New DefaultLayoutPropertyEditorTooltipService()
            ' Registration happens only here, so editors created later all see the same set of
            ' services.
            m_PropertyEditorServiceManager.RegisterService(m_PropertyEditorTooltipService)
        End Sub

        ''' <summary>
        ''' On dispose.
        ''' </summary>
        Protected Overridable Sub OnDispose() Handles MyClass.Disposed

            ' Make sure to clear selection before disposing everything
            Me.ClearSelection()

            ' Handlers are detached only when a template was supplied, mirroring the subscriptions
            ' made in the constructor.
            If Me.m_LayoutTemplate IsNot Nothing Then

                ' Leaving these attached would let the template's variable manager keep this
                ' disposed control alive and call BuildUI on it.
                RemoveHandler Me.m_LayoutTemplate.VariableManager.VariableAdded, AddressOf OnVariableAdded
                RemoveHandler Me.m_LayoutTemplate.VariableManager.VariableRemoved, AddressOf OnVariableRemoved
                RemoveHandler Me.m_LayoutTemplate.VariableManager.VariableTypeChanged, AddressOf OnVariableTypeChanged
                RemoveHandler Me.m_LayoutTemplate.VariableManager.VariableFullNameChanged, AddressOf OnVariableFullNameChanged

            End If

        End Sub

#Region "Editor Groups"

        ''' <summary>
        ''' Add a group of editor at the last index
        ''' </summary>
        ''' <param name="groupNode"></param>
        Public Function AddEditorGroup(groupNode As DefaultLayoutEditorGroupNode) As PropertyGroup

            ' -1 is the append marker that InsertEditorGroup turns into the current group count.
            Return Me.InsertEditorGroup(-1, groupNode)
        End Function

        ''' <summary>
        ''' Add a group of editor at the desired index.
        ''' </summary>
        ''' <param name="index"></param>
        ''' <param name="groupNode"></param>
        ''' <returns></returns>
        Public Function InsertEditorGroup(index As Integer, groupNode As DefaultLayoutEditorGroupNode) As PropertyGroup

            ' The collection instance created here is also the dictionary key that ties this UI
            ' group to its layout node.
            Dim editorGroupCollection As New DefaultLayoutEditorCollection()
            ' The property has an empty name; the group header shows the group name instead.
            Dim editorGroupProperty As New GenericProperty(Of DefaultLayoutEditorCollection)(Me, "", editorGroupCollection)

            ' The collection editor finds the add, addable-type and remove handlers by these
            ' method-name strings, so renaming AddContent, RequestAddableContentType or
            ' RemoveContent breaks them without a compile error.
            editorGroupProperty.AddAttribute(New ManageableCollectionAttribute(True) With {.AddContentMethodName = "AddContent", .RequestAddableContentTypeMethodName = "RequestAddableContentType", .RemoveContentMethodName = "RemoveContent"})

            ' The header takes the node's current name; a rename changes both this Name and the
            ' node's Name.
            Dim editorGroupContainer As New PropertyGroup(groupNode.Name.Value)
            editorGroupContainer.Properties.Add(editorGroupProperty)

            ' A negative index appends. With three groups, index -1 inserts at position 3, while
            ' index 1 puts the new group second. No rebuild happens here; callers must call
            ' BuildUI.
            Me.m_PropertyGroup.Insert(If(index >= 0, index, Me.m_PropertyGroup.Count), editorGroupContainer)

            ' Filling must follow the Insert so the group already holds its property at
            ' Properties(0).
            Me.FillEditorGroup(editorGroupContainer, groupNode)

            'Add the group to the group bind.
            m_GroupDictionary.Add(editorGroupCollection, groupNode)

            ' Returned so callers can work with the new group; the layout node is not changed
            ' here, and AddNewGroup inserts it separately.
            Return editorGroupContainer
        End Function

        ''' <summary>
        ''' Fills the editor group with the corresponding layout group node.
        ''' </summary>
        ''' <param name="group">The group that will be filled.</param>
        ''' <param name="groupNode">The layout group node used to fill the group.</param>
        Private Sub FillEditorGroup(group As PropertyGroup, groupNode As DefaultLayoutEditorGroupNode)

            ' Relies on InsertEditorGroup having placed the collection property first in the
            ' group.
            Dim editorGroupCollection As DefaultLayoutEditorCollection = DirectCast(group.Properties(0).Value, DefaultLayoutEditorCollection)
            editorGroupCollection.LayoutTemplate = Me.m_LayoutTemplate

            ' One collection element per child editor node, in the node's order, so the UI order
            ' matches the layout tree.
            For Each node As DefaultLayoutEditorNode In groupNode.ChildNodes

                Dim memberEditorCollection As New DefaultLayoutEditorCollectionElement(New DefaultLayoutEditorInfo(node))

                ' Each element gets the template as well as the collection, presumably for
                ' resolving its variable.
                memberEditorCollection.TemplateLayout = Me.m_LayoutTemplate
                editorGroupCollection.Add(memberEditorCollection)
            Next

        End Sub

#End Region

#Region "UI Building"

        ''' <summary>
        ''' Regenerates the ui from the property group collection.
        ''' </summary>
        Public Sub BuildUI()

            'Make sure to clear the selection before proceeding in rebuilding UI.
            Me.ClearSelection()

            ' Rebuilds all groups from scratch. Editors from the previous build go through
            ' OnLayoutEditorDisposing, and new ones come back through OnEditorCreating and
            ' OnEditorCreated.
            Me.m_DynamicUIBuilder.BuildUI(Me.pnlUIBuilder, Me.m_PropertyGroup)
        End Sub

#End Region

        ''' <summary>
        ''' Clears the current selection.
        ''' </summary>
        Public Sub ClearSelection()
            ' Used before rebuilds, on dispose and when switching to runtime mode, so no stale
            ' editor stays selected.
            Me.m_PropertyEditorSelectionService.ClearSelection()
        End Sub

        ''' <summary>
        ''' Runs for every editor the creator builds, including nested ones. Every editor gets the
        ''' shared services, while only layout editors are tracked and listened to.
        ''' </summary>
        Private Sub OnEditorCreated(sender As Object, e As EditorCreatedEventArgs)

            ' Without this the editor could not resolve the selection, mouse, layout or tooltip
            ' services.
            e.Editor.ServiceProvider = Me.m_PropertyEditorServiceManager

            If TypeOf e.Editor Is IDefaultLayoutPropertyEditor Then
                ' Tracked so the variable handlers can find editors by variable name;
                ' OnLayoutEditorDisposing removes each entry.
                Me.m_LayoutEditors.Add(DirectCast(e.Editor, IDefaultLayoutPropertyEditor))
                AddHandler DirectCast(e.Editor, IDefaultLayoutPropertyEditor).EditorDisposing, AddressOf OnLayoutEditorDisposing

                ' A model object may be absent, so the change subscription is conditional; the
                ' disposing handler applies the same test when detaching.
                If DirectCast(e.Editor, IDefaultLayoutPropertyEditor).ModelObject IsNot Nothing Then
                    AddHandler DirectCast(e.Editor, IDefaultLayoutPropertyEditor).ModelObject.PropertyChanged, AddressOf OnPropertyChanged
                End If

                ' Expression changes are reported through a separate event, and only model objects
                ' that implement the expression container interface expose it.
                If TypeOf DirectCast(e.Editor, IDefaultLayoutPropertyEditor).ModelObject Is IExpressionPropertyContainer Then
                    AddHandler DirectCast(DirectCast(e.Editor, IDefaultLayoutPropertyEditor).ModelObject, IExpressionPropertyContainer).PropertyExpressionChanged, AddressOf Me.OnPropertyExpressionChanged
                End If

            End If

        End Sub

        ''' <summary>
        ''' Sets the mode before the editor is built, so editors regenerated by BuildUI match the
        ''' template's current mode. ToggleDisplayMode handles editors that already exist.
        ''' </summary>
        Private Sub OnEditorCreating(sender As Object, e As EditorCreatingEventArgs)

            'Sets the correct DisplayMode at creation time.
            If TypeOf e.Editor Is CollectionPropertyEditor Then

                ' Design mode allows editing (Standard); any other mode shows the collection
                ' read-only.
                If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Design Then
                    e.Editor.DisplayMode = PropertyEditorDisplayMode.Standard
                Else
                    e.Editor.DisplayMode = PropertyEditorDisplayMode.Readonly
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reverses everything OnEditorCreated attached, so a disposed editor leaves no tracking
        ''' entry, selection entry or event link behind.
        ''' </summary>
        Private Sub OnLayoutEditorDisposing(sender As Object, e As EventArgs)
            Me.m_LayoutEditors.Remove(DirectCast(sender, IDefaultLayoutPropertyEditor))
            ' Casts the sender to PropertyEditor as well, so layout editors are expected to derive
            ' from it.
            m_PropertyEditorSelectionService.RemoveFromSelection(DirectCast(sender, PropertyEditor))

            RemoveHandler DirectCast(sender, IDefaultLayoutPropertyEditor).EditorDisposing, AddressOf OnLayoutEditorDisposing
            If DirectCast(sender, IDefaultLayoutPropertyEditor).ModelObject IsNot Nothing Then
                RemoveHandler DirectCast(sender, IDefaultLayoutPropertyEditor).ModelObject.PropertyChanged, AddressOf OnPropertyChanged
            End If

            If TypeOf DirectCast(sender, IDefaultLayoutPropertyEditor).ModelObject Is IExpressionPropertyContainer Then
                RemoveHandler DirectCast(DirectCast(sender, IDefaultLayoutPropertyEditor).ModelObject, IExpressionPropertyContainer).PropertyExpressionChanged, AddressOf Me.OnPropertyExpressionChanged
            End If

        End Sub

        ''' <summary>
        ''' Compares the expression texts rather than the objects, so replacing an expression with
        ''' one of identical text does not mark the project changed. A missing expression counts as
        ''' Nothing: going from Nothing to "A+1" notifies, while Nothing to Nothing does not.
        ''' </summary>
        Public Sub OnPropertyExpressionChanged(sender As Object, e As PropertyExpressionChangedEventArgs)

            Dim oldExpression = If(e.OldExpression IsNot Nothing, e.OldExpression.Text, Nothing)
            Dim newExpression = If(e.NewExpression IsNot Nothing, e.NewExpression.Text, Nothing)

            If Not String.Equals(oldExpression, newExpression) Then
                Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()
            End If

        End Sub

        ''' <summary>
        ''' Only real value changes mark the project changed, so events that report no change do not
        ''' make the project dirty.
        ''' </summary>
        Public Sub OnPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)

            If e.ValueChanged Then
                Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()
            End If

        End Sub

        ''' <summary>
        ''' A rebuild is needed only when some editor for this full name is the unknown-editor type.
        ''' The rebuild lets the creator produce editors for the variable that now exists.
        ''' </summary>
        Private Sub OnVariableAdded(sender As Object, e As VariableEventArgs)

            Dim editors = Me.FindVariableEditors(e.Variable)

            ' Any match triggers one rebuild, so no count is kept.
            If editors.OfType(Of DefaultLayoutUnknownPropertyEditor).Count() <> 0 Then
                Me.BuildUI()
            End If
        End Sub

        ''' <summary>
        ''' The variable manager may raise this on another thread. BeginInvoke queues the same
        ''' handler on the UI thread and returns at once, and the re-entered call then passes the
        ''' InvokeRequired check.
        ''' </summary>
        Private Sub OnVariableRemoved(sender As Object, e As VariableEventArgs)

            If InvokeRequired Then
                BeginInvoke(New Action(Of Object, Object)(AddressOf OnVariableRemoved), sender, e)
                Return
            End If

            ' One matching editor is enough to decide that a rebuild is needed, so the
            ' single-result lookup is used.
            Dim editor = Me.FindVariableEditor(e.Variable)

            If editor IsNot Nothing Then
                Me.BuildUI()
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds only when an unknown-type editor already bound to this variable is among the
        ''' matches, following the same rule as OnVariableAdded.
        ''' </summary>
        Private Sub OnVariableFullNameChanged(sender As Object, e As VariableFullNameChangedEventArgs)

            Dim editors = Me.FindVariableEditors(e.Variable)

            ' Editors whose type is already resolved are left as they are.
            If editors.OfType(Of DefaultLayoutUnknownPropertyEditor).Count() <> 0 Then
                Me.BuildUI()
            End If

        End Sub

        ''' <summary>
        ''' Marshalled to the UI thread like OnVariableRemoved, because BuildUI touches controls.
        ''' </summary>
        Private Sub OnVariableTypeChanged(sender As Object, e As VariableTypeChangedEventArgs)

            If InvokeRequired Then
                BeginInvoke(New Action(Of Object, Object)(AddressOf OnVariableTypeChanged), sender, e)
                Return
            End If

            ' An editor bound to this variable must be recreated to suit the new type, so any
            ' match rebuilds the whole UI.
            Dim editor = Me.FindVariableEditor(e.Variable)

            If editor IsNot Nothing Then
                Me.BuildUI()
            End If

        End Sub

        ''' <summary>
        ''' Converts the service's untyped event into this control's typed event.
        ''' </summary>
        Private Sub OnEditorSelectionChanged(sender As Object, e As EventArgs) Handles m_PropertyEditorSelectionService.SelectionChanged


            ' ToArray takes a snapshot, so listeners never see the selection list change under
            ' them.
            RaiseEvent SelectedEditorsChanged(Me, New SelectedEditorsChangedArgs(Me, Me.m_PropertyEditorSelectionService.SelectedEditors.ToArray()))

        End Sub

#End Region

#Region "Collection Handling"

        ''' <summary>
        ''' Called by the collection editor through the method name set in InsertEditorGroup. The
        ''' type argument is not used; new entries always come from variables picked in the dialog.
        ''' </summary>
        Private Sub AddContent(prop As ObjectProperty, type As Type, index As Integer)

            ' The property passed in is the one built in InsertEditorGroup, so its value is a key
            ' in m_GroupDictionary.
            Dim editorCollection As DefaultLayoutEditorCollection = DirectCast(prop, GenericProperty(Of DefaultLayoutEditorCollection)).Value
            Dim targetGroup As DefaultLayoutEditorGroupNode = m_GroupDictionary(editorCollection)
            ' Counts the variables inserted so far, so several picks keep their order after the
            ' requested index.
            Dim selectedCount As Integer = 0

            Using variableSelectionForm As New VariableSelectionForm
                variableSelectionForm.VariableManager = Me.LayoutTemplate.VariableManager
                variableSelectionForm.MultipleSelect = True
                variableSelectionForm.SelectionCallback = Sub(selectedVariables)

                                                              ' Closing the dialog with nothing picked leaves the
                                                              ' layout and UI unchanged.
                                                              If variableSelectionForm.SelectedVariables.Count = 0 Then
                                                                  Return
                                                              End If

                                                              For Each [Variable] As Variable In variableSelectionForm.SelectedVariables

                                                                  ' A negative index appends at the group's current
                                                                  ' end each time. Otherwise, with index 2 and three
                                                                  ' picks, the variables go to positions 2, 3 and 4.
                                                                  Dim insertIndex = If(index < 0, targetGroup.ChildNodes.Count, index + selectedCount)
                                                                  Dim editorInfo As New DefaultLayoutEditorNode
                                                                  ' The node stores only the variable's full name; the
                                                                  ' variable handlers match on this same string.
                                                                  editorInfo.VariableName.Value = [Variable].FullName.Value

                                                                  ' The layout tree is changed first; the UI
                                                                  ' collection below receives an element at the same
                                                                  ' position.
                                                                  targetGroup.ChildNodes.Insert(insertIndex, editorInfo)
                                                                  ' Notifies once per inserted variable, not once per
                                                                  ' dialog.
                                                                  Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()

                                                                  Dim collectionEditorContainer As New DefaultLayoutEditorCollectionElement(New DefaultLayoutEditorInfo(editorInfo))
                                                                  If insertIndex = -1 Then
                                                                      editorCollection.Add(collectionEditorContainer)
                                                                  Else
                                                                      editorCollection.Insert(insertIndex, collectionEditorContainer)
                                                                  End If

                                                                  ' Incremented after both inserts, so the next pick
                                                                  ' lands directly after this one.
                                                                  selectedCount += 1
                                                              Next

                                                          End Sub
                ' Modal, so the whole callback finishes before the dialog is disposed at End
                ' Using.
                variableSelectionForm.ShowDialog(Me)
            End Using

        End Sub

        ''' <summary>
        ''' Also called by name from the collection editor. The answer defaults to No (Button2), so
        ''' only an explicit Yes removes anything.
        ''' </summary>
        Private Sub RemoveContent(prop As ObjectProperty, obj As Object)
            If MessageBox.Show("Are you sure you want to remove this variable from the Configuration Assistant sheet?", ApplicationInformation.ApplicationName,
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' The element wraps editor info whose model object is the layout node; removing
                ' that node changes the saved layout.
                Dim layoutEditorNode As DefaultLayoutEditorNode = DirectCast(obj, DefaultLayoutEditorCollectionElement).EditorInfo.Value.ModelObject
                ' The project is notified only when a node was actually removed from the tree.
                If layoutEditorNode IsNot Nothing Then
                    layoutEditorNode.Remove()
                    Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()
                End If
                ' The element is removed from the UI collection even when it had no layout node,
                ' so the two stay in step.
                If TypeOf prop.Value Is IList Then
                    DirectCast(prop.Value, IList).Remove(obj)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Reports ObjectProperty as the only addable type, so the collection editor offers a
        ''' single add choice, which AddContent handles.
        ''' </summary>
        Private Function RequestAddableContentType(prop As ObjectProperty) As List(Of Type)
            Return {GetType(ObjectProperty)}.ToList()
        End Function

#End Region

#Region "Label Group Context Menu"

        ''' <summary>
        ''' One shared menu for every group label. Which group it acts on comes from
        ''' m_CurrentClickedGroup, set just before the menu is shown.
        ''' </summary>
        Private Sub CreateGroupContextMenu()

            ' Assigning the WithEvents field attaches the Opening handler to this new menu.
            Me.m_GroupLabelContextMenu = New ContextMenuStrip

            ' Add and Insert differ only in position: Add goes after the clicked group, and Insert
            ' goes before it.
            Dim addItem As New ToolStripMenuItem("Add") With {.Image = GplApplication.GetApplicationImage("Plus")}
            Dim InsertItem As New ToolStripMenuItem("Insert") With {.Image = GplApplication.GetApplicationImage("Plus")}
            Dim removeItem As New ToolStripMenuItem("Delete") With {.Image = GplApplication.GetApplicationImage("Delete")}
            Dim renameItem As New ToolStripMenuItem("Rename") With {.Image = GplApplication.GetApplicationImage("Rename")}

            ' Menu order is Add, Insert, Rename, Delete, which differs from the order the items
            ' are created.
            Me.m_GroupLabelContextMenu.Items.Add(addItem)
            Me.m_GroupLabelContextMenu.Items.Add(InsertItem)
            Me.m_GroupLabelContextMenu.Items.Add(renameItem)
            Me.m_GroupLabelContextMenu.Items.Add(removeItem)

            AddHandler addItem.Click, AddressOf GroupLabelAdd_Click
            AddHandler InsertItem.Click, AddressOf GroupLabelInsert_Click
            AddHandler removeItem.Click, AddressOf GroupLabelRemove_Click
            AddHandler renameItem.Click, AddressOf GroupLabelRename_Click

        End Sub

        ''' <summary>
        ''' Groups can only be changed in design mode; in runtime mode the menu never opens.
        ''' </summary>
        Private Sub ContextMenuStrip_Opening(sender As Object, e As CancelEventArgs) Handles m_GroupLabelContextMenu.Opening
            If Me.LayoutTemplate.DisplayMode = DefaultLayoutDisplayMode.Runtime Then
                e.Cancel = True
            End If
        End Sub
        ''' <summary>
        ''' With the first group clicked (index 0), the new group lands at index 1.
        ''' </summary>
        Private Sub GroupLabelAdd_Click(sender As Object, e As EventArgs)
            Me.AddNewGroup(Me.m_CurrentClickedGroup + 1)
        End Sub

        ''' <summary>
        ''' The last remaining group cannot be deleted. With only one group the check fails before
        ''' the confirmation appears, and nothing happens.
        ''' </summary>
        Private Sub GroupLabelRemove_Click(sender As Object, e As EventArgs)

            If Me.m_PropertyGroup.Count > 1 AndAlso MessageBox.Show($"Are you sure you want to delete {"group"} ""{Me.m_PropertyGroup(Me.m_CurrentClickedGroup).Name}"" and all its content?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' The node is found through the group's collection before the group is removed,
                ' because after RemoveAt the index refers to another group.
                Dim groupNode As DefaultLayoutEditorGroupNode = Me.m_GroupDictionary(DirectCast(Me.m_PropertyGroup(Me.m_CurrentClickedGroup).Properties(0).Value, DefaultLayoutEditorCollection))
                ' Removing the node from the tree makes the deletion persistent; RemoveAt then
                ' drops it from the UI source.
                groupNode.Remove()
                Me.m_PropertyGroup.RemoveAt(Me.m_CurrentClickedGroup)

                'regenerates ui
                Me.BuildUI()

                Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()

            End If

        End Sub

        ''' <summary>
        ''' VB's InputBox returns an empty string on Cancel, so Cancel and an empty entry both leave
        ''' the name unchanged.
        ''' </summary>
        Private Sub GroupLabelRename_Click(sender As Object, e As EventArgs)

            Dim newName As String = InputBox("Enter the new group name", ApplicationInformation.ApplicationName)

            If Not String.IsNullOrEmpty(newName) Then

                ' The new name is written to both the layout node and the PropertyGroup, so the
                ' header and the saved layout agree after the rebuild.
                Dim groupNode As DefaultLayoutEditorGroupNode = Me.m_GroupDictionary(DirectCast(Me.m_PropertyGroup(Me.m_CurrentClickedGroup).Properties(0).Value, DefaultLayoutEditorCollection))
                groupNode.Name.Value = newName
                Me.m_PropertyGroup(Me.m_CurrentClickedGroup).Name = newName

                'regenerates ui 
                Me.BuildUI()

                Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()

            End If

        End Sub

        ''' <summary>
        ''' Uses the clicked index as is, so the new group takes that slot and the clicked group
        ''' moves down by one.
        ''' </summary>
        Private Sub GroupLabelInsert_Click(sender As Object, e As EventArgs)

            Me.AddNewGroup(Me.m_CurrentClickedGroup)

        End Sub

        ''' <summary>
        ''' Adds a group at the desired index.
        ''' </summary>
        ''' <param name="index">The index where to insert the group.</param>
        Private Sub AddNewGroup(index As Integer)
            ' Cancel or empty input adds nothing, just as in a rename.
            Dim newName As String = InputBox("Enter the new group name", ApplicationInformation.ApplicationName)

            If Not String.IsNullOrEmpty(newName) Then

                ' Tag must hold the container node whose children are the groups. Its child index
                ' is assumed to match the index in m_PropertyGroup, so both inserts use the same
                ' position.
                Dim groupNode As New DefaultLayoutEditorGroupNode(newName)
                TryCast(Me.Tag, DefaultLayoutEditorContainerNode).ChildNodes.Insert(index, groupNode)
                ' Inserts the matching UI group and fills it from the new, still empty node.
                Me.InsertEditorGroup(index, groupNode)

                'regenerates ui 
                Me.BuildUI()

                ' Notified after the rebuild, once per added group.
                Me.LayoutTemplate.Application.ProjectManager.Project.NotifyProjectChanged()

            End If
        End Sub

#End Region

#Region "Toggle VB Editor Mode"

        ''' <summary>
        ''' Switches editors that already exist, with no rebuild; new editors pick up the template's
        ''' mode in OnEditorCreating.
        ''' </summary>
        Public Sub ToggleDisplayMode(displayMode As DefaultLayoutDisplayMode)

            Dim currentEditor As CollectionPropertyEditor

            Try

                ' Layout is suspended while every group's editor changes mode, and Finally always
                ' resumes it, even when a lookup or cast throws.
                LayoutLogic.SuspendLayout(Me)

                For i As Integer = 0 To Me.m_PropertyGroup.Count - 1
                    ' Looks up the control built for each group's collection property; it is cast
                    ' to CollectionPropertyEditor, whose display mode is then set.
                    currentEditor = DirectCast(ObjectBindingHelper.FindPropertyEditorControl(Me, Me.m_PropertyGroup(i).Properties(0)), CollectionPropertyEditor)

                    If displayMode = DefaultLayoutDisplayMode.Design Then
                        currentEditor.DisplayMode = PropertyEditorDisplayMode.Standard
                    Else
                        currentEditor.DisplayMode = PropertyEditorDisplayMode.Readonly
                    End If
                Next

                ' Leaving design mode also drops the selection, since selected editors become
                ' read-only.
                If displayMode = DefaultLayoutDisplayMode.Runtime Then
                    Me.ClearSelection()
                End If

            Finally
                LayoutLogic.ResumeLayout(Me)
            End Try

        End Sub

#End Region

#Region "Builder/Styler Initialisation"

        ''' <summary>
        ''' Called after InitializeEditorServices, whose m_EditorCreator is given to the builder and
        ''' then subscribed to here.
        ''' </summary>
        Private Sub CreateDynamicUIBuilder()

            Me.m_Styler = New DefaultLayoutLabelUIStyler
            ' Through this event each group header's label can receive the right-click handler.
            AddHandler Me.m_Styler.GroupStyled, AddressOf OnGroupStyled

            Me.m_DynamicUIBuilder = New DynamicUIBuilder
            Me.m_DynamicUIBuilder.EditorCreator = Me.m_EditorCreator
            Me.m_DynamicUIBuilder.GroupingStyler = Me.m_Styler

            ' The handlers are attached through the builder's EditorCreator property, which is the
            ' same m_EditorCreator instance.
            AddHandler Me.m_DynamicUIBuilder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
            AddHandler Me.m_DynamicUIBuilder.EditorCreator.EditorCreating, AddressOf OnEditorCreating

        End Sub

        ''' <summary>
        ''' Only headers of the layout's own panel type have the LabelMouseUp event, so other group
        ''' controls are skipped.
        ''' </summary>
        Private Sub OnGroupStyled(ByVal sender As Object, ByVal e As PropertyGroupStyledEventArgs)

            Dim groupControl As DefaultLayoutGroupHeaderPanel = TryCast(e.GroupControl, DefaultLayoutGroupHeaderPanel)

            If groupControl IsNot Nothing Then
                AddHandler groupControl.LabelMouseUp, AddressOf Group_LabelClick
            End If

        End Sub

#Region "Label group events"

        ''' <summary>
        ''' A right-click on a group label records that group's index and shows the shared menu at
        ''' the cursor.
        ''' </summary>
        Private Sub Group_LabelClick(sender As Object, e As DefaultLayoutCancelableMouseEventArgs)

            If e.Button = MouseButtons.Right Then
                ' The label's Tag holds its PropertyGroup; IndexOf finds it in m_PropertyGroup by
                ' reference.
                Dim currentGroup = TryCast(TryCast(sender, Label).Tag, PropertyGroup)
                If currentGroup IsNot Nothing Then
                    Me.m_CurrentClickedGroup = Me.m_PropertyGroup.IndexOf(currentGroup)
                    Me.m_GroupLabelContextMenu.Show(Cursor.Position)
                End If

                ' Every right-click is cancelled, even when no group was found, so the header does
                ' not handle it any further.
                e.Cancel = True
            End If

        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Returns the first tracked editor whose node names this variable, or Nothing. The
        ''' comparison is case-sensitive, so "Speed" and "speed" do not match.
        ''' </summary>
        Private Function FindVariableEditor([Variable] As [Variable]) As IDefaultLayoutPropertyEditor

            ' Editors without a model object are skipped.
            For Each groundEditor In Me.m_LayoutEditors

                Dim layoutEditorNode = groundEditor.ModelObject

                If layoutEditorNode IsNot Nothing AndAlso String.Equals(layoutEditorNode.VariableName.Value, [Variable].FullName.Value, StringComparison.InvariantCulture) Then

                    Return groundEditor

                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Same match rule as FindVariableEditor, but collects every editor bound to the variable.
        ''' The list is empty, never Nothing, when none match.
        ''' </summary>
        Private Function FindVariableEditors([Variable] As [Variable]) As List(Of IDefaultLayoutPropertyEditor)

            Dim editors As New List(Of IDefaultLayoutPropertyEditor)

            For Each groundEditor In Me.m_LayoutEditors

                Dim layoutEditorNode = groundEditor.ModelObject
                If layoutEditorNode IsNot Nothing AndAlso String.Equals(layoutEditorNode.VariableName.Value, [Variable].FullName.Value, StringComparison.InvariantCulture) Then
                    editors.Add(groundEditor)
                End If

            Next

            ' The callers only filter this list by editor type.
            Return editors

        End Function

    End Class

End Namespace
