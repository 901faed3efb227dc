' Models a named group in a tree of variables and keeps one binding rule per child Variable,
' matched by name. Insert, remove and rename events from the child collection add, drop or rename
' the matching rule and keep the rules sorted by variable name. Each group derives a dotted
' FullName from its parent's FullName and listens to the parent's FullName changes, so a rename
' higher in the tree cascades down. A non-serialized ManualChange flag, together with the
' deserialization state, decides which property changes reach the binding-enabled logic and
' project change notifications. Handler registration is delayed until deserialization completes.
Imports System.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Queries

Namespace Configuration.Variables
#Region " VariableGroup "

    ''' <summary>
    ''' Container of variables.
    ''' </summary>
    <Serializable()> Public Class VariableGroup
        Inherits TreeNodeComponent(Of IVariableComponent)
        Implements IVariableComponent

#Region " ATTRIBUTE ACTION "

        ''' <summary>Defines an attribute action</summary>
        Protected Enum AttributeAction
            ''' <summary>
            ''' Reset always marks the binding rules as non-operational, while Assign makes them
            ''' operational only when BindingEnabled is True.
            ''' </summary>
            Reset
            Assign
        End Enum

#End Region

#Region " STATIC MEMBERS "
        ''' <summary>
        ''' Used as the DefaultValue of the Name property further down.
        ''' </summary>
        Public Const DefaultVariableGroupName As String = "NewGroup"
#End Region

#Region " FIELDS "
        ''' <summary>
        ''' Set while the group changes its own properties so that ShouldHandleChange ignores those
        ''' changes. Because it is not serialized, it starts as False after deserialization.
        ''' </summary>
        <NonSerialized()> Private m_ManualChange As Boolean
        Protected Property ManualChange() As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                m_ManualChange = value
            End Set
        End Property
#End Region

#Region " CONSTRUCTION "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
        ''' <summary>
        ''' RegisterChildNodesCollectionHandlers does nothing while deserialization is in progress,
        ''' so the handlers are attached here instead. The operational attribute of BindingRules is
        ''' also rebuilt from the restored BindingEnabled value.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As Braretix.Shared.Serialization.DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)

            ' Reload dynamic attributes
            RefreshAttributes(AttributeAction.Assign)

            ' Register channels components collection
            RegisterChildNodesCollectionHandlers(ChildNodes)
        End Sub

        ''' <summary>
        ''' The properties must be added before RefreshFullName runs, because that method reads Name
        ''' and writes FullName.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Add the group properties
            AddProperty(New GenericProperty(Of String)(Me, "DisplayName"))
            AddProperty(New GenericProperty(Of String)(Me, "FullName"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "BindingEnabled"))
            ' The group starts with an empty rule collection of its own.
            AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of VariableBindingRule))(Me, "BindingRules", New ObjectPropertyContainerCollection(Of VariableBindingRule)))

            ' Custom logic for the nodes collection
            ChildNodes.EnsureNamesUnique = True
            ' DeserializeProperty reapplies these same collection settings after the child nodes
            ' have been deserialized.
            ChildNodes.UniqueNameNumberSeparator = ""

            ' Register channels components collection
            RegisterChildNodesCollectionHandlers(ChildNodes)

            ' Refresh the full name
            RefreshFullName()

            ' Save the properties
            Save()
        End Sub

#End Region

#Region " CHILD NODES HANDLING "

        ''' <summary>
        ''' Registers the collection handlers, but only if not in deserialization process
        ''' </summary>
        ''' <param name="collection">The collection to be registered.</param>
        Private Sub RegisterChildNodesCollectionHandlers(ByVal collection As TreeNodeComponentCollection(Of IVariableComponent))
            ' If in deserialization process, delay the registration of the collection handlers
            If Not InDeserializationProcess() Then
                ' Existing Variable children are also subscribed, so that renaming a child that is
                ' already in the collection still updates its binding rule.
                AddHandler collection.Inserted, AddressOf OnChildNodesComponentInserted
                AddHandler collection.Removed, AddressOf OnChildNodesComponentRemoved
                For Each childComp As TreeNodeComponent(Of IVariableComponent) In collection
                    If TypeOf childComp Is Variable Then
                        AddHandler CType(childComp, Variable).PropertyChanged, AddressOf OnChildNodesNodePropertyChanged
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Unregisters the collection handlers, no matter whether in deserialization process or not
        ''' </summary>
        ''' <param name="collection">The collection to be unregistered.</param>
        Private Sub UnregisterChildNodesCollectionHandlers(ByVal collection As TreeNodeComponentCollection(Of IVariableComponent))
            ' Runs even during deserialization, so handlers are always detached from a collection
            ' that is being replaced.
            RemoveHandler collection.Inserted, AddressOf OnChildNodesComponentInserted
            RemoveHandler collection.Removed, AddressOf OnChildNodesComponentRemoved
            For Each childComp As TreeNodeComponent(Of IVariableComponent) In collection
                If TypeOf childComp Is Variable Then
                    RemoveHandler CType(childComp, Variable).PropertyChanged, AddressOf OnChildNodesNodePropertyChanged
                End If
            Next
        End Sub

        ''' <summary>
        ''' Processes the inserted child component.
        ''' </summary>
        Private Sub OnChildNodesComponentInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IVariableComponent))
            ' Rule lookup ignores case, so inserting "speed" while a rule for "Speed" exists adds
            ' no rule and attaches no rename handler. A new rule gets an empty second argument,
            ' and the list is sorted again after each insertion.
            Dim variable As Variable = TryCast(e.Element, Variable)
            If variable IsNot Nothing AndAlso Not DoesVariableBindingRuleExists(variable.Name.Value) Then
                Dim bindingRule As New VariablePropertyBindingRule(variable.Name.Value, String.Empty)
                BindingRules.Value.Add(bindingRule)
                BindingRules.Value.Sort(AddressOf OnSortBindingRulesByVariableName)
                AddHandler variable.PropertyChanged, AddressOf OnChildNodesNodePropertyChanged
            End If
        End Sub

        ''' <summary>
        ''' Processes the removed child component.
        ''' </summary>
        Private Sub OnChildNodesComponentRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IVariableComponent))
            ' The rename handler is detached and the rule removed only when a rule with the
            ' variable's name is found.
            Dim variable As Variable = TryCast(e.Element, Variable)
            If variable IsNot Nothing Then
                Dim bindingRule As VariableBindingRule = GetVariableBindingRule(variable.Name.Value)
                If bindingRule IsNot Nothing Then
                    RemoveHandler variable.PropertyChanged, AddressOf OnChildNodesNodePropertyChanged
                    BindingRules.Value.Remove(bindingRule)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Processes the property changed on child components.
        ''' </summary>
        Private Sub OnChildNodesNodePropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            ' The rule is found by the old name and renamed to the new one. For example, with
            ' rules a, b and c, renaming variable b to z gives the sorted order a, c, z.
            Dim variable As Variable = TryCast(sender, Variable)
            If variable IsNot Nothing AndAlso e.Property Is variable.Name Then
                Dim bindingRule As VariableBindingRule = GetVariableBindingRule(CType(e.OldValue, String))
                If bindingRule IsNot Nothing Then
                    bindingRule.SetVariableNameValue(CType(e.NewValue, String))
                    BindingRules.Value.Sort(AddressOf OnSortBindingRulesByVariableName)
                End If
            End If
        End Sub

#End Region

#Region " SERIALIZATION "
        ''' <summary>
        ''' Adds nothing to the base behavior.
        ''' </summary>
        Protected Overrides Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SerializeProperty(prop, info)
        End Sub

        Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.DeserializeProperty(prop, info)

            ' Add some custom logic to the child nodes collection
            If prop Is ChildNodesProp Then
                ChildNodes.EnsureNamesUnique = True
                ChildNodes.UniqueNameNumberSeparator = ""
            End If
        End Sub
#End Region

#Region " EVENT HANDLERS "

        ''' <summary>
        ''' Moves the FullName subscription from the old parent to the new one. Because a refresh
        ''' here changes this group's FullName, which in turn raises ValueChanged for its own
        ''' children, an ancestor rename propagates through every level.
        ''' </summary>
        Protected Overrides Sub OnParentNodeChanged(ByVal oldParent As ITreeNode(Of IVariableComponent), ByVal newParent As ITreeNode(Of IVariableComponent))
            If oldParent IsNot Nothing Then
                RemoveHandler CType(oldParent, IVariableComponent).FullName.ValueChanged, AddressOf OnParentNodeFullNameChanged
            End If
            If newParent IsNot Nothing Then
                AddHandler CType(newParent, IVariableComponent).FullName.ValueChanged, AddressOf OnParentNodeFullNameChanged
            End If

            RefreshFullName()
        End Sub
        ''' <summary>
        ''' Refresh the full name when the parent node value changed.
        ''' </summary>
        Protected Sub OnParentNodeFullNameChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            RefreshFullName()
        End Sub

        ''' <summary>
        ''' Refreshes the full name.
        ''' </summary>
        Public Sub RefreshFullName()
            ' The previous flag value is restored, not cleared, so calling this from inside
            ' another ManualChange block does not end that block early.
            Dim oldManualChange As Boolean = ManualChange
            ManualChange = True

            Try
                ' Refresh the full name
                Dim newFullName As String = Me.Name.Value
                If ParentNode IsNot Nothing Then
                    ' For example, a parent whose FullName is "Root" and a group named "Motor"
                    ' give "Root.Motor". Without a parent, FullName equals Name.
                    newFullName = CType(ParentNode, IVariableComponent).FullName.Value + "." + Me.Name.Value
                End If

                ' Temporary to avoid exception in the rollback mechanism
                FullName.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                FullName.Value = newFullName
                ' The read-only attribute is put back so that FullName can only be set through
                ' this method.
                FullName.AddAttribute(New ReadOnlyPropertyAttribute(True))
            Finally
                ' Restore the previous manual change flag
                ManualChange = oldManualChange
            End Try
        End Sub

        ''' <summary>
        ''' Defines whether any change on the given property should be processed or not.
        ''' </summary>
        ''' <param name="e">The current property state.</param>
        ''' <returns>True on success, false otherwise.</returns>
        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            ' Skip event if this is  manual change
            If ManualChange Then Return False

            ' Do not process the event if the processed event has not effectively changed the value or state,
            If Not e.RootEvent.ValueChanged Then Return False

            ' Values restored during deserialization are ignored as well, so they trigger neither
            ' binding refreshes nor project change notifications.
            If InDeserializationProcess Then Return False

            ' Ok, do process the event.
            Return True
        End Function

        ''' <summary>
        ''' Manage changes that affect the object state.
        ''' </summary>
        ''' <param name="e">The event data.</param>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            ' Handlers move from the old child collection to the new one whenever ChildNodesProp
            ' is replaced. This happens before and outside the ShouldHandleChange filter, so it
            ' also runs during manual changes.
            If ChildNodesProp IsNot Nothing AndAlso e.RootEvent.Property Is ChildNodesProp AndAlso e.RootEvent.ValueChanged Then
                ' Must handle the changing value using property event instead of root event since the RootEvent can produce
                ' an exception if we modify the property value when calling it.
                If e.OldValue IsNot Nothing Then
                    UnregisterChildNodesCollectionHandlers(CType(e.OldValue, TreeNodeComponentCollection(Of IVariableComponent)))
                End If

                If e.NewValue IsNot Nothing Then
                    RegisterChildNodesCollectionHandlers(CType(e.NewValue, TreeNodeComponentCollection(Of IVariableComponent)))
                End If
            End If

            ' Checks e.Property rather than the root event, and is not gated by
            ' ShouldHandleChange, so FullName follows every effective rename, including one made
            ' during a manual change.
            If e.Property Is Me.Name AndAlso e.ValueChanged Then
                ' Refresh full name on name change
                RefreshFullName()
            End If

            ' Only changes made from outside that actually altered a value pass this filter.
            If ShouldHandleChange(e) Then

                ' Skip events if this is a manual change
                Me.ManualChange = True

                ' The flag is set before the handlers run, so property changes made inside them
                ' are not processed again.
                Try

                    ' ------------------------------------------------------------------
                    ' Refresh attributes and contents
                    ' ------------------------------------------------------------------
                    If e.RootEvent.Property Is BindingEnabled Then OnBindingEnabledChanged(e)

                    ' ------------------------------------------------------------------
                    ' Notify project changed
                    ' ------------------------------------------------------------------
                    If Project IsNot Nothing AndAlso e.RootEvent.Property IsNot Nothing AndAlso Not e.RootEvent.Property.IsCancellable Then
                        ' Only changes whose root property is not cancellable count as project
                        ' changes. Name, BindingEnabled, BindingRules and ChildNodesProp are all
                        ' marked Cancellable(False).
                        Project.NotifyProjectChanged()
                    End If

                Finally
                    ' Cleared in every case, including when a handler throws.
                    Me.ManualChange = False
                End Try
            End If

            ' Raise change events
            MyBase.OnPropertyChanged(e)
        End Sub

        Protected Overridable Sub OnNameChanged(ByVal e As PropertyValueChangedEventArgs)
            RefreshFullName()
        End Sub

        ''' <summary>
        ''' Enabling binding first creates the missing rules for the child variables and then makes
        ''' the rules operational. Disabling leaves the existing rules in place and only marks them
        ''' non-operational.
        ''' </summary>
        Protected Overridable Sub OnBindingEnabledChanged(ByVal e As PropertyValueChangedEventArgs)
            If BindingEnabled.Value Then
                RefreshBindingRulesContent()
            End If
            RefreshBindingRulesAttributes(AttributeAction.Assign)
        End Sub

        Protected Overridable Sub RefreshAttributes(ByVal action As AttributeAction)
            RefreshBindingRulesAttributes(action)
        End Sub
        ''' <summary>
        ''' AddAttribute is called with a fresh OperationalAttribute on every refresh, whatever the
        ''' action.
        ''' </summary>
        Protected Overridable Sub RefreshBindingRulesAttributes(ByVal action As AttributeAction)
            If action = AttributeAction.Assign Then
                BindingRules.AddAttribute(If(BindingEnabled.Value, New OperationalAttribute(True), New OperationalAttribute(False)))
            Else
                BindingRules.AddAttribute(New OperationalAttribute(False))
            End If
        End Sub

        ''' <summary>
        ''' Refresh binding rules variable content
        ''' </summary>
        Private Sub RefreshBindingRulesContent()
            ' Sorts once at the end, and only if at least one rule was added. Children that
            ' already have a rule, in any letter case, are skipped.
            Dim bBindingRuleAdded As Boolean = False
            For Each childNode As IVariableComponent In ChildNodes
                Dim childComp As Variable = TryCast(childNode, Variable)
                If childComp IsNot Nothing AndAlso Not DoesVariableBindingRuleExists(childComp.Name.Value) Then
                    Dim bindingRule As New VariablePropertyBindingRule(childComp.Name.Value, String.Empty)
                    BindingRules.Value.Add(bindingRule)
                    AddHandler childComp.PropertyChanged, AddressOf OnChildNodesNodePropertyChanged
                    bBindingRuleAdded = True
                End If
            Next
            If bBindingRuleAdded Then
                BindingRules.Value.Sort(AddressOf OnSortBindingRulesByVariableName)
            End If
        End Sub

        ''' <summary>
        ''' Sort binding rules by variable name
        ''' </summary>
        Private Function OnSortBindingRulesByVariableName(ByVal leftVariableBindingRule As VariableBindingRule, ByVal rightVariableBindingRule As VariableBindingRule) As Integer
            ' Comparer.Default compares strings using the current culture, unlike the
            ' case-insensitive invariant lookup in GetVariableBindingRule.
            Return System.Collections.Comparer.Default.Compare(leftVariableBindingRule.VariableName.Value, rightVariableBindingRule.VariableName.Value)
        End Function
#End Region

#Region " QUERYING "

        ''' <summary>
        ''' A group that is not attached to a project has no query manager, so building a query
        ''' fails with InvalidOperationException.
        ''' </summary>
        Public Function BuildQuery(ByVal options As QueryBuildingOptions) As String Implements IQueryableTarget.BuildQuery
            If QueryManager Is Nothing Then
                Throw New InvalidOperationException("Missing query manager.")
            End If
            Return QueryManager.BuildObjectQuery(Me, options)
        End Function

        ''' <summary>
        ''' Called by name through RequestAddableContentTypeMethodName on BindingRules, so renaming
        ''' this method breaks that link. Only VariablePropertyBindingRule can be added there.
        ''' </summary>
        Protected Function RequestBindingRulesAddableContentTypes(ByVal prop As ObjectProperty) As System.Collections.Generic.List(Of Type)
            Return New List(Of Type) From { _
                GetType(VariablePropertyBindingRule) _
                }
        End Function
#End Region

#Region " QUERY MANAGER "
        Public ReadOnly Property QueryManager() As QueryManager Implements IQueryManagerProvider.QueryManager
            Get
                ' Returns Nothing whenever the group has no project.
                Return If(Project IsNot Nothing, Project.QueryManager, Nothing)
            End Get
        End Property
#End Region


#Region " GET BINDING RULE "
        ''' <summary>
        ''' Linear scan that ignores case using the invariant culture and returns the first match,
        ''' so "SPEED" finds the rule for "speed". Returns Nothing when no rule matches.
        ''' </summary>
        Public Function GetVariableBindingRule(ByVal variableName As String) As VariableBindingRule
            For Each bindingRule As VariableBindingRule In BindingRules.Value
                If String.Equals(variableName, bindingRule.VariableName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    Return bindingRule
                End If
            Next
            Return Nothing
        End Function

        Public Function DoesVariableBindingRuleExists(ByVal variableName As String) As Boolean
            Return GetVariableBindingRule(variableName) IsNot Nothing
        End Function
#End Region

#Region " IVariableComponent IMPLEMENTATION "

#Region " PROPERTIES "

        Public ReadOnly Property VariableManager() As VariableManager Implements IVariableComponent.VariableManager
            Get
                ' Nothing when the group is not in a tree. A tree of any other type makes CType
                ' throw InvalidCastException.
                Return CType(Me.Tree, VariableManager)
            End Get
        End Property

        Public ReadOnly Property Project() As Project
            Get
                Return If(VariableManager IsNot Nothing, VariableManager.Project, Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Both validators apply. The first requires an identifier such as "_tmp1" and rejects
        ''' "1abc". The second rejects an exact reserved word such as "class" but accepts "classic",
        ''' because each alternative must end the string.
        ''' </summary>
        <Category("General"), _
        DefaultValue(DefaultVariableGroupName), _
        RegexValidator("^[_a-zA-Z][_$a-zA-Z0-9]*$", "Invalid identifier"), _
        RegexValidator("^(?!((do|if|in|for|let|new|try|var|case|else|enum|eval|false|null|this|true|void|with|break|catch|class|const|super|throw|while|yield|delete|export|import|public|return|static|switch|typeof|default|extends|finally|package|private|continue|debugger|function|arguments|interface|protected|implements|instanceof)$)).*$", "Reserved word"), _
        Cancellable(False)> _
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Only a stored property; nothing shown derives it.
        ''' </summary>
        <Category("General"), DisplayName("Display name"), Operational(False)> _
        Public ReadOnly Property DisplayName() As GenericProperty(Of String)
            Get
                Return CType(Properties("DisplayName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Written only by RefreshFullName, which keeps it in the form parent FullName, a dot, then
        ''' Name.
        ''' </summary>
        Public ReadOnly Property FullName() As GenericProperty(Of String) Implements IVariableComponent.FullName
            Get
                Return CType(Properties("FullName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Changes to this property drive OnBindingEnabledChanged through OnPropertyChanged.
        ''' </summary>
        <DisplayName("Binding Enabled"), DefaultValue(False), XmlElementName("BindingEnabled"), ValueRepresentation(ValueRepresentation.Attribute), Category("General"), Cancellable(False)> _
        Public ReadOnly Property BindingEnabled() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("BindingEnabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Its operational state is not fixed by this attribute; RefreshBindingRulesAttributes
        ''' assigns it from BindingEnabled.
        ''' </summary>
        <ManageableCollection(True, ElementsName:="", RequestAddableContentTypeMethodName:="RequestBindingRulesAddableContentTypes"), Category("Binding Rules"), DisplayName(""), Operational(False), Cancellable(False), StaticCollectionMember(True), MergableProperty(False)> _
        Public ReadOnly Property BindingRules() As GenericProperty(Of ObjectPropertyContainerCollection(Of VariableBindingRule))
            Get
                Return CType(Properties("BindingRules"), GenericProperty(Of ObjectPropertyContainerCollection(Of VariableBindingRule)))
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to mark the child collection as not cancellable, so replacing it counts
        ''' as a project change in OnPropertyChanged.
        ''' </summary>
        <Cancellable(False)> _
        Public Overrides ReadOnly Property ChildNodesProp() As GenericProperty(Of TreeNodeComponentCollection(Of IVariableComponent))
            Get
                Return MyBase.ChildNodesProp
            End Get
        End Property
#End Region

#End Region

    End Class

    ''' <summary>
    ''' Event data that carries one Variable, fixed at construction.
    ''' </summary>
    Public Class VariableEventArgs
        Inherits EventArgs

        ' The current variable
        Private m_Variable As Variable
        Public ReadOnly Property Variable() As Variable
            Get
                Return Me.m_Variable
            End Get
        End Property

        Public Sub New(ByVal variable As Variable)
            Me.m_Variable = variable
        End Sub

    End Class


#End Region

End Namespace
