' Builds a tree display control on top of ObjectTreeDisplayer whose property panels offer context
' menus for binding model properties to configuration variables, singly or by property group, plus
' a popup of recent and favorite units and an "unused resources" toolbar action. The constructor
' creates every popup and button once in the shared Toolbars collection. Each popup is opened by
' first storing its subject (a property editor, a property group container or an ObjectProperty)
' in the popup's SharedProps.Tag, and the BeforeToolDropdown and click handlers read that Tag
' back. Binding changes go through the project's BindingManager or the helper classes, then
' refresh the tree selection and call Project.NotifyProjectChanged. The control registers itself
' as a service on each assigned tree manager and listens for that manager's group-tool refresh
' requests; Dispose detaches the popup handlers.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Runtime
Imports Braretix.Win
Imports Braretix.Win.Controls
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinToolTip
Imports System.Runtime.InteropServices

Namespace UIPlatforms.Common

    ''' <summary>
    ''' This display control can be used to show a hierarchical representation of GPL model objects. 
    ''' It provides a generic way for adding, modifying and removing resource objects contained in the tree
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CommonObjectTreeDisplayer
        Inherits ObjectTreeDisplayer
        Implements IPropertyEditorMenuService
        Implements IPropertyEditorMouseEventsService
        Implements IPropertyEditorBindingTooltipService
        Implements IPropertyGroupContainerToolService
        Implements Braretix.Network.Win.IToolTipService

#Region "Public and Protected Properties and References"

        ''' <summary>
        ''' The current project
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public ReadOnly Property Project As Project
            Get
                ' Resolves the project through the tree manager, so it is Nothing until a manager
                ' is assigned. The DirectCast assumes any assigned manager is a
                ' DisplayableResourceManager and throws InvalidCastException for any other manager
                ' type; the recent-unit handlers and OnEditUnusedObjects below make the same cast.
                Return If(TreeManager Is Nothing, Nothing, DirectCast(TreeManager, DisplayableResourceManager).Application.ProjectManager.Project)
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Runs before any tree manager exists, so the creation methods only build tools and attach
        ''' handlers. Nothing here touches the project. The tools are built once and reused each
        ''' time a popup opens, and the key constants below are the only link between creation,
        ''' visibility toggling, click handling and RemoveHanders.
        ''' </summary>
        Public Sub New()

            'Variable and bindings popup menu
            CreateEditorPopupMenu()
            'PropertyGroup Var/Bind popup menu
            CreatePropertyGroupPopupMenu()

            'Clean Unused Object
            CreateEditUnusedObjectTool()
            'Recent Unit List popup menu
            CreateRecentUnitsPopupMenu()

        End Sub

#End Region

#Region "Property Editor Popup Menu"

        ''' <summary>
        ''' Keys of the tools in Toolbars.Tools. Handlers look tools up by these strings, so a key
        ''' changed here must match everywhere it is used, including RemoveHanders.
        ''' </summary>
        Private Const EditorPopupKey As String = "EditorPopup"
        Private Const PropertyGroupPopupKey As String = "PropertyGroupPopup"
        Private Const CopyPropertyPathToolKey As String = "Editor_CopyPropertyPath"
        Private Const CreateVariableToolKey As String = "Editor_CreateVariable"
        Private Const BindToVariableToolKey As String = "Editor_BindToVariable"
        Private Const RemoveBindingToolKey As String = "Editor_RemoveBinding"
        Private Const GoToVariableToolKey As String = "Editor_GoToVariable"
        Private Const PropertyGroupCreateVariableGroupToolKey As String = "PropertyGroup_CreateVariableGroup"
        Private Const PropertyGroupBindToVariableGroupToolKey As String = "PropertyGroup_BindToVariableGroup"
        Private Const PropertyGroupRemoveBindingsToolKey As String = "PropertyGroup_RemoveBindings"

        ''' <summary>
        ''' Each tool is added to the root Toolbars.Tools collection first, and then an instance of
        ''' it is added to the popup by key. SharedProps set on the root tool (caption, image,
        ''' visibility, tag) therefore apply to that instance. The resulting layout is Copy Property
        ''' Path, then a separator, then the two binding-creation items, then Go To Variable and
        ''' Remove Binding, each after its own separator.
        ''' </summary>
        Private Sub CreateEditorPopupMenu()

            ' Create the Editor context menu:
            Dim editorPopup As New PopupMenuTool(EditorPopupKey)
            Toolbars.Tools.Add(editorPopup)

            ' BeforeToolDropdown fires on every opening, which is where the items are shown or
            ' hidden for the editor currently stored in the Tag.
            AddHandler editorPopup.BeforeToolDropdown, AddressOf Me.OnBeforeEditorPopupDropDown

            ' Add the 'Copy Property Path' button (1st ting in the btton group)
            Dim copyPropertyPathTool As New ButtonTool(CopyPropertyPathToolKey)
            copyPropertyPathTool.SharedProps.Caption = "Copy Property Path"
            copyPropertyPathTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Copy")
            Toolbars.Tools.Add(copyPropertyPathTool)
            editorPopup.Tools.AddTool(copyPropertyPathTool.Key)

            AddHandler copyPropertyPathTool.ToolClick, AddressOf Me.OnCopyPropertyPathToolClicked

            ' Add the 'Create Variable' button (2nd thing in the button group)
            Dim createVariableTool As New ButtonTool(CreateVariableToolKey)
            createVariableTool.SharedProps.Caption = "Bind to New Configuration Variable..."
            createVariableTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("AddVariable")
            Toolbars.Tools.Add(createVariableTool)
            ' IsFirstInGroup is set on the instance returned by AddTool, so the separator belongs
            ' to this popup only.
            editorPopup.Tools.AddTool(createVariableTool.Key).InstanceProps.IsFirstInGroup = True

            AddHandler createVariableTool.ToolClick, AddressOf Me.OnCreateVariableToolClicked

            ' Add the 'Bind To Variable' button (3rd thing in the button group)
            Dim bindToVariableTool As New ButtonTool(BindToVariableToolKey)
            bindToVariableTool.SharedProps.Caption = "Bind to Existing Configuration Variable..."
            bindToVariableTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("BindToVariable")
            Toolbars.Tools.Add(bindToVariableTool)
            editorPopup.Tools.AddTool(bindToVariableTool.Key)

            AddHandler bindToVariableTool.ToolClick, AddressOf Me.OnBindToVariableToolClicked

            ' Add the 'Go To Variable' button (1st thing in its own group)
            Dim goToVariableTool As New ButtonTool(GoToVariableToolKey)
            goToVariableTool.SharedProps.Caption = "Go to Configuration Variable"
            goToVariableTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("GoToVariable")
            Toolbars.Tools.Add(goToVariableTool)
            editorPopup.Tools.AddTool(goToVariableTool.Key).InstanceProps.IsFirstInGroup = True

            AddHandler goToVariableTool.ToolClick, AddressOf Me.OnGoToVariableToolClicked

            ' Add the 'Remove Binding' button (1st thing in its own group)
            Dim removeBindingTool As New ButtonTool(RemoveBindingToolKey)
            removeBindingTool.SharedProps.Caption = "Remove Binding"
            removeBindingTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("RemoveBinding")
            Toolbars.Tools.Add(removeBindingTool)
            editorPopup.Tools.AddTool(removeBindingTool.Key).InstanceProps.IsFirstInGroup = True

            AddHandler removeBindingTool.ToolClick, AddressOf Me.OnRemoveBindingToolClicked
        End Sub

        ''' <summary>
        ''' The editor is the one IPropertyEditorMenuService_ShowContextMenu stored in the Tag. When
        ''' that Tag is empty, or when CanShowContextMenuOnEditor rejects the editor at opening
        ''' time, the drop-down is cancelled and nothing is shown.
        ''' </summary>
        Private Sub OnBeforeEditorPopupDropDown(sender As Object, e As BeforeToolDropdownEventArgs)
            Dim editor = TryCast(e.Tool.SharedProps.Tag, PropertyEditor)
            If editor Is Nothing Then
                e.Cancel = True
                Return
            End If

            If Not CanShowContextMenuOnEditor(editor) Then
                e.Cancel = True
                Return
            End If

            ' A missing BindablePropertyAttribute counts as bindable. For example, for a property
            ' marked not bindable that still has an incoming binding from a Variable,
            ' CanShowContextMenuOnEditor returns True and the three items below are hidden. Only
            ' Remove Binding and Go to Configuration Variable stay visible.
            Dim bindableAttribute = editor.BoundProperty.GetAttribute(Of BindablePropertyAttribute)()

            Toolbars.Tools(CopyPropertyPathToolKey).SharedProps.Visible = (bindableAttribute Is Nothing) OrElse bindableAttribute.Bindable
            Toolbars.Tools(CreateVariableToolKey).SharedProps.Visible = (bindableAttribute Is Nothing) OrElse bindableAttribute.Bindable
            Toolbars.Tools(BindToVariableToolKey).SharedProps.Visible = (bindableAttribute Is Nothing) OrElse bindableAttribute.Bindable
            Toolbars.Tools(RemoveBindingToolKey).SharedProps.Visible = editor.BoundProperty.HasIncomingBinding
            ' Go To is offered only when the binding source is a Variable, because
            ' OnGoToVariableToolClicked can only locate a Variable in the tree.
            Toolbars.Tools(GoToVariableToolKey).SharedProps.Visible = editor.BoundProperty.HasIncomingBinding AndAlso TypeOf editor.BoundProperty.IncomingBinding.Source Is Variable
        End Sub

        ''' <summary>
        ''' Builds a simplified query path for the editor's property, taken relative to the
        ''' container of the first selected tree object, and places it on the clipboard. When the
        ''' path is Nothing or empty, the clipboard is cleared, so stale text is not left behind.
        ''' The method returns quietly when there is no editor in the Tag or the selection is not a
        ''' property container.
        ''' </summary>
        Private Sub OnCopyPropertyPathToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim editor = TryCast(Toolbars.Tools(EditorPopupKey).SharedProps.Tag, PropertyEditor)
            If editor Is Nothing Then
                Return
            End If

            Dim selectedObject = Me.SelectedObjects.Item(0)
            If selectedObject Is Nothing OrElse Not TypeOf selectedObject Is PropertyContainerDisplayableObject Then
                Return
            End If

            Dim propertyContainer = DirectCast(selectedObject, PropertyContainerDisplayableObject).Container
            Dim queryOptions As New QueryBuildingOptions()
            queryOptions.RepresentationMode = QueryRepresentation.Simplified
            Dim Path As String = ObjectPropertyQueryHelper.BuildPropertyQuery(propertyContainer, editor.BoundProperty, queryOptions)

            Try
                If String.IsNullOrEmpty(Path) Then
                    Clipboard.Clear()
                Else
                    Clipboard.SetText(Path)
                End If
            Catch ex As ExternalException
                ErrorManager.LogError(ex, "Clipboard already in use. ") ' Continue 

                ' Clipboard operations can fail depending on the machine configuration
                ' Just ignore the error, it is not a vital to define or change what was or is inside the clipboard

            End Try

        End Sub

        ''' <summary>
        ''' Flow: guard checks, then confirmation if the property is already bound, then a creator
        ''' dialog that proposes a name derived from the property by the device platform's
        ''' DefaultVariableNameResolver. After that the method creates the variable, saves it, adds
        ''' it to the group the user picked, binds it to the property and refreshes. DevicePlatform
        ''' is required because the resolver comes from it.
        ''' </summary>
        Private Sub OnCreateVariableToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim editor = TryCast(Toolbars.Tools(EditorPopupKey).SharedProps.Tag, PropertyEditor)
            If editor Is Nothing OrElse Project Is Nothing OrElse Project.DevicePlatform Is Nothing Then
                Return
            End If

            If editor.BoundProperty.HasIncomingBinding Then
                'Ask for confirmation
                If Not ConfirmBindingReplacement(editor.BoundProperty.IncomingBinding) Then
                    Return
                End If
            End If

            Dim variableName As String
            Dim selectedGroup As ITreeNodeContainer(Of IVariableComponent)

            ' The name and target group are copied out inside the Using block, before the form is
            ' disposed. Cancelling the dialog returns before any model change.
            Using variableCreator As New VariableCreatorForm(Project.VariableManager)
                variableCreator.VariableName = SimpleVariableCreationHelper.GetVariableNameFromProperty(editor.BoundProperty, Project.DevicePlatform.DefaultVariableNameResolver)
                If variableCreator.ShowDialog() <> DialogResult.OK Then
                    Return
                End If
                variableName = variableCreator.VariableName
                selectedGroup = variableCreator.SelectedVariableGroup
            End Using

            ' When the helper returns Nothing, no variable is saved, no binding is made and no
            ' refresh or notification happens.
            Dim newVariable = SimpleVariableCreationHelper.CreateVariableFromProperty(editor.BoundProperty, Project, variableName)
            If newVariable IsNot Nothing Then
                'Save and update the treeNodeContrainer
                newVariable.Save()
                ' The variable is saved before it is inserted under the group chosen in the
                ' dialog.
                selectedGroup.ChildNodes.Add(newVariable)

                'Create the binding between the created variable and the original property
                Dim creationOptions As BindingCreationOptions = New BindingCreationOptions()
                ' The new variable is the binding source and the property the target. This
                ' create-new path passes TargetFromSource, while OnBindToVariableToolClicked
                ' passes SourceFromTarget for an existing variable, so each handler sets its own
                ' direction.
                creationOptions.UpdateMode = BindingUpdateMode.Forced
                creationOptions.UpdateDirection = BindingUpdateDirection.TargetFromSource
                Project.BindingManager.CreateBinding(newVariable, editor.BoundProperty, creationOptions)
                'Refresh and notify the project
                TreeManager.RefreshSelection()
                Project.NotifyProjectChanged()
            End If
        End Sub

        ''' <summary>
        ''' Lets the user pick one existing SimpleVariable and binds it to the editor's property,
        ''' after confirming the replacement of any existing binding. Cancelling either the
        ''' confirmation or the selector leaves the model unchanged.
        ''' </summary>
        Private Sub OnBindToVariableToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim editor = TryCast(Toolbars.Tools(EditorPopupKey).SharedProps.Tag, PropertyEditor)
            If editor Is Nothing OrElse Project Is Nothing Then
                Return
            End If

            If editor.BoundProperty.HasIncomingBinding Then
                'Ask for confirmation
                If Not ConfirmBindingReplacement(editor.BoundProperty.IncomingBinding) Then
                    Return
                End If
            End If

            Dim selectedVariable As SimpleVariable = Nothing
            'display the variable selector form
            Using variableSelector As VariableSelectionForm = New VariableSelectionForm()
                ' Reaches the same project as the Project property, by the same
                ' DisplayableResourceManager cast.
                variableSelector.VariableManager = DirectCast(TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.VariableManager
                variableSelector.MultipleSelect = False
                variableSelector.SelectableTypes.AddRange({GetType(SimpleVariable)})
                ' Select Case True takes the first case that holds, in order. Live variables are
                ' rejected first. A String property accepts only String variables, and a Boolean
                ' property only Boolean variables. Enum and unit editors accept Enum or Numeric
                ' variables, while other enum or numeric value types accept only Numeric ones. For
                ' example, a numeric property shown by a UnitPropertyEditor matches the editor
                ' case before the numeric case, so Enum variables are offered too. Any other value
                ' type is rejected.
                variableSelector.SelectionPredicate =
                    Function(var As IVariableComponent)
                        Select Case True

                            Case TypeOf var Is ILiveVariable
                                Return False

                            Case editor.BoundProperty.ValueType Is GetType(String)
                                Return DirectCast(var, SimpleVariable).SimpleValueType.Value = SimpleVariableType.String

                            Case editor.BoundProperty.ValueType Is GetType(Boolean)
                                Return DirectCast(var, SimpleVariable).SimpleValueType.Value = SimpleVariableType.Boolean

                            Case TypeOf editor Is EnumPropertyEditor,
                                 TypeOf editor Is UnitPropertyEditor
                                Return DirectCast(var, SimpleVariable).SimpleValueType.Value = SimpleVariableType.Enum OrElse
                                       DirectCast(var, SimpleVariable).SimpleValueType.Value = SimpleVariableType.Numeric

                            Case editor.BoundProperty.ValueType.IsEnum,
                                 SimpleVariable.NumericTypes.Contains(editor.BoundProperty.ValueType)
                                Return DirectCast(var, SimpleVariable).SimpleValueType.Value = SimpleVariableType.Numeric

                            Case Else
                                Return False

                        End Select
                    End Function
                ' Only the first selected variable is used, matching MultipleSelect = False. A
                ' cancelled dialog or an empty selection leaves selectedVariable as Nothing, and
                ' nothing is bound.
                If variableSelector.ShowDialog(Me) = DialogResult.OK AndAlso _
                        variableSelector.SelectedVariables.Count <> 0 Then
                    'We're supposed to have only one selected variable
                    selectedVariable = DirectCast(variableSelector.SelectedVariables.Item(0), SimpleVariable)
                End If
            End Using

            If selectedVariable IsNot Nothing Then
                'Create bindings dynamically
                Dim binding_creation_opts = New BindingCreationOptions()
                binding_creation_opts.UpdateMode = BindingUpdateMode.Forced
                ' This bind-to-existing path uses SourceFromTarget, in contrast with the
                ' TargetFromSource used when a new variable is created.
                binding_creation_opts.UpdateDirection = BindingUpdateDirection.SourceFromTarget
                Project.BindingManager.CreateBinding(selectedVariable, editor.BoundProperty, binding_creation_opts)
                TreeManager.RefreshSelection()
                Project.NotifyProjectChanged()
            End If
        End Sub

        ''' <summary>
        ''' The guard repeats the visibility test from OnBeforeEditorPopupDropDown, so the cast
        ''' below is only reached for a Variable source.
        ''' </summary>
        Private Sub OnGoToVariableToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim editor = TryCast(Toolbars.Tools(EditorPopupKey).SharedProps.Tag, PropertyEditor)
            If editor Is Nothing OrElse Project Is Nothing OrElse Not editor.BoundProperty.HasIncomingBinding OrElse Not TypeOf editor.BoundProperty.IncomingBinding.Source Is Variable Then
                Return
            End If

            ' The search matches the tree object whose Container is this very Variable instance
            ' (reference comparison with Is), and then asks the manager to select it, which moves
            ' the tree to that variable.
            Dim sourceVariable = DirectCast(editor.BoundProperty.IncomingBinding.Source, Variable)

            'Ask the tree manager to find and select the object
            TreeManager.RequestSelection({TreeManager.FindObject(Of PropertyContainerDisplayableObject)(Function(obj) obj.Container Is sourceVariable)})
        End Sub

        ''' <summary>
        ''' Disposing the incoming binding is how the binding is removed. The selection refresh then
        ''' redraws the editor without its bound state.
        ''' </summary>
        Private Sub OnRemoveBindingToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim editor = TryCast(Toolbars.Tools(EditorPopupKey).SharedProps.Tag, PropertyEditor)
            If editor Is Nothing OrElse editor.BoundProperty.IncomingBinding Is Nothing Then
                Return
            End If

            'Remove and update the binding
            editor.BoundProperty.IncomingBinding.Dispose()
            TreeManager.RefreshSelection()
            Project.NotifyProjectChanged()
        End Sub

#End Region

#Region "Property Group popup menu"


#Region " Property Group Variable and Binding Inteface and Constants "

        ''' <summary>
        ''' Create a new GPL variable group for a property group
        ''' </summary>
        ''' <param name="container">The object that own the properties</param>
        ''' <param name="propertyGroup">The group of properties</param>
        ''' <returns>The created variable group</returns>
        ''' <remarks></remarks>
        Private Function CreateNewConfigVariableGroup(ByVal container As IObjectPropertyContainer, ByVal propertyGroup As PropertyGroup) As VariableGroup

            ' Returns Nothing on missing input, on a cancelled dialog, or when the helper creates
            ' nothing. Both callers then skip the binding step.
            If container Is Nothing OrElse propertyGroup Is Nothing OrElse Project Is Nothing Then
                Return Nothing
            End If

            Dim variableGroupName As String
            Dim selectedGroup As ITreeNodeContainer(Of IVariableComponent)

            Using variableGroupCreator As New VariableCreatorForm(Project.VariableManager)

                ' Switches the shared creator form into variable-group mode. The proposed group
                ' name is derived from the property group.
                variableGroupCreator.VariableComponentType = GetType(VariableGroup)
                variableGroupCreator.VariableGroupName = BindableVariableGroupCreationHelper.GetVariableGroupNameFromPropertyGroup(propertyGroup)
                If variableGroupCreator.ShowDialog() <> DialogResult.OK Then
                    Return Nothing
                End If
                variableGroupName = variableGroupCreator.VariableGroupName
                selectedGroup = variableGroupCreator.SelectedVariableGroup

            End Using

            ' Create variable group and add it to the selected group's children
            Dim varGroup = BindableVariableGroupCreationHelper.CreateVariableGroupFromPropertyGroup(TryCast(selectedGroup, VariableGroup), Project, propertyGroup, variableGroupName, container)
            If varGroup IsNot Nothing Then
                varGroup.Save()
                selectedGroup.ChildNodes.Add(varGroup)
            End If

            Return varGroup

        End Function

        ''' <summary>
        ''' Display the variable group selection form
        ''' </summary>
        ''' <param name="propertyGroup">The group of properties</param>
        ''' <returns>The selected variable group</returns>
        ''' <remarks></remarks>
        Private Function SelectConfigVariableGroup(ByVal propertyGroup As PropertyGroup) As VariableGroup
            ' Shows a single-selection picker limited to VariableGroups and returns the first
            ' chosen group, or Nothing when the user cancels or has no project or group.
            If propertyGroup Is Nothing OrElse Project Is Nothing Then
                Return Nothing
            End If

            Dim selectedVariableGroup As VariableGroup = Nothing

            ' Display the variable group selector form
            Using formVarGroupSelector As New VariableSelectionForm
                formVarGroupSelector.Text = "Configuration Variable Group Selector"
                formVarGroupSelector.VariableManager = Project.VariableManager
                formVarGroupSelector.MultipleSelect = False
                formVarGroupSelector.SelectableTypes.AddRange({GetType(VariableGroup)})
                ' Filters the picker. Variables are rejected. A VariableGroup is accepted when it
                ' is binding-enabled itself, or when HasVariableGroupBindingEnabledChild reports a
                ' binding-enabled child group.
                formVarGroupSelector.SelectionPredicate =
                    Function(var As IVariableComponent)
                        Dim resp = True

                        Select Case True

                            Case TypeOf var Is Variable
                                resp = False

                            Case TypeOf var Is VariableGroup

                                ' From the OG code
                                ' Can only bind if the variable group is BindingEnabled 
                                ' If not binding enabled, check if child variable groups are binding enabled
                                If CType(var, VariableGroup).BindingEnabled.Value Then

                                    ' I'm so NOT confortable with this statement... This is so stupid...
                                    ' But we have to deal with the OG bug!
                                    ' When a grp is BindingEnabled, we allowed binding even if its structure does not match property group structure
                                    ' Just dont't warn the user if we can have artefacts here. Many bindings were allowed, and we can't do much now

                                    ' So the case is : if BindingEnabled -> we can bind

                                    Return True
                                End If

                                ' So we have VariableGroup but not binding enabled.
                                ' Now check if one of its child variable groups is binding enabled.

                                If BindableVariableGroupCreationHelper.HasVariableGroupBindingEnabledChild(CType(var, VariableGroup), True) Then
                                    Return True
                                End If

                                resp = False

                            Case Else
                                resp = False

                        End Select

                        Return resp
                    End Function

                ' Runs on the user's selection, and throws ArgumentException for any selected
                ' component that is not a binding-enabled VariableGroup. A group accepted by the
                ' predicate only because one of its children is binding-enabled therefore still
                ' fails here.
                formVarGroupSelector.ValidationCallback =
                    Sub(selectedVariableComponents As List(Of IVariableComponent))

                        ' From the OG code
                        ' Can only bind if the variable group is BindingEnabled 
                        ' Can only bind if the Variable member is a VariableGroup

                        ' Apply this only to the selected VariableGroup.

                        For Each var In selectedVariableComponents
                            If TypeOf var Is VariableGroup Then
                                If Not CType(var, VariableGroup).BindingEnabled.Value Then
                                    Throw New ArgumentException(String.Format("The variable group '{0}' is not binding enabled", var.Name))
                                End If
                            Else
                                Throw New ArgumentException(String.Format("'{0}' is not a variable group", var.Name))
                            End If
                        Next

                    End Sub

                ' Unlike the single-variable selector, this dialog is shown without an owner
                ' window.
                If formVarGroupSelector.ShowDialog() = DialogResult.OK AndAlso
                        formVarGroupSelector.SelectedVariableGroups.Count <> 0 Then
                    ' We're only allowed to select one variable group anyway
                    selectedVariableGroup = formVarGroupSelector.SelectedVariableGroups.Item(0)
                End If

            End Using

            Return selectedVariableGroup

        End Function

        ''' <summary>
        ''' Dynamically create bindings between the group and the variables of the group
        ''' </summary>
        ''' <param name="container">The object that own the properties</param>
        ''' <param name="propertyGroup">The group of properties to be used</param>
        ''' <param name="variableGroup">The existing variable group</param>
        ''' <param name="recursive">Should we create bindings for sub-groups?</param>
        Private Sub CreateVariableGroupBindings(ByVal container As IObjectPropertyContainer, ByVal propertyGroup As PropertyGroup, variableGroup As VariableGroup, creationOptions As BindingCreationOptions, ByVal recursive As Boolean)

            ' Layout of the current display control is suspended while the helper creates many
            ' bindings and the selection is refreshed, and resumed before the project is notified.
            ' This avoids a relayout for each editor that changes. The recursive flag is passed
            ' through to the helper: the create-new path passes True and the bind-existing path
            ' passes False.
            If container Is Nothing OrElse propertyGroup Is Nothing OrElse variableGroup Is Nothing OrElse Project Is Nothing Then
                Return
            End If

            If CurrentDisplayControl IsNot Nothing Then
                LayoutLogic.SuspendLayout(CurrentDisplayControl)
            End If

            ' Create or update the bindings between each variable of this variable group
            ' and its corresponding properties in the corresponding group
            VariableGroupBindingHelper.CreateBindings(Project, variableGroup, container, ObjectPropertyContainerHelper.GetPropertyGroupProperties(propertyGroup, True), creationOptions, recursive)

            TreeManager.RefreshSelection()

            If CurrentDisplayControl IsNot Nothing Then
                LayoutLogic.ResumeLayout(CurrentDisplayControl)
            End If

            Project.NotifyProjectChanged()
        End Sub

        ''' <summary>
        ''' Remove all the bindings for all the properties into a propertyGroup
        ''' </summary>
        ''' <param name="propertyGroup">The property group</param>
        ''' <param name="allowedToAskConfirmation">Use to prevent the display of the confirmation dialog</param>
        Private Sub RemovePropertyGroupBindings(ByVal propertyGroup As PropertyGroup, ByVal allowedToAskConfirmation As Boolean)
            ' With allowedToAskConfirmation set to False, bindings are removed without asking. The
            ' only caller passes True.
            If propertyGroup Is Nothing OrElse Project Is Nothing Then
                Return
            End If

            ' Get the bindings
            Dim lstBindings = ObjectPropertyBindingHelper.GetPropertiesIncommingBindings(propertyGroup.Properties, True)

            ' The default answer is Yes when bindings exist and No when there are none, so an
            ' empty group never removes anything or shows a dialog.
            Dim res As DialogResult = CType(If(lstBindings.Count > 0, DialogResult.Yes, DialogResult.No), DialogResult)

            If allowedToAskConfirmation AndAlso lstBindings.Count > 0 Then
                ' The text adapts to the count. With 1 binding it reads "has 1 binding. Do you
                ' really want to remove this binding?", and with 3 it reads "has 3 bindings. Do
                ' you really want to remove all these bindings?"
                res = MessageBox.Show(String.Format("The '{0}' section has {1} binding{2}.{3}Do you really want to remove {4}?",
                                        propertyGroup.Name,
                                        lstBindings.Count,
                                        If(lstBindings.Count > 1, "s", ""),
                                        Environment.NewLine,
                                         If(lstBindings.Count > 1, "all these bindings", "this binding")),
                                      ApplicationInformation.ApplicationName,
                                        MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Question)
            End If

            If res = DialogResult.Yes Then

                'Suspend the layout
                If CurrentDisplayControl IsNot Nothing Then
                    LayoutLogic.SuspendLayout(CurrentDisplayControl)
                End If

                ' Remove the bindings of all properties into the property group
                ObjectPropertyBindingHelper.DisposePropertiesIncommingBindings(propertyGroup.Properties, True)

                ' Refresh and update the layout
                TreeManager.RefreshSelection()

                'Resume the layout
                If CurrentDisplayControl IsNot Nothing Then
                    LayoutLogic.ResumeLayout(CurrentDisplayControl)
                End If

                'Update the project
                Project.NotifyProjectChanged()
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when the user answers Yes. A Nothing binding returns False, which
        ''' makes both callers abort. The variable name falls back to "&lt;Undefined&gt;" when the
        ''' source is not a Variable. The property name uses DisplayName when it is non-empty, falls
        ''' back to Name otherwise, and stays "&lt;Undefined&gt;" when the target is not an
        ''' ObjectProperty.
        ''' </summary>
        Private Function ConfirmBindingReplacement(ByVal existingBinding As IBinding) As Boolean
            If existingBinding Is Nothing Then
                Return False
            End If

            Dim existingVariableName As String = "<Undefined>"

            If TypeOf existingBinding.Source Is Variable Then
                existingVariableName = CType(existingBinding.Source, Variable).Name.Value
            End If

            Dim propertyName As String = "<Undefined>"

            If TypeOf existingBinding.Target Is ObjectProperty Then
                Dim objectProperty = CType(existingBinding.Target, ObjectProperty)
                If Not String.IsNullOrEmpty(objectProperty.DisplayName) Then
                    propertyName = objectProperty.DisplayName
                Else
                    propertyName = objectProperty.Name
                End If
            End If

            'Ask for confirmation
            Return MessageBox.Show(
                String.Format("The '{0}' property is already bound to the variable '{1}'. Do you want to replace this binding?", propertyName, existingVariableName),
                ApplicationInformation.ApplicationName,
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question) = DialogResult.Yes

        End Function

        ''' <summary>
        ''' Attached to the tree manager's GroupToolsRefreshRequested event in AssignTreeManager. It
        ''' rebuilds the menu button of the group panel named in the event arguments.
        ''' </summary>
        Protected Sub OnGroupToolsRefreshRequested(sender As Object, e As LabeledPropertyGroupPanelEventArgs)
            RefreshPropertyGroupContainerTools(e.Group)
        End Sub

#End Region


        ''' <summary>
        ''' Same two-step tool pattern as the editor popup. The layout is the two variable-group
        ''' binding items, then a separator, then Remove Bindings.
        ''' </summary>
        Private Sub CreatePropertyGroupPopupMenu()

            ' Create the Property Group context menu:
            Dim PropertyGroupPopup As New PopupMenuTool(PropertyGroupPopupKey)
            Toolbars.Tools.Add(PropertyGroupPopup)

            AddHandler PropertyGroupPopup.BeforeToolDropdown, AddressOf Me.OnBeforePropertyGroupPopupDropDown

            ' Add the 'Bind to New Configuration Variable Group' button (1st thing in the btton group)
            Dim CreateVariableGroupTool As New ButtonTool(PropertyGroupCreateVariableGroupToolKey)
            CreateVariableGroupTool.SharedProps.Caption = "Bind to New Configuration Variable Group..."
            CreateVariableGroupTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("AddVariableGroup")
            Toolbars.Tools.Add(CreateVariableGroupTool)
            PropertyGroupPopup.Tools.AddTool(CreateVariableGroupTool.Key)

            AddHandler CreateVariableGroupTool.ToolClick, AddressOf Me.OnPropertyGroupCreateVariableGroupToolClicked

            ' Add the 'Bind to Existing Configuration Variable Group' button (2nd thing in the button group)
            Dim BindToVariableGroupTool As New ButtonTool(PropertyGroupBindToVariableGroupToolKey)
            BindToVariableGroupTool.SharedProps.Caption = "Bind to Existing Configuration Variable Group..."
            BindToVariableGroupTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("BindToVariableGroup")
            Toolbars.Tools.Add(BindToVariableGroupTool)
            PropertyGroupPopup.Tools.AddTool(BindToVariableGroupTool.Key)

            AddHandler BindToVariableGroupTool.ToolClick, AddressOf Me.OnPropertyGroupBindToVariableGroupToolClicked

            ' Add the 'Remove Bindings' button (1st thing in its own group)
            Dim propertyGroupRemoveBindingsTool As New ButtonTool(PropertyGroupRemoveBindingsToolKey)
            propertyGroupRemoveBindingsTool.SharedProps.Caption = "Remove Bindings"
            propertyGroupRemoveBindingsTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("RemoveAllBindings")
            Toolbars.Tools.Add(propertyGroupRemoveBindingsTool)
            PropertyGroupPopup.Tools.AddTool(propertyGroupRemoveBindingsTool.Key).InstanceProps.IsFirstInGroup = True

            AddHandler propertyGroupRemoveBindingsTool.ToolClick, AddressOf Me.OnPropertyGroupRemoveBindingsToolClicked

        End Sub

        ''' <summary>
        ''' Decides whether a group panel gets its menu button at all. It requires exactly one
        ''' selected object, which must be a property container, and a non-Nothing property group
        ''' with at least one property that is bindable for that container. With two objects
        ''' selected, for example, no button is registered.
        ''' </summary>
        Private Function CanShowContextMenuOnPropertyGroupContainer(ByVal container As IPropertyGroupContainer) As Boolean
            ' The menu can be shown for PropertyGroups if there is only one object selected 
            ' and that objects is a PropertyContainer

            If Me.SelectedObjects.Count <> 1 Then
                Return False
            End If

            Dim selObj = Me.SelectedObjects.Item(0)

            If selObj Is Nothing OrElse Not TypeOf selObj Is PropertyContainerDisplayableObject OrElse container.PropertyGroup Is Nothing Then
                Return False
            End If

            Return BindableVariableGroupCreationHelper.HasBindableProperties(DirectCast(selObj, PropertyContainerDisplayableObject).Container, container.PropertyGroup.Properties, True)
        End Function

        ''' <summary>
        ''' The container must be stored in the Tag before ShowPopup, because
        ''' OnBeforePropertyGroupPopupDropDown and all three click handlers read it from there.
        ''' </summary>
        Private Sub ShowContextMenuOnPropertyGroupContainer(ByVal container As IPropertyGroupContainer, ByVal screenLocation As Point)
            ' Display the Property group context menu at the location of the "menu button"
            Toolbars.Tools.Item(PropertyGroupPopupKey).SharedProps.Tag = container
            Toolbars.ShowPopup(PropertyGroupPopupKey, screenLocation)
        End Sub

        ''' <summary>
        ''' The two binding items are always shown. Remove Bindings appears only when at least one
        ''' property in the group already has an incoming binding.
        ''' </summary>
        Private Sub OnBeforePropertyGroupPopupDropDown(sender As Object, e As BeforeToolDropdownEventArgs)
            Dim aContainer = TryCast(e.Tool.SharedProps.Tag, IPropertyGroupContainer)
            If aContainer Is Nothing Then
                e.Cancel = True
                Return
            End If

            Toolbars.Tools.Item(PropertyGroupCreateVariableGroupToolKey).SharedProps.Visible = True
            Toolbars.Tools.Item(PropertyGroupBindToVariableGroupToolKey).SharedProps.Visible = True
            Toolbars.Tools.Item(PropertyGroupRemoveBindingsToolKey).SharedProps.Visible = (ObjectPropertyBindingHelper.GetPropertiesIncommingBindings(aContainer.PropertyGroup.Properties, True).Count > 0)
        End Sub

        ''' <summary>
        ''' Re-checks the selection and the bindability of the group before anything is created.
        ''' ForceBinding defaults to True. When bindings already exist, the user chooses among three
        ''' answers: Cancel aborts before any dialog, Yes keeps ForceBinding on to replace the
        ''' existing bindings, and No turns it off so that only unbound properties get bindings.
        ''' This question comes before the group creation dialog, and cancelling that dialog
        ''' afterwards still leaves the model unchanged.
        ''' </summary>
        Private Sub OnPropertyGroupCreateVariableGroupToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim popupGrp = TryCast(Toolbars.Tools(PropertyGroupPopupKey).SharedProps.Tag, IPropertyGroupContainer)
            If popupGrp Is Nothing OrElse SelectedObjects.Count <= 0 Then
                Return
            End If

            Dim selObj = SelectedObjects.Item(0)
            If Not TypeOf selObj Is PropertyContainerDisplayableObject Then
                Return
            End If

            Dim propContainer = DirectCast(selObj, PropertyContainerDisplayableObject).Container
            Dim propGroup = popupGrp.PropertyGroup
            If propGroup Is Nothing OrElse Not BindableVariableGroupCreationHelper.HasBindableProperties(propContainer, propGroup.Properties, True) Then
                Return
            End If

            'Create the Binding at creation of the VariableGroup !
            Dim creationOptions As BindingCreationOptions = New BindingCreationOptions()
            creationOptions.UpdateMode = BindingUpdateMode.Forced
            ' New groups bind with TargetFromSource, like the single new-variable path.
            creationOptions.UpdateDirection = BindingUpdateDirection.TargetFromSource
            creationOptions.ForceBinding = True

            ' Ask for confirmation if existing bindings are removed
            If ObjectPropertyBindingHelper.GetPropertiesIncommingBindings(propGroup.Properties, True).Count > 0 Then

                Select Case MessageBox.Show(
                        String.Format("The '{0}' section already has bound properties. Do you want to replace these bindings?{1}{1}Choose <Yes> to replace the existing bindings,{1}<No> to create bindings only on unbind properties or{1}<Cancel> to cancel the operation.", propGroup.Name, Environment.NewLine),
                        ApplicationInformation.ApplicationName,
                        MessageBoxButtons.YesNoCancel,
                        MessageBoxIcon.Question)

                    Case DialogResult.Cancel
                        Return

                    Case DialogResult.Yes
                        creationOptions.ForceBinding = True

                    Case DialogResult.No
                        creationOptions.ForceBinding = False

                End Select

            End If

            'Create the new VariableGroup
            Dim varGroup = CreateNewConfigVariableGroup(propContainer, propGroup)

            'Create the bindings
            If varGroup IsNot Nothing Then
                ' Recursive is True here, so sub-groups are included for a freshly created
                ' variable group.
                CreateVariableGroupBindings(propContainer, propGroup, varGroup, creationOptions, True)
            End If

        End Sub

        ''' <summary>
        ''' Mirrors the create-new handler, but picks an existing group and binds with
        ''' SourceFromTarget, non-recursively.
        ''' </summary>
        Private Sub OnPropertyGroupBindToVariableGroupToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim popupGrp = TryCast(Toolbars.Tools(PropertyGroupPopupKey).SharedProps.Tag, IPropertyGroupContainer)
            If popupGrp Is Nothing OrElse SelectedObjects.Count <= 0 Then
                Return
            End If

            Dim selObj = SelectedObjects.Item(0)
            If selObj Is Nothing OrElse Not TypeOf selObj Is PropertyContainerDisplayableObject Then
                Return
            End If

            Dim propContainer = DirectCast(selObj, PropertyContainerDisplayableObject).Container
            Dim propGroup = popupGrp.PropertyGroup
            If propGroup Is Nothing OrElse Not BindableVariableGroupCreationHelper.HasBindableProperties(propContainer, propGroup.Properties, True) Then
                Return
            End If

            'Create the Binding at creation of the VariableGroup !
            Dim creationOptions As BindingCreationOptions = New BindingCreationOptions()
            creationOptions.UpdateMode = BindingUpdateMode.Forced
            creationOptions.UpdateDirection = BindingUpdateDirection.SourceFromTarget
            creationOptions.ForceBinding = True

            ' Ask for confirmation if existing bindings are removed
            If ObjectPropertyBindingHelper.GetPropertiesIncommingBindings(propGroup.Properties, True).Count > 0 Then

                Select Case MessageBox.Show(
                        String.Format("The '{0}' section already has bound properties. Do you want to replace these bindings?{1}{1}Choose <Yes> to replace the existing bindings,{1}<No> to create bindings only on unbind properties or{1}<Cancel> to cancel the operation.", propGroup.Name, Environment.NewLine),
                        ApplicationInformation.ApplicationName,
                        MessageBoxButtons.YesNoCancel,
                        MessageBoxIcon.Question)

                    Case DialogResult.Cancel
                        Return

                    Case DialogResult.Yes
                        creationOptions.ForceBinding = True

                    Case DialogResult.No
                        creationOptions.ForceBinding = False

                End Select

            End If

            'Selection of the existing VariableGroup                
            Dim varGroup = SelectConfigVariableGroup(propGroup)

            'Create the bindings
            If varGroup IsNot Nothing Then
                ' Recursive is False when binding to an existing variable group, unlike the
                ' create-new path.
                CreateVariableGroupBindings(propContainer, propGroup, varGroup, creationOptions, False)
            End If
        End Sub

        ''' <summary>
        ''' Removal goes through RemovePropertyGroupBindings with confirmation enabled. The
        ''' selection check only confirms that a property container is selected; the container
        ''' itself is not needed to remove bindings.
        ''' </summary>
        Private Sub OnPropertyGroupRemoveBindingsToolClicked(sender As Object, e As ToolClickEventArgs)
            Dim popupGrp = TryCast(Toolbars.Tools(PropertyGroupPopupKey).SharedProps.Tag, IPropertyGroupContainer)
            If popupGrp Is Nothing OrElse SelectedObjects.Count <= 0 Then
                Return
            End If
            Dim selObj = SelectedObjects.Item(0)
            If selObj Is Nothing OrElse Not TypeOf selObj Is PropertyContainerDisplayableObject Then
                Return
            End If

            'Remove all the bindings of the property group
            RemovePropertyGroupBindings(popupGrp.PropertyGroup, True)
        End Sub

#End Region

#Region "IPropertyEditorMenuService"

        ''' <summary>
        ''' Property Editor context menu
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Function CanShowContextMenuOnEditor(ByVal editor As PropertyEditor) As Boolean

            ' No menu is offered for properties that SimpleVariable.IsVariableComponentDescendant
            ' flags.
            If SimpleVariable.IsVariableComponentDescendant(editor.BoundProperty) Then
                Return False
            End If

            ' Overridable, so derived displayers can change which editors get the menu. The same
            ' attribute is read again by OnBeforeEditorPopupDropDown to decide which items to
            ' show.
            Dim bindableAttribute = editor.BoundProperty.GetAttribute(Of BindablePropertyAttribute)()

            If bindableAttribute IsNot Nothing AndAlso Not bindableAttribute.Bindable Then
                ' The property is not bindable, but it could still have an incoming binding
                Return editor.BoundProperty.HasIncomingBinding
            End If
            'If bindableAttribute is nothing bindable is by default true, so the property is considered as bindable

            Select Case True

                ' Only string, boolean, enum and the types listed in SimpleVariable.NumericTypes
                ' can be bound. For example, a property whose value type is a structure outside
                ' that list makes HasContextMenu report False.
                Case editor.BoundProperty.ValueType Is GetType(String),
                     editor.BoundProperty.ValueType Is GetType(Boolean),
                     editor.BoundProperty.ValueType.IsEnum,
                     SimpleVariable.NumericTypes.Contains(editor.BoundProperty.ValueType)
                    Return True

                Case Else
                    ' Property is not bindable
                    Return False

            End Select

        End Function

        ''' <summary>
        ''' Both interface members route through the overridable check, so an override changes
        ''' HasContextMenu and the drop-down filter together.
        ''' </summary>
        Private Function IPropertyEditorMenuService_HasContextMenu(ByVal editor As PropertyEditor) As Boolean Implements IPropertyEditorMenuService.HasContextMenu
            Return CanShowContextMenuOnEditor(editor)
        End Function

        Private Sub IPropertyEditorMenuService_ShowContextMenu(ByVal editor As PropertyEditor, ByVal screenLocation As Point) Implements IPropertyEditorMenuService.ShowContextMenu
            ' Display the Property Editor context menu at the location of the "menu button"
            Toolbars.Tools.Item(EditorPopupKey).SharedProps.Tag = editor
            Toolbars.ShowPopup(EditorPopupKey, screenLocation)
        End Sub

#End Region


#Region "Overrides"

        ''' <summary>
        ''' The order matters: the handler is detached from the old manager before the base call
        ''' replaces TreeManager, and attached to the new one afterwards. Otherwise the old manager
        ''' would keep calling this control, and the new one would never reach it.
        ''' </summary>
        Protected Overrides Sub AssignTreeManager(manager As DisplayableObjectTreeManager)
            'Handle the old manager
            If TreeManager IsNot Nothing Then
                RemoveHandler DirectCast(TreeManager, DisplayableResourceManager).GroupToolsRefreshRequested, AddressOf Me.OnGroupToolsRefreshRequested
            End If

            MyBase.AssignTreeManager(manager)

            'Handle the new one
            If TreeManager IsNot Nothing Then
                AddHandler DirectCast(TreeManager, DisplayableResourceManager).GroupToolsRefreshRequested, AddressOf Me.OnGroupToolsRefreshRequested
            End If
        End Sub

#End Region

#Region "Tooltip"

        ''' <summary>
        ''' Builds an enabled Infragistics tooltip with the given text, the default image and an
        ''' empty title, and attaches it through the inherited TooltipManager. RemoveTooltip reuses
        ''' this with an empty string instead of detaching the tooltip.
        ''' </summary>
        Protected Sub SetTooltipOnControl(ByVal control As Control, ByVal text As String)
            Dim ultraToolTip As New UltraToolTipInfo(text, Infragistics.Win.ToolTipImage.Default, String.Empty, Infragistics.Win.DefaultableBoolean.True)
            TooltipManager.SetUltraToolTip(control, ultraToolTip)

        End Sub

        ''' <summary>
        '''  Sets the control tooltip
        ''' </summary>
        ''' <param name="control">The subject control</param>
        ''' <param name="text">The new tooltip</param>
        Private Sub IToolTipService_SetTooltip(control As Control, text As String) Implements IToolTipService.SetTooltip
            SetTooltipOnControl(control, text)
        End Sub

        ''' <summary>
        ''' Gets the control tooltip
        ''' </summary>
        ''' <param name="control">The subject control</param>
        ''' <param name="text">The control tooltip</param>
        ''' <returns>True if the control has a tooltip assigned to it</returns>
        Private Function IToolTipService_GetTooltip(control As Control, ByRef text As String) As Boolean Implements IToolTipService.GetTooltip
            ' Returns True and the text whenever tooltip info is attached to the control;
            ' otherwise it leaves text unchanged and returns False.
            Dim ultraToolTip = TooltipManager.GetUltraToolTip(control)
            If ultraToolTip IsNot Nothing Then
                text = ultraToolTip.ToolTipText
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' An editor without an incoming binding keeps whatever tooltip it has. A
        ''' MissingBindingSource is reported with its stored representation and a missing-object
        ''' error. Any other source is named through the BindingManager, starting from
        ''' "&lt;Unknown&gt;". The second line then depends on the binding: nothing when it is in
        ''' sync, LastError's message when one is set, and a type-mismatch text otherwise. For
        ''' example, an out-of-sync binding with no error reads "Bound to: &lt;name&gt;" followed by
        ''' "Error: Binding source type mismatch".
        ''' </summary>
        Private Sub IPropertyEditorBindingTooltipService_SetTooltip(ByVal editor As PropertyEditor, ByVal control As Control) Implements IPropertyEditorBindingTooltipService.SetTooltip
            If Not editor.HasIncomingBinding Then
                Return
            End If

            Dim incomingBinding = editor.BoundProperty.IncomingBinding

            If TypeOf incomingBinding.Source Is MissingBindingSource Then
                SetTooltipOnControl(control, "Bound to: " & DirectCast(incomingBinding.Source, MissingBindingSource).MissingObjectRepresentation & Environment.NewLine & "Error: Missing object.")
            Else
                Dim srcRepresentation As String = "<Unknown>"
                Project.BindingManager.TryGetBindableObjectDisplayableName(incomingBinding.Source, srcRepresentation)
                If incomingBinding.IsInSync Then
                    SetTooltipOnControl(control, "Bound to: " & srcRepresentation)
                ElseIf incomingBinding.LastError IsNot Nothing Then
                    SetTooltipOnControl(control, "Bound to: " & srcRepresentation & Environment.NewLine & "Error: " & incomingBinding.LastError.Message)
                Else
                    SetTooltipOnControl(control, "Bound to: " & srcRepresentation & Environment.NewLine & "Error: Binding source type mismatch")
                End If
            End If
        End Sub

        Private Sub IPropertyEditorBindingTooltipService_RemoveTooltip(ByVal editor As PropertyEditor, ByVal control As Control) Implements IPropertyEditorBindingTooltipService.RemoveTooltip
            SetTooltipOnControl(control, String.Empty)
        End Sub

#End Region

#Region "IPropertyMouseEventsService"

        ''' <summary>
        ''' Left empty: the interface requires this member, and this displayer takes no action on a
        ''' mouse-down over a property name.
        ''' </summary>
        Public Sub OnPropertyMouseDown(ByVal editor As PropertyEditor, ByVal e As EventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseDown
            ' Nothing
        End Sub

        ''' <summary>
        ''' The property name label is highlighted with the system highlight colour and a hand
        ''' cursor while the mouse is over it.
        ''' </summary>
        Public Sub OnPropertyMouseEnter(ByVal editor As PropertyEditor, ByVal e As EventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseEnter
            editor.PropertyNameLabel.ForeColor = SystemColors.Highlight
            editor.PropertyNameLabel.Cursor = Cursors.Hand
        End Sub

        ''' <summary>
        ''' Restores the default control fore colour and cursor. It assumes the label started with
        ''' those values.
        ''' </summary>
        Public Sub OnPropertyMouseLeave(ByVal editor As PropertyEditor, ByVal e As EventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseLeave
            editor.PropertyNameLabel.ForeColor = Control.DefaultForeColor
            editor.PropertyNameLabel.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Left empty: the interface requires this member, and this displayer takes no action on a
        ''' mouse-up over a property name.
        ''' </summary>
        Public Sub OnPropertyMouseUp(ByVal editor As PropertyEditor, ByVal e As MouseEventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseUp
            ' Nothing
        End Sub


#End Region

#Region "IPropertyGroupToolsService"

        ''' <summary>
        ''' Records which controls this displayer added to each container's Tools collection, so
        ''' that only its own tools are removed later. A container's entry is dropped once its list
        ''' becomes empty.
        ''' </summary>
        Private m_RegisteredPropertyGroupContainerTools As New Dictionary(Of IPropertyGroupContainer, List(Of Control))

        ''' <summary>
        ''' Returns a copy, so callers can iterate over it while
        ''' UnregisteredPropertyGroupContainerTool changes the stored list;
        ''' UnregisterPropertyGroupContainerTools depends on this. An unknown container yields an
        ''' empty list.
        ''' </summary>
        Public Function GetRegisteredPropertyGroupContainerTools(container As IPropertyGroupContainer) As List(Of Control) Implements IPropertyGroupContainerToolService.GetRegisteredPropertyGroupContainerTools
            Dim tablist As List(Of Control) = Nothing
            If m_RegisteredPropertyGroupContainerTools.TryGetValue(container, tablist) Then
                Return New List(Of Control)(tablist)
            End If
            Return New List(Of Control)()
        End Function

        ''' <summary>
        ''' The tool is added both to the container's visible Tools and to the registry. Registering
        ''' the same tool twice adds it twice to both.
        ''' </summary>
        Public Sub RegisterPropertyGroupContainerTool(container As IPropertyGroupContainer, tool As Control) Implements IPropertyGroupContainerToolService.RegisterPropertyGroupContainerTool
            Dim tablist As List(Of Control) = Nothing
            If Not m_RegisteredPropertyGroupContainerTools.TryGetValue(container, tablist) Then
                tablist = New List(Of Control)()
                m_RegisteredPropertyGroupContainerTools.Add(container, tablist)
            End If
            container.Tools.Add(tool)
            tablist.Add(tool)
        End Sub

        ''' <summary>
        ''' Does nothing for a container with no registry entry. Otherwise it removes the tool from
        ''' both places and drops the entry when its last tool goes.
        ''' </summary>
        Public Sub UnregisteredPropertyGroupContainerTool(container As IPropertyGroupContainer, tool As Control) Implements IPropertyGroupContainerToolService.UnregisteredPropertyGroupContainerTool
            Dim tablist As List(Of Control) = Nothing
            If Not m_RegisteredPropertyGroupContainerTools.TryGetValue(container, tablist) Then
                Return
            End If
            container.Tools.Remove(tool)
            tablist.Remove(tool)
            If tablist.Count = 0 Then
                m_RegisteredPropertyGroupContainerTools.Remove(container)
            End If
        End Sub

        ''' <summary>
        ''' Adds the button only when CanShowContextMenuOnPropertyGroupContainer allows it, so a
        ''' refresh can leave a panel without one. The button is a 20-by-20 PictureBox with a
        ''' centred popup image and a transparent background. The lambdas capture button and
        ''' container.
        ''' </summary>
        Public Sub RegisterPropertyGroupContainerTools(container As IPropertyGroupContainer) Implements IPropertyGroupContainerToolService.RegisterPropertyGroupContainerTools

            If CanShowContextMenuOnPropertyGroupContainer(container) Then
                'Create the button
                Dim button As New PictureBox()
                button.Anchor = AnchorStyles.None
                button.Size = New Size(20, 20)
                button.Margin = New Padding(0)
                button.SizeMode = PictureBoxSizeMode.CenterImage
                button.Image = GplApplication.GetApplicationImage("PopupMenuSmall")
                button.BackColor = Color.Transparent
                button.Tag = container

                'Associate events
                AddHandler button.MouseEnter, Sub()
                                                  button.BackColor = Color.LightBlue
                                              End Sub
                AddHandler button.MouseLeave, Sub()
                                                  button.BackColor = Color.Transparent
                                              End Sub
                ' Opens the popup at the button's bottom-left corner, converted to screen
                ' coordinates. For example, a button with Left 100 and Bottom 40 in its parent
                ' opens the menu at parent.PointToScreen(100, 40).
                AddHandler button.Click, Sub()
                                             ShowContextMenuOnPropertyGroupContainer(container, button.Parent.PointToScreen(New Point(button.Left, button.Bottom)))
                                         End Sub

                'Register the button
                RegisterPropertyGroupContainerTool(container, button)
            End If

        End Sub

        ''' <summary>
        ''' Iterates over the copy returned by GetRegisteredPropertyGroupContainerTools, because
        ''' each unregister call removes an item from the stored list.
        ''' </summary>
        Private Sub UnregisterPropertyGroupContainerTools(container As IPropertyGroupContainer) Implements IPropertyGroupContainerToolService.UnregisterPropertyGroupContainerTools
            For Each tool In GetRegisteredPropertyGroupContainerTools(container)
                UnregisteredPropertyGroupContainerTool(container, tool)
            Next
        End Sub

        ''' <summary>
        ''' Removing before registering ensures a panel never holds two menu buttons. The new button
        ''' reflects the current selection and bindability, so there may be none.
        ''' </summary>
        Private Sub RefreshPropertyGroupContainerTools(container As IPropertyGroupContainer) Implements IPropertyGroupContainerToolService.RefreshPropertyGroupContainerTools
            'Remove the old tools
            UnregisterPropertyGroupContainerTools(container)

            'Generate the new tools
            RegisterPropertyGroupContainerTools(container)
        End Sub

#End Region

#Region "Commun Recent Unit List Pop up "

        ''' <summary>
        ''' Protected so that derived displayers can reach the recent-unit tools by key.
        ''' </summary>
        Protected Const RecentUnitListPopupKey As String = "RecentUnitListPopup"
        Protected Const RecentUnitListClearToolKey As String = "RecentUnitListClearAction"
        Protected Const RecentUnitListToolKey As String = "RecentUnitList"
        Protected Const FavoriteUnitListToolKey As String = "FavoriteUnitList"
        Protected Const AddFavoriteUnitToolKey As String = "AddFavoriteUnitAction"
        Protected Const ManageFavoriteUnitListToolKey As String = "ManageFavoriteUnitAction"

        ''' <summary>
        ''' Display the Recent Unit list for the current Object Property
        ''' </summary>
        ''' <param name="container"></param>
        ''' <param name="screenLocation"></param>
        ''' <remarks></remarks>
        Public Sub ShowContextMenuOnRecentUnitList(ByVal container As ObjectProperty, ByVal screenLocation As Point)
            'Memorize the object / action tool calling the popup
            Toolbars.Tools.Item(RecentUnitListPopupKey).SharedProps.Tag = container

            ' Show the Popup
            Toolbars.ShowPopup(RecentUnitListPopupKey, screenLocation)
        End Sub

        ''' <summary>
        ''' Create the popup Menu that will contain 
        ''' - The Favorite Unit list
        ''' - The Add New Fav command
        ''' - The Manage Fav item
        ''' - The Recent Unit list
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreateRecentUnitsPopupMenu()
            ' Create the Recent Units popup menu:
            Dim recentUnitsPopup As New PopupMenuTool(RecentUnitListPopupKey)
            ' Builds the recent-units popup in this order: the Favorite Units label, the favorites
            ' list, then after a separator Add Favorite Unit and Manage Favorite Units, then the
            ' Recent Units label, the recent list, and after a separator Clear Recent List. List
            ' contents are filled on each opening by OnBeforeRecentListPopupDropDown.
            Toolbars.Tools.Add(recentUnitsPopup)

            'Favorite List Lable
            Dim FavoriteUnitListLabel = New LabelTool("FavoriteUnitListLabel")
            Dim FavoriteUnitListLabelAppearance As New Appearance
            With FavoriteUnitListLabelAppearance
                ' Both section labels share this look: light grey background, bold royal-blue
                ' centred text. It is applied only when the label is shown on a menu.
                .BackColor = Color.FromArgb(224, 224, 224)
                .FontData.BoldAsString = "True"
                .ForeColor = Color.RoyalBlue
                .TextHAlignAsString = "Center"
            End With
            FavoriteUnitListLabel.SharedPropsInternal.AppearancesSmall.AppearanceOnMenu = FavoriteUnitListLabelAppearance
            FavoriteUnitListLabel.SharedPropsInternal.Caption = "Favorite Units"
            FavoriteUnitListLabel.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.TextOnlyAlways
            Toolbars.Tools.Add(FavoriteUnitListLabel)

            'Add Favorite Unit
            Dim addFavoriteUnitTool As New ButtonTool(AddFavoriteUnitToolKey)
            addFavoriteUnitTool.SharedProps.Caption = "Add Favorite Unit"
            addFavoriteUnitTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("AddFavorite")
            Toolbars.Tools.Add(addFavoriteUnitTool)

            Dim manageFavoriteUnitListTool As New ButtonTool(ManageFavoriteUnitListToolKey)
            manageFavoriteUnitListTool.SharedProps.Caption = "Manage Favorite Units..."
            manageFavoriteUnitListTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Favorite")
            Toolbars.Tools.Add(manageFavoriteUnitListTool)

            ' Favorite Unit List
            Dim favoriteList As New ListTool(FavoriteUnitListToolKey)
            favoriteList.InstanceProps.IsFirstInGroup = False
            Toolbars.Tools.Add(favoriteList)
            recentUnitsPopup.Tools.AddTool(FavoriteUnitListLabel.Key)
            ' AddTool returns the instance placed in the popup. Reassigning the variables makes
            ' IsFirstInGroup and the AddHandler calls below apply to those instances, which
            ' RemoveHanders later looks up through the popup's own Tools collection.
            favoriteList = DirectCast(recentUnitsPopup.Tools.AddTool(favoriteList.Key), ListTool)
            addFavoriteUnitTool = DirectCast(recentUnitsPopup.Tools.AddTool(addFavoriteUnitTool.Key), ButtonTool)
            addFavoriteUnitTool.InstanceProps.IsFirstInGroup = True
            manageFavoriteUnitListTool = DirectCast(recentUnitsPopup.Tools.AddTool(manageFavoriteUnitListTool.Key), ButtonTool)


            'RecentList Label
            Dim RecentUnitListLabel = New LabelTool("RecentUnitListLabel")
            Dim RecentUnitListLabelAppearance As New Appearance
            With RecentUnitListLabelAppearance
                .BackColor = Color.FromArgb(224, 224, 224)
                .FontData.BoldAsString = "True"
                .ForeColor = Color.RoyalBlue
                .TextHAlignAsString = "Center"
            End With
            RecentUnitListLabel.SharedPropsInternal.AppearancesSmall.AppearanceOnMenu = RecentUnitListLabelAppearance
            RecentUnitListLabel.SharedPropsInternal.Caption = "Recent Units"
            RecentUnitListLabel.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.TextOnlyAlways
            Toolbars.Tools.Add(RecentUnitListLabel)

            ' The Recent List "Clear" button (1st thing in its own group)
            Dim clearRecentUnitListTool As New ButtonTool(RecentUnitListClearToolKey)
            clearRecentUnitListTool.SharedProps.Caption = "Clear Recent List"
            clearRecentUnitListTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Delete")
            Toolbars.Tools.Add(clearRecentUnitListTool)

            ' The Recent Unit List
            Dim recentList As New ListTool(RecentUnitListToolKey)
            recentList.InstanceProps.IsFirstInGroup = False
            Toolbars.Tools.Add(recentList)

            recentUnitsPopup.Tools.AddTool(RecentUnitListLabel.Key)
            recentList = DirectCast(recentUnitsPopup.Tools.AddTool(recentList.Key), ListTool)
            clearRecentUnitListTool = DirectCast(recentUnitsPopup.Tools.AddTool(clearRecentUnitListTool.Key), ButtonTool)
            clearRecentUnitListTool.InstanceProps.IsFirstInGroup = True


            ' All handlers are attached after the tools have been added to the popup, so they
            ' attach to the instances reassigned above. The same OnUnitListClicked handles clicks
            ' in both the favorites list and the recent list.
            AddHandler recentUnitsPopup.BeforeToolDropdown, AddressOf Me.OnBeforeRecentListPopupDropDown
            AddHandler clearRecentUnitListTool.ToolClick, AddressOf Me.OnClearRecentUnitListToolClicked
            AddHandler recentList.ToolClick, AddressOf Me.OnUnitListClicked
            AddHandler addFavoriteUnitTool.ToolClick, AddressOf Me.OnAddFavoriteUnitToolClicked
            AddHandler manageFavoriteUnitListTool.ToolClick, AddressOf Me.OnManageFavoriteUnitListToolClicked
            AddHandler favoriteList.ToolClick, AddressOf Me.OnUnitListClicked

        End Sub

        ''' <summary>
        ''' The clicked item is resolved by RecentUnitManager from the event arguments, and applied
        ''' to the ObjectProperty stored in the popup's Tag.
        ''' </summary>
        Private Sub OnUnitListClicked(sender As Object, e As ToolClickEventArgs)
            Dim recentUnitListPopup = DirectCast(Me.Toolbars.Tools.Item(RecentUnitListPopupKey), PopupMenuTool)
            If recentUnitListPopup Is Nothing Then
                Return
            End If

            'Delegation to the common layer
            DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform.RecentUnitManager.OnUnitListToolItemClick(recentUnitListPopup.SharedProps.Tag, e)
        End Sub

        ''' <summary>
        ''' Only the recent list is cleared; the refreshed list appears the next time the popup
        ''' opens.
        ''' </summary>
        Private Sub OnClearRecentUnitListToolClicked(sender As Object, e As ToolClickEventArgs)
            'Delegation to the common layer
            DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform.RecentUnitManager.ClearRecentList()
        End Sub

        'Refresh before dropdown
        Private Sub OnBeforeRecentListPopupDropDown(sender As Object, e As BeforeToolDropdownEventArgs)
            ' Both lists are refilled on every opening, so additions, removals and clears made
            ' since the last showing are visible.
            Dim favoriteList = TryCast(Me.Toolbars.Tools.Item(FavoriteUnitListToolKey), ListTool)
            If favoriteList IsNot Nothing Then
                'Delegation to the common layer
                DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform.RecentUnitManager.FillFavoriteList(favoriteList)
            End If


            Dim recentList = TryCast(Me.Toolbars.Tools.Item(RecentUnitListToolKey), ListTool)
            If recentList IsNot Nothing Then
                'Delegation to the common layer
                DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform.RecentUnitManager.FillRecentList(recentList)
            End If
        End Sub

        Private Sub OnManageFavoriteUnitListToolClicked(sender As Object, e As ToolClickEventArgs)
            'Delegation to the common layer
            DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform.RecentUnitManager.ManageFavoriteUnitList()
        End Sub

        ''' <summary>
        ''' The favorite is added for the property whose unit popup is open, taken from the Tag.
        ''' </summary>
        Private Sub OnAddFavoriteUnitToolClicked(sender As Object, e As ToolClickEventArgs)
            'Delegation to the common layer
            DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform.RecentUnitManager.AddFavoriteUnit(Me.Toolbars.Tools.Item(RecentUnitListPopupKey).SharedProps.Tag)
        End Sub

        ''' <summary>
        ''' Detaches each handler that CreateEditorPopupMenu, CreatePropertyGroupPopupMenu and
        ''' CreateRecentUnitsPopupMenu attached. The recent-unit tools are fetched through the
        ''' popup's Tools collection, where their handlers were attached to instances. The editor
        ''' and group tools are fetched from the root collection, which is where their handlers were
        ''' attached.
        ''' </summary>
        Private Sub RemoveHanders()
            'METHOD ADDED FOR UNIT TEST OF HANDLER LEAK ! 

            Dim localPopUp = DirectCast(Me.Toolbars.Tools.Item(RecentUnitListPopupKey), PopupMenuTool)
            If localPopUp IsNot Nothing Then
                RemoveHandler localPopUp.BeforeToolDropdown, AddressOf Me.OnBeforeRecentListPopupDropDown
            End If

            Dim clearRecentUnitListTool = DirectCast(localPopUp.Tools.Item(RecentUnitListClearToolKey), ButtonTool)
            If clearRecentUnitListTool IsNot Nothing Then
                RemoveHandler clearRecentUnitListTool.ToolClick, AddressOf Me.OnClearRecentUnitListToolClicked
            End If

            Dim recentList = DirectCast(localPopUp.Tools.Item(RecentUnitListToolKey), ListTool)
            If recentList IsNot Nothing Then
                RemoveHandler recentList.ToolClick, AddressOf Me.OnUnitListClicked
            End If

            Dim addFavoriteUnitTool As ButtonTool
            addFavoriteUnitTool = DirectCast(localPopUp.Tools.Item(AddFavoriteUnitToolKey), ButtonTool)
            If addFavoriteUnitTool IsNot Nothing Then
                RemoveHandler addFavoriteUnitTool.ToolClick, AddressOf Me.OnAddFavoriteUnitToolClicked
            End If


            Dim manageFavoriteUnitListTool As ButtonTool
            manageFavoriteUnitListTool = DirectCast(localPopUp.Tools.Item(ManageFavoriteUnitListToolKey), ButtonTool)
            If manageFavoriteUnitListTool IsNot Nothing Then
                RemoveHandler manageFavoriteUnitListTool.ToolClick, AddressOf Me.OnManageFavoriteUnitListToolClicked
            End If

            Dim favoriteList = DirectCast(localPopUp.Tools.Item(FavoriteUnitListToolKey), ListTool)
            If favoriteList IsNot Nothing Then
                RemoveHandler favoriteList.ToolClick, AddressOf Me.OnUnitListClicked
            End If

            Dim editorPopUp = DirectCast(Me.Toolbars.Tools.Item(EditorPopupKey), PopupMenuTool)
            RemoveHandler editorPopUp.BeforeToolDropdown, AddressOf Me.OnBeforeEditorPopupDropDown

            Dim copyPropertyPathTool = DirectCast(Me.Toolbars.Tools.Item(CopyPropertyPathToolKey), ButtonTool)
            RemoveHandler copyPropertyPathTool.ToolClick, AddressOf Me.OnCopyPropertyPathToolClicked

            Dim createVariableTool = DirectCast(Me.Toolbars.Tools.Item(CreateVariableToolKey), ButtonTool)
            RemoveHandler createVariableTool.ToolClick, AddressOf Me.OnCreateVariableToolClicked

            Dim bindToVariableTool = DirectCast(Me.Toolbars.Tools.Item(BindToVariableToolKey), ButtonTool)
            RemoveHandler bindToVariableTool.ToolClick, AddressOf Me.OnBindToVariableToolClicked

            Dim goToVariableTool = DirectCast(Me.Toolbars.Tools.Item(GoToVariableToolKey), ButtonTool)
            RemoveHandler goToVariableTool.ToolClick, AddressOf Me.OnGoToVariableToolClicked

            Dim removeBindingTool = DirectCast(Me.Toolbars.Tools.Item(RemoveBindingToolKey), ButtonTool)
            RemoveHandler removeBindingTool.ToolClick, AddressOf Me.OnRemoveBindingToolClicked

            Dim propertyGroupPopup = DirectCast(Me.Toolbars.Tools.Item(PropertyGroupPopupKey), PopupMenuTool)
            RemoveHandler propertyGroupPopup.BeforeToolDropdown, AddressOf Me.OnBeforePropertyGroupPopupDropDown

            Dim propertyGroupCreateVariableGroupTool = DirectCast(Me.Toolbars.Tools.Item(PropertyGroupCreateVariableGroupToolKey), ButtonTool)
            RemoveHandler propertyGroupCreateVariableGroupTool.ToolClick, AddressOf Me.OnPropertyGroupCreateVariableGroupToolClicked

            Dim propertyGroupBindToVariableGroupTool = DirectCast(Me.Toolbars.Tools.Item(PropertyGroupBindToVariableGroupToolKey), ButtonTool)
            RemoveHandler propertyGroupBindToVariableGroupTool.ToolClick, AddressOf Me.OnPropertyGroupBindToVariableGroupToolClicked

            Dim propertyGroupRemoveBindingsTool = DirectCast(Me.Toolbars.Tools.Item(PropertyGroupRemoveBindingsToolKey), ButtonTool)
            RemoveHandler propertyGroupRemoveBindingsTool.ToolClick, AddressOf Me.OnPropertyGroupRemoveBindingsToolClicked

        End Sub

#End Region

#Region "Tree Manager"

        ''' <summary>
        ''' Method called when the TreeManager changed
        ''' </summary>
        ''' <remarks>
        ''' When the treeMnager is not null we add this object to the service 
        ''' displayableManager.AddService(Me)
        ''' </remarks>
        Protected Overrides Sub OnTreeManagerChanged()
            ' The base handling runs first. The displayer is then registered as a service on the
            ' new manager, which is how it exposes the menu, tooltip, mouse and group-tool
            ' interfaces it implements.
            MyBase.OnTreeManagerChanged()
            If TreeManager IsNot Nothing Then
                TreeManager.AddService(Me)
            End If
        End Sub

        ''' <summary>
        ''' Handlers are detached after the base disposal, whether disposing is True or False.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            RemoveHanders()
        End Sub

#End Region

#Region "Edit Unused Object tool"

        ''' <summary>
        ''' Public, so other code can refer to the action key and its caption.
        ''' </summary>
        Public Const EditUnusedObjectToolKey As String = "EditUnusedObjectAction"
        Public Const EditUnusedObjectActionDisplayText As String = "Show All Unused Resources..."

        ''' <summary>
        ''' create the menu for the shared standard action toolbar
        ''' </summary>
        Private Sub CreateEditUnusedObjectTool()
            ' The tool is created in the root collection and placed on the toolbar keyed "Main",
            ' after a separator. It is also registered in StandardActions under the same key, with
            ' OnEditUnusedObjects as its callback.
            Dim editUnusedObjectTool As New ButtonTool(EditUnusedObjectToolKey)
            editUnusedObjectTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("CleanGlobal")
            editUnusedObjectTool.SharedProps.Caption = EditUnusedObjectActionDisplayText
            Toolbars.Tools.Add(editUnusedObjectTool)

            'Now add a button to the main embedded toolbar
            editUnusedObjectTool = DirectCast(Toolbars.Toolbars("Main").Tools.AddTool(EditUnusedObjectToolKey), ButtonTool)
            editUnusedObjectTool.InstanceProps.IsFirstInGroup = True
            StandardActions.Add(EditUnusedObjectToolKey, AddressOf OnEditUnusedObjects)
        End Sub

        ''' <summary>
        ''' OnEditUnusedObject Callback
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub OnEditUnusedObjects()
            ' Hands the work to the manager, passing the manager itself as the tree to inspect.
            ' This needs an assigned DisplayableResourceManager.
            DirectCast(TreeManager, DisplayableResourceManager).OnEditUnusedObjects(TreeManager)
        End Sub

#End Region

    End Class

End Namespace
