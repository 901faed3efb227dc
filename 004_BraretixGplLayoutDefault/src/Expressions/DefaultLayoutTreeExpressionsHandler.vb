' Keeps the expression properties of layout tree nodes linked to the project's variables. At
' construction, every container node in the tree is added to a container collection. Each
' insertion subscribes to expression changes, records property-to-variable relations taken from
' the parsed expressions, and makes this handler the owner of the properties. Node add and remove
' events, along with the variable manager's added, removed, value and rename events, rebuild those
' relations and re-resolve the affected formula properties. Relation events add or remove this
' handler as a subscriber of live variables. The tree, container, expression and variable handlers
' each re-post themselves through the synchronization object when invoked off its thread.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports NLog
Imports Jint.Parser.Ast

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Expressions
	Public Class DefaultLayoutTreeExpressionsHandler
		Implements IExpressionPropertyHandler
		Implements ISubscriber
		Implements IDisposable

#Region "Fields"

		''' <summary>
		''' This may be Nothing, and then handlers run on the caller's thread. When it is set and
		''' InvokeRequired is true, a handler queues itself with BeginInvoke and returns at once, so
		''' its work runs later on the object's thread.
		''' </summary>
		Private m_SynchronizationObject As ISynchronizeInvoke
		''' <summary>
		''' Declared WithEvents so that NodeAdded and NodeRemoved reach the handlers below. Setting
		''' it to Nothing in Dispose detaches those Handles clauses.
		''' </summary>
		Private WithEvents m_LayoutTree As DefaultLayoutTree
		Private m_Project As Project
		''' <summary>
		''' Taken from project.VariableManager at construction and drives the four variable
		''' handlers. The relation lookups go through Me.Project.VariableManager instead of this
		''' field.
		''' </summary>
		Private WithEvents m_VariableManager As VariableManager
		Private m_Engine As IExpressionEngine

		''' <summary>
		''' The Inserted and Removed events of this collection do all the per-container wiring. Any
		''' Add or Remove on it therefore passes through OnExpressionPropertyContainerAdded or
		''' OnExpressionPropertyContainerRemoved.
		''' </summary>
		Private WithEvents m_ExpressionPropertyContainers As New ExpressionPropertyContainerCollection()
		''' <summary>
		''' Holds one relation per pair of expression property and variable named in its expression.
		''' GetRelationsAsRelatedObject finds properties by variable, and GetRelationsAsProperty
		''' finds variables by property.
		''' </summary>
		Private WithEvents m_ExpressionPropertyRelations As New ExpressionPropertyRelationCollection()

#End Region ' Fields

#Region "Properties"

		Public ReadOnly Property SynchronizationObject() As ISynchronizeInvoke
			Get
				Return m_SynchronizationObject
			End Get
		End Property

		Public ReadOnly Property LayoutTree() As DefaultLayoutTree
			Get
				Return m_LayoutTree
			End Get
		End Property

		Public ReadOnly Property Project() As Project
			Get
				Return m_Project
			End Get
		End Property

		Public ReadOnly Property Engine() As IExpressionEngine Implements IExpressionPropertyHandler.Engine
			Get
				Return m_Engine
			End Get
		End Property

		''' <summary>
		''' Built anew from the project on every read, so each Resolve call gets a fresh parameter
		''' collection.
		''' </summary>
		Public ReadOnly Property Parameters() As ExpressionParameterCollection Implements IExpressionPropertyHandler.Parameters
			Get
				Return DefaultLayoutExpressionHelper.BuildExpressionParameters(Me.Project)
			End Get
		End Property

#End Region ' Properties

		''' <summary>
		''' The fields must be assigned before registration, because the container-inserted handler
		''' parses with Engine and looks up variables through Project. project must not be Nothing,
		''' since its VariableManager is read here.
		''' </summary>
		Public Sub New(engine As IExpressionEngine, layoutTree As DefaultLayoutTree, project As Project, synchronizationObject As ISynchronizeInvoke)
			m_Engine = engine
			m_LayoutTree = layoutTree
			m_Project = project
			m_VariableManager = project.VariableManager
			m_SynchronizationObject = synchronizationObject

			RegisterLayoutTreeExpressionPropertyContainers(m_LayoutTree)
		End Sub

		''' <summary>
		''' Dispose the current instance
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			' Both collections are emptied before the tree and variable manager references are
			' dropped. Assigning Nothing to the WithEvents fields unhooks their event handlers.
			m_ExpressionPropertyContainers.Clear()
			m_ExpressionPropertyRelations.Clear()

			m_LayoutTree = Nothing
			m_VariableManager = Nothing
		End Sub

		''' <summary>
		''' Registers the added node and all its descendants, so a subtree inserted in one step
		''' contributes every container it holds.
		''' </summary>
		Public Sub OnLayoutTreeNodeAdded(ByVal sender As Object, ByVal e As TreeNodeEventArgs(Of IDefaultLayoutTreeNode)) Handles m_LayoutTree.NodeAdded
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				' The lambda re-enters this same method on the target thread, where InvokeRequired
				' is false, so the second call falls through to the real work. The arguments
				' travel as an object array and are recast there.
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnLayoutTreeNodeAdded(sender2, DirectCast(e2, TreeNodeEventArgs(Of IDefaultLayoutTreeNode))), New Object() {sender, e})
				Return
			End If

			RegisterLayoutTreeNodeExpressionPropertyContainers(e.Node)
		End Sub

		''' <summary>
		''' Mirrors the node-added handler. The removed node and its descendants are unregistered,
		''' and through the Removed event their relations are dropped.
		''' </summary>
		Public Sub OnLayoutTreeNodeRemoved(ByVal sender As Object, ByVal e As TreeNodeEventArgs(Of IDefaultLayoutTreeNode)) Handles m_LayoutTree.NodeRemoved
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnLayoutTreeNodeRemoved(sender2, DirectCast(e2, TreeNodeEventArgs(Of IDefaultLayoutTreeNode))), New Object() {sender, e})
				Return
			End If

			UnregisterLayoutTreeNodeExpressionPropertyContainers(e.Node)
		End Sub

		''' <summary>
		''' Runs for each container inserted into the collection. It subscribes to expression
		''' changes and records variable relations for every property. It then sets each property's
		''' ExpressionHandler to this instance, so later Parse and Resolve calls on those properties
		''' arrive here.
		''' </summary>
		Private Sub OnExpressionPropertyContainerAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IExpressionPropertyContainer)) Handles m_ExpressionPropertyContainers.Inserted
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnExpressionPropertyContainerAdded(sender2, DirectCast(e2, PowerListEventArgs(Of IExpressionPropertyContainer))), New Object() {sender, e})
				Return
			End If

			AddHandler e.Element.PropertyExpressionChanged, AddressOf Me.OnPropertyExpressionChanged
			AddExpressionPropertyContainerRelations(e.Element)

			For Each Item As IExpressionProperty In e.Element.ExpressionProperties
				Item.ExpressionHandler = Me
			Next Item
		End Sub

		''' <summary>
		''' Reverses the insertion wiring. ExpressionHandler is cleared only where it still points
		''' to this instance, so properties claimed by another handler keep theirs.
		''' </summary>
		Private Sub OnExpressionPropertyContainerRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IExpressionPropertyContainer)) Handles m_ExpressionPropertyContainers.Removed
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnExpressionPropertyContainerRemoved(sender2, DirectCast(e2, PowerListEventArgs(Of IExpressionPropertyContainer))), New Object() {sender, e})
				Return
			End If

			RemoveHandler e.Element.PropertyExpressionChanged, AddressOf Me.OnPropertyExpressionChanged
			RemoveExpressionPropertyContainerRelations(e.Element)

			For Each Item As IExpressionProperty In e.Element.ExpressionProperties
				If Item.ExpressionHandler Is Me Then
					Item.ExpressionHandler = Nothing
				End If
			Next Item
		End Sub

		''' <summary>
		''' When a property's expression changes, its relations are rebuilt from the new text: the
		''' old variable links are removed and the new names are looked up.
		''' </summary>
		Private Sub OnPropertyExpressionChanged(ByVal sender As Object, ByVal e As PropertyExpressionChangedEventArgs)
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnPropertyExpressionChanged(sender2, DirectCast(e2, PropertyExpressionChangedEventArgs)), New Object() {sender, e})
				Return
			End If

			' Update existing relations
			UpdateExpressionPropertyRelations(e.Property)
		End Sub

		''' <summary>
		''' AddExpressionPropertyRelations skips names that GetVariable cannot find, so an
		''' expression naming a not-yet-existing variable has no relation to it. A newly added
		''' variable is therefore matched by name across every registered property, not through the
		''' relation collection.
		''' </summary>
		Private Sub OnVariableAdded(ByVal sender As Object, ByVal e As VariableEventArgs) Handles m_VariableManager.VariableAdded
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnVariableAdded(sender2, DirectCast(e2, VariableEventArgs)), New Object() {sender, e})
				Return
			End If


			For Each Container As IExpressionPropertyContainer In m_ExpressionPropertyContainers
				For Each ExpressionProp As IExpressionProperty In Container.ExpressionProperties
					Select Case True
						Case TypeOf ExpressionProp Is IExpressionFormulaProperty
							Dim FormulaExpressionProp As IExpressionFormulaProperty = DirectCast(ExpressionProp, IExpressionFormulaProperty)

							' A formula is revisited only if it names the variable and is
							' currently in error or unresolved; formulas that already resolve are
							' left alone. For example, a formula "Width * 2" that failed because
							' Width was missing gets a relation to Width and is resolved again.
							If FormulaExpressionProp.Expression IsNot Nothing AndAlso
								(FormulaExpressionProp.IsExpressionInError OrElse FormulaExpressionProp.ExpressionResolutionStatus = PropertyExpressionResolutionStatus.Unknown) AndAlso
								DefaultLayoutExpressionHelper.IsExpressionReferringVariableName(FormulaExpressionProp.Expression, e.Variable.FullName.Value) Then

								UpdateExpressionPropertyRelations(FormulaExpressionProp)

								' Resolution failures are swallowed so that one bad formula does
								' not stop the scan of the remaining properties.
								Try
									FormulaExpressionProp.ResolveExpression()
								Catch ex As Exception
								End Try

							End If

						Case TypeOf ExpressionProp Is IExpressionFunctionProperty
							Dim FunctionExpressionProp As IExpressionFunctionProperty = DirectCast(ExpressionProp, IExpressionFunctionProperty)

							' Function properties are matched on the name alone, without a status
							' check. They get their relations rebuilt and are re-parsed with
							' TryParseExpression rather than resolved.
							If FunctionExpressionProp.Expression IsNot Nothing AndAlso
								DefaultLayoutExpressionHelper.IsExpressionReferringVariableName(FunctionExpressionProp.Expression, e.Variable.FullName.Value) Then

								UpdateExpressionPropertyRelations(FunctionExpressionProp)
								FunctionExpressionProp.TryParseExpression()
							End If

					End Select
				Next ExpressionProp
			Next Container
		End Sub

		''' <summary>
		''' Only properties already related to the removed variable are visited. Their relations are
		''' rebuilt from the current expression text, and formula properties are then re-resolved
		''' with any failure swallowed.
		''' </summary>
		Private Sub OnVariableRemoved(ByVal sender As Object, ByVal e As VariableEventArgs) Handles m_VariableManager.VariableRemoved
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnVariableRemoved(sender2, DirectCast(e2, VariableEventArgs)), New Object() {sender, e})
				Return
			End If


			For Each RelatedToProperty As ExpressionPropertyRelation In m_ExpressionPropertyRelations.GetRelationsAsRelatedObject(e.Variable)
				' Update relation (removal)
				UpdateExpressionPropertyRelations(RelatedToProperty.Property)

				If TypeOf RelatedToProperty.Property Is IExpressionFormulaProperty Then
					Try
						DirectCast(RelatedToProperty.Property, IExpressionFormulaProperty).ResolveExpression()
					Catch ex As Exception
					End Try
				End If
			Next RelatedToProperty
		End Sub

		''' <summary>
		''' A value change leaves the expression text unchanged, so relations stay as they are. Only
		''' related formula properties are re-resolved; function properties are not touched.
		''' </summary>
		Public Sub OnVariableValueChanged(ByVal sender As Object, ByVal e As VariableValueChangedEventArgs) Handles m_VariableManager.VariableValueChanged
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnVariableValueChanged(sender2, DirectCast(e2, VariableValueChangedEventArgs)), New Object() {sender, e})
				Return
			End If


			For Each RelatedToProperty As ExpressionPropertyRelation In m_ExpressionPropertyRelations.GetRelationsAsRelatedObject(e.Variable)
				If TypeOf RelatedToProperty.Property Is IExpressionFormulaProperty Then
					Try
						DirectCast(RelatedToProperty.Property, IExpressionFormulaProperty).ResolveExpression()
					Catch ex As Exception
					End Try
				End If
			Next RelatedToProperty
		End Sub

		''' <summary>
		''' Works in two passes. The first pass rewrites each expression linked to the variable,
		''' replacing OldFullName with NewFullName. The second pass scans every property by the new
		''' name, which finds expressions that already used that name but had no relation to it.
		''' </summary>
		Private Sub OnVariableFullNameChanged(ByVal sender As Object, ByVal e As VariableFullNameChangedEventArgs) Handles m_VariableManager.VariableFullNameChanged
			If m_SynchronizationObject IsNot Nothing AndAlso m_SynchronizationObject.InvokeRequired Then
				m_SynchronizationObject.BeginInvoke(Sub(sender2 As Object, e2 As Object) OnVariableFullNameChanged(sender2, DirectCast(e2, VariableFullNameChangedEventArgs)), New Object() {sender, e})
				Return
			End If

			' Rename expression linked to renamed variable
			For Each RelatedToProperty As ExpressionPropertyRelation In m_ExpressionPropertyRelations.GetRelationsAsRelatedObject(e.Variable)
				If RelatedToProperty.Property.Expression IsNot Nothing Then
					RelatedToProperty.Property.Expression = DefaultLayoutExpressionHelper.RenameExpressionVariable(RelatedToProperty.Property.Expression, e.OldFullName, e.NewFullName)
				End If
			Next RelatedToProperty


			' Same selection as in OnVariableAdded, keyed on NewFullName. Function properties here
			' get their relations rebuilt but are not re-parsed.
			For Each Container As IExpressionPropertyContainer In m_ExpressionPropertyContainers
				For Each ExpressionProp As IExpressionProperty In Container.ExpressionProperties
					Select Case True
						Case TypeOf ExpressionProp Is IExpressionFormulaProperty
							Dim FormulaExpressionProp As IExpressionFormulaProperty = DirectCast(ExpressionProp, IExpressionFormulaProperty)

							If FormulaExpressionProp.Expression IsNot Nothing AndAlso
								(FormulaExpressionProp.IsExpressionInError OrElse FormulaExpressionProp.ExpressionResolutionStatus = PropertyExpressionResolutionStatus.Unknown) AndAlso
								DefaultLayoutExpressionHelper.IsExpressionReferringVariableName(FormulaExpressionProp.Expression, e.NewFullName) Then

								UpdateExpressionPropertyRelations(FormulaExpressionProp)

								Try
									FormulaExpressionProp.ResolveExpression()
								Catch ex As Exception
								End Try

							End If

						Case TypeOf ExpressionProp Is IExpressionFunctionProperty
							Dim FunctionExpressionProp As IExpressionFunctionProperty = DirectCast(ExpressionProp, IExpressionFunctionProperty)

							If FunctionExpressionProp.Expression IsNot Nothing AndAlso
								DefaultLayoutExpressionHelper.IsExpressionReferringVariableName(FunctionExpressionProp.Expression, e.NewFullName) Then

								UpdateExpressionPropertyRelations(FunctionExpressionProp)
							End If

					End Select
				Next ExpressionProp
			Next Container
		End Sub

		''' <summary>
		''' IsFirstRelatedObjectRelation makes this handler subscribe once per live variable, when
		''' the first relation to it appears, rather than once per property.
		''' </summary>
		Private Sub OnRelationAdded(ByVal sender As Object, ByVal e As ExpressionPropertyRelationAddedEventArgs) Handles m_ExpressionPropertyRelations.RelationAdded
			If TypeOf e.Relation.RelatedObject Is ILiveVariable AndAlso e.IsFirstRelatedObjectRelation Then
				DirectCast(e.Relation.RelatedObject, ILiveVariable).Subscribers.Add(Me)
			End If
		End Sub

		''' <summary>
		''' Unsubscribes only when the last relation to the live variable is removed. Paired with
		''' OnRelationAdded, this gives Subscribers one Add and one Remove per variable.
		''' </summary>
		Private Sub OnRelationRemoved(ByVal sender As Object, ByVal e As ExpressionPropertyRelationRemovedEventArgs) Handles m_ExpressionPropertyRelations.RelationRemoved
			If TypeOf e.Relation.RelatedObject Is ILiveVariable AndAlso e.WasLastRelatedObjectRelation Then
				DirectCast(e.Relation.RelatedObject, ILiveVariable).Subscribers.Remove(Me)
			End If
		End Sub

		''' <summary>
		''' FlattenNodes visits the whole tree; nodes that are not containers are skipped.
		''' </summary>
		Private Sub RegisterLayoutTreeExpressionPropertyContainers(tree As DefaultLayoutTree)
			For Each Node In tree.FlattenNodes()
				If TypeOf Node Is IExpressionPropertyContainer Then
					RegisterExpressionPropertyContainer(DirectCast(Node, IExpressionPropertyContainer))
				End If
			Next Node
		End Sub

		Private Sub RegisterLayoutTreeNodeExpressionPropertyContainers(node As IDefaultLayoutTreeNode)
			If TypeOf node Is IExpressionPropertyContainer Then
				RegisterExpressionPropertyContainer(DirectCast(node, IExpressionPropertyContainer))
			End If

			For Each Child In node.Descendants()
				If TypeOf Child Is IExpressionPropertyContainer Then
					RegisterExpressionPropertyContainer(DirectCast(Child, IExpressionPropertyContainer))
				End If
			Next Child
		End Sub

		''' <summary>
		''' Adding raises Inserted, and OnExpressionPropertyContainerAdded does all the wiring.
		''' </summary>
		Private Sub RegisterExpressionPropertyContainer(container As IExpressionPropertyContainer)
			m_ExpressionPropertyContainers.Add(container)
		End Sub


		Private Sub UnRegisterLayoutTreeExpressionPropertyContainers(tree As DefaultLayoutTree)
			For Each Node In tree.FlattenNodes()
				If TypeOf Node Is IExpressionPropertyContainer Then
					UnregisterExpressionPropertyContainer(DirectCast(Node, IExpressionPropertyContainer))
				End If
			Next Node
		End Sub

		Private Sub UnregisterLayoutTreeNodeExpressionPropertyContainers(node As IDefaultLayoutTreeNode)
			If TypeOf node Is IExpressionPropertyContainer Then
				UnregisterExpressionPropertyContainer(DirectCast(node, IExpressionPropertyContainer))
			End If

			For Each Child In node.Descendants()
				If TypeOf Child Is IExpressionPropertyContainer Then
					UnregisterExpressionPropertyContainer(DirectCast(Child, IExpressionPropertyContainer))
				End If
			Next Child
		End Sub

		''' <summary>
		''' Removing raises Removed, and OnExpressionPropertyContainerRemoved undoes the wiring.
		''' </summary>
		Private Sub UnregisterExpressionPropertyContainer(container As IExpressionPropertyContainer)
			m_ExpressionPropertyContainers.Remove(container)
		End Sub

		''' <summary>
		''' Remove runs before Add because RemoveExpressionPropertyRelations drops every relation of
		''' the property. In the reverse order, the freshly added relations would be deleted too.
		''' </summary>
		Private Sub UpdateExpressionPropertyRelations(prop As IExpressionProperty)
			RemoveExpressionPropertyRelations(prop)
			AddExpressionPropertyRelations(prop)
		End Sub

		Private Sub AddExpressionPropertyContainerRelations(container As IExpressionPropertyContainer)
			For Each ExpressionProp As IExpressionProperty In container.ExpressionProperties
				AddExpressionPropertyRelations(ExpressionProp)
			Next ExpressionProp
		End Sub

		''' <summary>
		''' A property whose expression is Nothing, or whose AST cannot be built, gets no relations.
		''' Names go into a HashSet so that a repeated name yields one relation, and names
		''' GetVariable does not find are skipped. For example, "a + a * b" with only a defined
		''' produces a single relation, to a.
		''' </summary>
		Private Sub AddExpressionPropertyRelations(prop As IExpressionProperty)
			If prop.Expression IsNot Nothing Then
				' Parse expression
				Dim ExpressionAst As IAst = DefaultLayoutExpressionHelper.GetExpressionAst(prop.Expression, Engine.Parser)

				If ExpressionAst IsNot Nothing Then
					Dim VariableNames As New HashSet(Of String)

					DefaultLayoutExpressionHelper.TraverseAstNodeForVariableNames(ExpressionAst.Root, VariableNames)

					For Each VariableName As String In VariableNames
						Dim Variable As Variable = Me.Project.VariableManager.GetVariable(VariableName)

						If Variable IsNot Nothing Then
							AddExpressionPropertyVariableRelation(prop, Variable)
						End If
					Next VariableName
				End If
			End If
		End Sub

		Private Sub AddExpressionPropertyVariableRelation(prop As IExpressionProperty, var As Variable)
			Dim Relation As New ExpressionPropertyRelation(prop, var)

			m_ExpressionPropertyRelations.Add(Relation)
		End Sub

		Private Sub RemoveExpressionPropertyContainerRelations(container As IExpressionPropertyContainer)
			For Each ExpressionProp As IExpressionProperty In container.ExpressionProperties
				RemoveExpressionPropertyRelations(ExpressionProp)
			Next ExpressionProp
		End Sub

		Private Sub RemoveExpressionPropertyRelations(prop As IExpressionProperty)
			' Removes each relation that has prop as its property side; relation events then
			' handle live-variable unsubscription.
			For Each Relation As ExpressionPropertyRelation In m_ExpressionPropertyRelations.GetRelationsAsProperty(prop)
				m_ExpressionPropertyRelations.Remove(Relation)
			Next Relation
		End Sub

		''' <summary>
		''' Reuses an AST already cached on an IAstRepresentable expression; otherwise it parses
		''' with the engine's parser. Formula properties reject a freshly parsed tree that contains
		''' a variable assignment. A cached AST bypasses that check. A new AST is stored back only
		''' when the expression is IAstRepresentable and still has none.
		''' </summary>
		Public Function Parse(prop As IExpressionProperty) As IAst Implements IExpressionPropertyHandler.Parse
			Try
				Dim Ast As IAst = Nothing

				If TypeOf prop.Expression Is IAstRepresentable Then
					Ast = DirectCast(prop.Expression, IAstRepresentable).Ast
				End If

				If Ast Is Nothing Then
					Ast = Me.Engine.Parser.Parse(prop.Expression)

					' Check for variable assignation in function (not allowed)
					If TypeOf prop Is IExpressionFormulaProperty Then
						If DefaultLayoutExpressionHelper.TraverseAstNodeForVariableAssignmentExpression(Ast.Root) Then
							Throw New InvalidOperationException("Invalid variable assignation")
						End If
					End If

					If TypeOf prop.Expression Is IAstRepresentable AndAlso DirectCast(prop.Expression, IAstRepresentable).Ast Is Nothing Then
						DirectCast(prop.Expression, IAstRepresentable).SetAst(Ast)
					End If
				End If

				Return Ast
			Catch ex As ExpressionParseException
				' An ExpressionParseException passes through unchanged.
				Throw
			Catch ex As Exception
				' Any other failure, including the assignment rejection above, is wrapped in an
				' ExpressionParseException that carries the expression and the original message.
				Throw New ExpressionParseException(prop.Expression, ex.Message, ex)
			End Try
		End Function

		Public Function Resolve(prop As IExpressionProperty) As Object Implements IExpressionPropertyHandler.Resolve
			' Parse runs for its checks and its AST caching, and its result is discarded. A parse
			' error propagates to the caller before resolution starts.
			Me.Parse(prop)


			' The resolver receives the raw expression together with a parameter collection built
			' fresh for this call.
			Return Me.Engine.Resolver.Resolve(prop.Expression, Me.Parameters)
		End Function

#Region "IExpressionPropertyHandler - Methods"

		''' <summary>
		''' Return the identifier of the current expression property handler instance
		''' </summary>
		Public ReadOnly Property Identifier() As String Implements IExpressionPropertyHandler.Identifier
			Get
				' Uses the runtime type name, so every instance of this class reports the same
				' identifier.
				Return Me.GetType().Name
			End Get
		End Property

#End Region ' IExpressionPropertyHandler - Methods

	End Class
End Namespace
