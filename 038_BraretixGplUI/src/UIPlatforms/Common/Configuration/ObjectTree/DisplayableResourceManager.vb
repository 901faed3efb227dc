' Keeps the resource configuration object tree in step with the current project and supplies the
' commands that act on one or several selected nodes. Resource-manager events add or remove tree
' nodes as resources and relations change. Multi-selection actions cover delete, format, live
' variables, variable-group binding, renumber and swap, and renumbering runs through an offline
' check, a dialog or a direct swap map, an override check, and then the resource manager. During a
' multi-object batch update, two observable lists carry shared state: adding a resource hooks its
' users-update event, and adding a drawing document begins a batch update on it. Handlers are
' attached at construction, moved when the project changes, and detached in Dispose.
Option Strict On
Option Explicit On
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.Runtime
Imports Braretix.Win.Controls

Namespace UIPlatforms.Common.Configuration.ObjectTree

	Public MustInherit Class DisplayableResourceManager
		Inherits DisplayableObjectTreeManager

#Region "Members"

		''' <summary>
		''' Action keys serve as lookup keys. SetupVariableGroupBindableObject uses them to avoid
		''' adding an action twice, and FilterOutUnapplicableMultipleSelectionActions removes
		''' actions by these same keys, so renaming a key changes both behaviours.
		''' </summary>
		Public Const BindToNewConfigurationVariableGroupActionName As String = "BindToNewConfigurationVariableGroup"
		Public Const BindToNewConfigurationVariableGroupActionText As String = "Bind to New Configuration Variable Group..."
		Public Const BindToExistingConfigurationVariableGroupActionName As String = "BindToExistingConfigurationVariableGroup"
		Public Const BindToExistingConfigurationVariableGroupActionText As String = "Bind to Existing Configuration Variable Group..."
		Public Const RemoveAllBindingsActionName As String = "RemoveAllBindings"
		Public Const RemoveAllBindingsActionText As String = "Remove All Bindings"
		Public Const RenumberActionName As String = "Renumber"
		Public Const RenumberActionActionText As String = "Renumber..."
		Public Const RenumberActionActionImageName As String = "Renumber"
		Public Const SwapConfigActionName As String = "SwapConfigurations"
		Public Const SwapConfigActionText As String = "Swap"
		Public Const SwapConfigActionImageName As String = "ExchangeNumber"

		''' <summary>
		''' Set once in the constructor and read through the Application property by every handler.
		''' The resource-manager subscriptions are reached through it, so it must stay the instance
		''' whose events were hooked.
		''' </summary>
		Private m_Application As GplApplication
		''' <summary>
		''' Initial sort state. Assigning either property through its setter raises a sort refresh
		''' even when the value is unchanged.
		''' </summary>
		Private m_SortMode As DisplayableResourceSortMode = DisplayableResourceSortMode.ByIndex
		Private m_SortOrder As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending
		''' <summary>
		''' Resources whose users-update event is hooked for the current multi-object batch.
		''' Inserting an element adds the handler and removing it detaches the handler, so
		''' membership in this list is the subscription.
		''' </summary>
		Private WithEvents m_MultipleDisplayableObjectEventRegisteredResources As New PowerList(Of AdvancedConfigurableResource)
		''' <summary>
		''' Drawing documents held in batch-update mode. Inserting begins a batch update on the
		''' document and removing finishes it, so every document added must later leave this list to
		''' be released.
		''' </summary>
		Private WithEvents m_MultipleDisplayableObjectDocumentsInBatchUpdate As New PowerList(Of IDrawingDocument)

#Region "Events"

		''' <summary>
		''' Raised only through NotifyGroupToolsRefreshRequested and OnGroupToolsRefreshRequested;
		''' nothing else in this class raises it.
		''' </summary>
		Public Event GroupToolsRefreshRequested(ByVal sender As Object, ByVal e As LabeledPropertyGroupPanelEventArgs)

#End Region

#End Region

#Region "Constructors"

		''' <summary>
		''' Handlers are attached to the resource manager of the project current at construction.
		''' OnProjectChanged detaches them from the old project and attaches them to the new one.
		''' </summary>
		Public Sub New(ByVal application As GplApplication)
			' Requires ProjectManager and its Project to be non-null at construction, because the
			' resource-manager handlers below are attached without a null check.
			m_Application = application
			AddHandler m_Application.ProjectConversionCompleted, AddressOf OnProjectConversionCompleted
			AddHandler m_Application.ProjectChanged, AddressOf OnProjectChanged
			AddHandler m_Application.ProjectManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
			AddHandler m_Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
			AddHandler m_Application.ProjectManager.Project.ResourceManager.Relations.Inserted, AddressOf OnRelationAdded
			AddHandler m_Application.ProjectManager.Project.ResourceManager.Relations.Removed, AddressOf OnRelationRemoved
		End Sub

#End Region

#Region "Overrides"

		Public Overloads Overrides Sub Dispose()
			' The base is disposed first. The two Clear calls then empty the batch-update lists,
			' which drive event removal and batch completion through the WithEvents handlers,
			' before the application-level handlers are detached.
			MyBase.Dispose()
			ClearMultipleDisplayableObjectDocumentsInBatchUpdate()
			ClearMultipleDisplayableObjectResourceEventHandlers()
			RemoveHandler m_Application.ProjectConversionCompleted, AddressOf OnProjectConversionCompleted
			RemoveHandler m_Application.ProjectChanged, AddressOf OnProjectChanged

			' When no project manager remains, the resource-manager handlers are not detached
			' here, because there is no manager to reach.
			If m_Application.ProjectManager IsNot Nothing Then
				RemoveHandler m_Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
				RemoveHandler m_Application.ProjectManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
				RemoveHandler m_Application.ProjectManager.Project.ResourceManager.Relations.Inserted, AddressOf OnRelationAdded
				RemoveHandler m_Application.ProjectManager.Project.ResourceManager.Relations.Removed, AddressOf OnRelationRemoved
			End If

		End Sub

#End Region

#Region "Multiple selection menu"

		''' <summary>
		''' Only removable objects, groups and property-container objects may join a
		''' multi-selection; CreateMultipleSelectionObject discards the whole selection if any other
		''' kind is included.
		''' </summary>
		Protected Overridable Function IsMultiSelectable(ByVal obj As IDisplayableObject) As Boolean
			Return TypeOf (obj) Is IRemovableObject OrElse TypeOf (obj) Is DisplayableObjectGroup OrElse TypeOf (obj) Is PropertyContainerDisplayableObject
		End Function

		''' <summary>
		''' Builds the full action set offered to a multi-selection. Actions with a predicate are
		''' re-evaluated against the MultipleDisplayableObject each time. Delete, Format and the
		''' binding actions can also be removed outright by
		''' FilterOutUnapplicableMultipleSelectionActions.
		''' </summary>
		Protected Overridable Sub AddMultipleSelectionActions(actions As DisplayableObjectActionCollection)
			actions.Add(New DisplayableObjectAction("Delete", "Delete", GplApplication.GetApplicationImage("Delete"), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnDeleteObjects)))
			actions.Add(New DisplayableObjectAction("Format", "Format...", GplApplication.GetApplicationImage("Format"), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnObjectsChangeFormat)))
			' The predicate casts the selection to MultipleDisplayableObject, so this action
			' assumes it is only attached to objects built by CreateMultipleSelectionObject.
			actions.Add(New DisplayableObjectAction("AddNewLiveVariables", "Create Live Configuration Variables...", CType(ResourceImageManager.GetResourceImage("AddLiveVariable"), Drawing.Image), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnAddNewLiveVariables), Function(action As DisplayableObjectAction, obj As IDisplayableObject)
																																																								Return CanCreateLiveVariableOnMultipleSelection(CType(obj, MultipleDisplayableObject))
																																																							End Function) With {.BeginGroup = True})
			actions.Add(New DisplayableObjectAction(BindToExistingConfigurationVariableGroupActionName, BindToExistingConfigurationVariableGroupActionText, GplApplication.GetApplicationImage("BindToVariableGroup"), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnMultipleBindExistingConfigVariableGroup), Function(action As DisplayableObjectAction, obj As IDisplayableObject)
																																																																									   Return CanBindExistingConfigVariableGroupOnMultipleSelection(CType(obj, MultipleDisplayableObject))
																																																																								   End Function) With {.BeginGroup = True})
			actions.Add(New DisplayableObjectAction(RemoveAllBindingsActionName, RemoveAllBindingsActionText, GplApplication.GetApplicationImage(RemoveAllBindingsActionName), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnMultipleRemoveAllBindings), Function(action As DisplayableObjectAction, obj As IDisplayableObject)
																																																																		   Return CanRemoveAllBindingsOnMultipleSelection(CType(obj, MultipleDisplayableObject))
																																																																	   End Function) With {.BeginGroup = False})
			' Renumber and Swap take the IDisplayableObject as given; their checks decide
			' applicability by count and resource type rather than by filtering.
			actions.Add(New DisplayableObjectAction(RenumberActionName, RenumberActionActionText, GplApplication.GetResourceImage(RenumberActionActionImageName), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnRenumber), Function(action As DisplayableObjectAction, obj As IDisplayableObject)
																																																							 Return CanRenumberOnMultipleSelection(obj)
																																																						 End Function) With {.BeginGroup = True})
			actions.Add(New DisplayableObjectAction(SwapConfigActionName, SwapConfigActionText, GplApplication.GetResourceImage(SwapConfigActionImageName), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnSwapNumbers), Function(action As DisplayableObjectAction, obj As IDisplayableObject)
																																																						  Return CanSwapNumbersOnMultipleSelection(obj)
																																																					  End Function))
		End Sub

		''' <summary>
		''' Allows a swap only when debugging is inactive and exactly two items are selected. Both
		''' must be DisplayableResource with a non-null resource of the same runtime type, and each
		''' must report CanSwapConfiguration.
		''' </summary>
		Private Function CanSwapNumbersOnMultipleSelection(ByVal obj As IDisplayableObject) As Boolean
			If (Application.DebugActive) Then
				Return False
			Else
				If obj.DisplayableObjects.Count = 2 Then
					' firstType holds the current item's resource type, while secondType remembers
					' the first item's type for comparison. For example, two items of the same
					' resource type pass, while an item of a different type makes the second
					' iteration return False.
					Dim firstType As Type = Nothing
					Dim secondType As Type = Nothing
					For Each resourceObject In obj.DisplayableObjects
						Dim displayableResource As DisplayableResource = TryCast(resourceObject, DisplayableResource)
						firstType = If(displayableResource IsNot Nothing AndAlso displayableResource.Resource IsNot Nothing, displayableResource.Resource.GetType(), Nothing)
						If firstType Is Nothing OrElse (secondType IsNot Nothing AndAlso firstType IsNot secondType) Then
							Return False
						Else
							If secondType Is Nothing Then
								secondType = firstType
							End If
						End If

						' Reached only when displayableResource is non-null, because a null
						' resource makes firstType Nothing and returns above.
						If displayableResource.CanSwapConfiguration = False Then
							Return False
						End If

					Next

					Return True

				Else
					Return False
				End If
			End If

		End Function

		''' <summary>
		''' Requires debugging to be inactive and more than one selected item, the first being a
		''' DisplayableResource. Every item must then share the comparison type from
		''' GetRenumberQueryObjectType and pass CanRenumberResourceIndex.
		''' </summary>
		Private Function CanRenumberOnMultipleSelection(ByVal obj As IDisplayableObject) As Boolean
			If (Application.DebugActive) Then
				Return False
			Else
				If obj.DisplayableObjects.Count > 1 Then
					If TypeOf (obj.DisplayableObjects(0)) IsNot DisplayableResource Then
						Return False
					End If

					' With exactly two items whose first resource must be swapped, Renumber is not
					' offered; that pair still satisfies the count rule checked by
					' CanSwapNumbersOnMultipleSelection.
					If (obj.DisplayableObjects.Count = 2) AndAlso DirectCast(DirectCast(obj.DisplayableObjects(0), DisplayableResource).Resource, ResourceUsageInfo).MustBeSwapped Then
						Return False
					End If

					' All items are compared against the first item's type, so one mismatching
					' item rejects the whole selection.
					Dim resourceType As Type = GetRenumberQueryObjectType(obj.DisplayableObjects(0))
					For Each displayableObject In obj.DisplayableObjects
						If GetRenumberQueryObjectType(displayableObject) IsNot resourceType OrElse Not CanRenumberResourceIndex(displayableObject) Then
							Return False
						End If
					Next
					Return True
				Else
					Return False
				End If
			End If
		End Function

		''' <summary>
		''' For resources that must be swapped, the comparison uses the resource's own type.
		''' Otherwise it uses the display object's type, so two ordinary resources match only when
		''' their tree nodes are the same class.
		''' </summary>
		Private Function GetRenumberQueryObjectType(ByVal obj As IDisplayableObject) As Type
			Dim resourceInfo As ResourceUsageInfo = TryCast(obj, DisplayableResource)?.Resource
			If resourceInfo IsNot Nothing AndAlso resourceInfo.MustBeSwapped Then
				Return resourceInfo.GetType
			Else
				Return obj.GetType
			End If
		End Function

		Private Function CanRenumberResourceIndex(ByVal displayableObject As IDisplayableObject) As Boolean
			Dim displayableResource As DisplayableResource = TryCast(displayableObject, DisplayableResource)
			If displayableResource Is Nothing Then
				Return False
			End If

			' A resource qualifies if its node allows renumbering, or if it must be swapped and
			' its resource reports it can be swapped.
			Return displayableResource.CanRenumber OrElse (DirectCast(displayableResource.Resource, ResourceUsageInfo).MustBeSwapped AndAlso DirectCast(displayableResource.Resource, ResourceUsageInfo).CanBeSwapped)
		End Function

		Private Sub OnSwapNumbers(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			RenumberResources(obj, True)
		End Sub

		Private Sub OnRenumber(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			RenumberResources(obj, False)
		End Sub

		''' <summary>
		''' Entry point for both Renumber and Swap. enforceSwapping selects the direct two-resource
		''' swap and the dialog's explicit mode. Aborts when there is no resource manager or the
		''' user declines the offline prompt, and applies the mapping only when offline or when no
		''' affected resource is overridden.
		''' </summary>
		Public Sub RenumberResources(ByVal obj As IDisplayableObject, ByVal enforceSwapping As Boolean)
			Dim resManager As ResourceManager = Application.ProjectManager.Project.ResourceManager
			If resManager Is Nothing OrElse CheckOfflineForRenumbering() = False Then Exit Sub
			Dim resources As List(Of ResourceUsageInfo) = GetResourceInfos(obj)
			' Keeps each resource by the test matching its kind: CanBeSwapped for must-swap
			' resources and CanBeRenumbered for the rest. An empty result ends the command
			' silently.
			resources = resources.Where(Function(res As ResourceUsageInfo) If(res.MustBeSwapped, res.CanBeSwapped, res.CanBeRenumbered)).ToList()

			If resources.Count = 0 Then Exit Sub

			Dim resourceIndexMapping As Dictionary(Of Type, Dictionary(Of Integer, Integer))
			' With exactly two resources and a swap request, the mapping is built without a
			' dialog. For example, indexes 3 and 7 give {3→7, 7→3}, keyed by the first resource's
			' runtime type.
			If resources.Count = 2 AndAlso enforceSwapping Then
				'Special case: two resources are swapped directly.

				resourceIndexMapping = New Dictionary(Of Type, Dictionary(Of Integer, Integer))

				Dim indexMapping As New Dictionary(Of Integer, Integer)
				indexMapping(resources(0).Index) = resources(1).Index
				indexMapping(resources(1).Index) = resources(0).Index
				resourceIndexMapping(resources(0).GetType) = indexMapping
			Else
				Using uiRenumber As New ResourceRenumberForm()
					uiRenumber.MultipleSelect = True
					uiRenumber.ResourceManager = resManager
					uiRenumber.SetResources(resources)
					' Explicit mode is used for swap requests, or when the first resource must be
					' swapped.
					uiRenumber.ExplicitMode = (enforceSwapping OrElse resources(0).MustBeSwapped)
					uiRenumber.Text = If(enforceSwapping, "Swap Resources", "Renumber Resources")
					uiRenumber.ConfigureHelp("2197")
					' The dialog is owned by the first open form. Any result other than OK
					' abandons the command with nothing changed.
					If uiRenumber.ShowDialog(CType(System.Windows.Forms.Application.OpenForms(0), IWin32Window)) <> System.Windows.Forms.DialogResult.OK Then
						Exit Sub
					End If
					' The dialog returns one old-to-new index map per resource type, in the same
					' shape as the direct swap map.
					resourceIndexMapping = uiRenumber.GetIndexMappingByResourceTypes()
				End Using
			End If

			If Application.DevicePlatform.WorkOffline OrElse CheckOverrideForRenumbering(resourceIndexMapping) Then
				ApplyResourcesRenumbering(resManager, resourceIndexMapping)
			End If
		End Sub

		''' <summary>
		''' For each resource type, turns the index map into renumber entries and validates them
		''' before renumbering. Replication of multi-selection property changes stays suspended
		''' throughout, and the Finally block resumes it even when validation or renumbering throws.
		''' </summary>
		Private Sub ApplyResourcesRenumbering(ByVal resourceManager As ResourceManager, ByVal indexMappingByResourceTypes As Dictionary(Of Type, Dictionary(Of Integer, Integer)))
			Try
				Me.SuspendMultipleSelectionReplicatePropertyChange()
				For Each resourceEntry In indexMappingByResourceTypes
					Dim resourceType = resourceEntry.Key
					Dim indexMapping = resourceEntry.Value 'Key: Old Index, Value New Index
					Dim resourcesToRenumber As New ResourceRenumberInfoColllection()
					For Each indexMapEntry In indexMapping
						Dim oldIndex = indexMapEntry.Key
						Dim newIndex = indexMapEntry.Value
						' Identity pairs are skipped. Each moved resource is looked up by its old
						' index and given the new index plus one; for example, a map of 2→5 passes
						' 6 to ResourceRenumberInfo.
						If oldIndex <> newIndex Then
							Dim resInfo = resourceManager.GetResourceInfo(resourceType, oldIndex, True)
							'Make sure we are setting the wanted index.
							resourcesToRenumber.Add(New ResourceRenumberInfo(resInfo, newIndex + 1))
						End If
					Next

					' Process free configuration slots for the non-swapped resources
					Dim asymmetricValues = GetIndexMappingAsymmetricValues(indexMapping)
					If asymmetricValues.Count > 0 Then
						' Build a ResourceRenumberInfoCollection for the swapped out indexes (free slots)
						Dim mustBeSwapped As Boolean? = resourceManager.UsedResources.Where(
							Function(ri) ri.GetType Is resourceType).
							FirstOrDefault?.MustBeSwapped   ' Nothing if there's no resource used of this type (nogo)
						Dim swappedResources As Boolean = mustBeSwapped.Value

						' Each entry maps a vacated index (Key) to a newly taken one (Value). The
						' resource currently at Value is either moved to Key plus one after a
						' configuration reset, or deleted when its type is not a must-swap type.
						For Each asymKey In asymmetricValues
							Dim resInfo = resourceManager.GetResourceInfo(resourceType, asymKey.Value, True)
							If resInfo IsNot Nothing Then  ' Can be supported but not used? Shouldn't matter, but just in case
								If swappedResources Then
									' Swapped resources can't be left alone: must perform a full reset to ensure consitent 
									' configuration. We are willingly renumbering here, the above validation was already confirmed.
									resInfo.ResetConfiguration()

									' Then renumber it
									resourcesToRenumber.Add(New ResourceRenumberInfo(resInfo, asymKey.Key + 1))
								Else
									' Disable the non-swapped resource. Can't be left enabled without being used: invalid configuration for a lot of resource type
									resInfo.Delete()
								End If
							End If
						Next

					End If

					' Validation runs before RenumberResourceIndexes, so a rejected collection
					' throws and is reported by the Catch below without any indexes being changed.
					resourceManager.ValidateResourcesRenumbering(resourcesToRenumber)
					resourceManager.RenumberResourceIndexes(resourcesToRenumber)
				Next
			Catch ex As Exception
				MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Finally
				Me.ResumeMultipleSelectionReplicatePropertyChange()
			End Try
		End Sub

		''' <summary>
		''' Online, lists overridden resources whose index appears in the map as a source or a
		''' target. A non-empty list shows an error and returns False. At most three names are
		''' collected, followed by "..." once a fourth match is found.
		''' </summary>
		Private Function CheckOverrideForRenumbering(ByVal resourceIndexMapping As Dictionary(Of Type, Dictionary(Of Integer, Integer))) As Boolean
			If Application.DevicePlatform.WorkOffline Then Return True
			Dim overridesCheck As New List(Of String)
			Dim allOverrides As List(Of ResourceUsageInfo) = Application.DevicePlatform.GetOverriddenResources(Application.ProjectManager.Project.ResourceManager)
			For Each overrideInfo In allOverrides
				' Only overrides of a type present in the map matter; resources of other types are
				' not renumbered by this command.
				If resourceIndexMapping.ContainsKey(overrideInfo.GetType) Then
					Dim indexMapping = resourceIndexMapping(overrideInfo.GetType)
					Dim index = overrideInfo.Index
					If indexMapping.ContainsKey(index) OrElse indexMapping.Values.Contains(index) Then
						If overridesCheck.Count >= 3 Then
							overridesCheck.Add("...")
							Exit For
						Else
							overridesCheck.Add(overrideInfo.GetDefaultNameToDisplay)
						End If
					End If
				End If
			Next
			If overridesCheck.Count > 0 Then
				Dim [overrides] As String = String.Join(",", overridesCheck.ToArray)
				MessageBox.Show($"Renumbering operation can't continue while working online since the following resources are overridden:{Environment.NewLine}{[overrides]}{Environment.NewLine}{Environment.NewLine}Renumbering operation aborted.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Returns True when renumbering may continue. The saved setting can skip the prompt: Yes
		''' switches offline and No continues online. With no saved answer the user is asked, and
		''' Cancel or Ignore returns False without saving anything.
		''' </summary>
		Private Function CheckOfflineForRenumbering() As Boolean
			If Application.DevicePlatform.WorkOffline Then Return True

			Select Case My.Settings.RenumberWorkingOfflineOptions

				Case RenumberOptions.Yes
					Application.SetWorkOffline(True, True)
					Return True

				Case RenumberOptions.No
					Return True
			End Select

			Dim message As String = "Renumbering while working online could unexpectedly affect what is currently running in the controller as well as other devices or tools that are reading/writing from objects being renumbered." & vbCr & vbCr &
					"It is highly recommended to perform this operation while working offline." & vbCr & vbCr &
					"When switching back online, make sure to fully synchronize the project." & vbCr & vbCr & "Switch to work offline?"
			Dim dontAskAgainChecked As Boolean = False
			Dim checkBoxText As String = "Use this answer in future, without prompting me again."
			' dontAskAgainChecked is read after the call, so the dialog reports the check-box
			' state back through this variable.
			Dim result As DialogResult = MessageBoxYesNoCustom.Show(message, ApplicationInformation.ApplicationName, MessageBoxIcon.Exclamation, DialogResult.Ignore, "Cancel", checkBoxText, dontAskAgainChecked)

			Select Case result
				Case DialogResult.Yes
					Application.SetWorkOffline(True, True)
				' No leaves the device online and falls through to continue.
				Case DialogResult.No
				Case DialogResult.Cancel, DialogResult.Ignore
					Return False
			End Select

			' Only Yes or No reach this point, so the saved setting is always one of those two
			' answers.
			If dontAskAgainChecked = True Then
				My.Settings.RenumberWorkingOfflineOptions = If(result = DialogResult.Yes, RenumberOptions.Yes, RenumberOptions.No)
			End If

			Return True
		End Function

		''' <summary>
		''' Compares keys with values. Example: {3→5, 5→7} gives removed [3] (3 is not a target) and
		''' added [7] (7 is not a source), so the result is {3→7}. A pure swap such as {2→4, 4→2}
		''' gives an empty result.
		''' </summary>
		Private Function GetIndexMappingAsymmetricValues(ByVal indexMapping As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
			Dim AsymmetricMap = New Dictionary(Of Integer, Integer)

			Dim removedIndexes = New List(Of Integer)
			Dim addedIndexes = New List(Of Integer)
			For Each Kvp As KeyValuePair(Of Integer, Integer) In indexMapping
				Dim oldKey = Kvp.Key
				Dim newKey = Kvp.Value
				If indexMapping.Values.Contains(oldKey) = False Then
					' The index "oldKey" is free after swap
					removedIndexes.Add(oldKey)
				End If
				If indexMapping.Keys.Contains(newKey) = False Then
					' The index "newKey" is now used after swap
					addedIndexes.Add(newKey)
				End If
			Next
			' Vacated and newly taken indexes are paired by position in enumeration order, so the
			' result depends on the dictionary's iteration order.
			For i As Integer = 0 To addedIndexes.Count - 1
				AsymmetricMap(removedIndexes(i)) = addedIndexes(i)
			Next
			Return AsymmetricMap
		End Function

		''' <summary>
		''' Called once per selected object, so an action survives only if every object keeps it.
		''' Delete needs every object to be a removable that supports removal, Format needs every
		''' object to be a resource that supports format changes, and the two binding actions need
		''' every object to be a property container with bindable properties.
		''' </summary>
		Protected Overridable Sub FilterOutUnapplicableMultipleSelectionActions(ByVal obj As IDisplayableObject, ByVal actions As DisplayableObjectActionCollection)
			If Not TypeOf (obj) Is IRemovableObject OrElse Not DirectCast(obj, IRemovableObject).SupportsRemove Then
				actions.Remove("Delete")
			End If
			If Not TypeOf (obj) Is DisplayableResource OrElse Not DirectCast(obj, DisplayableResource).SupportsChangeFormat Then
				actions.Remove("Format")
			End If
			If Not TypeOf obj Is PropertyContainerDisplayableObject OrElse DirectCast(obj, PropertyContainerDisplayableObject).Container Is Nothing OrElse
							Not BindableVariableGroupCreationHelper.HasBindableProperties(DirectCast(obj, PropertyContainerDisplayableObject).Container, DirectCast(obj, PropertyContainerDisplayableObject).Container.Properties.ToList(), True) Then

				actions.Remove(BindToExistingConfigurationVariableGroupActionName)
				actions.Remove(RemoveAllBindingsActionName)
			End If
		End Sub

		''' <summary>
		''' Needs more than one object and a MultiplePropertyContainerDisplayableObjects. Every item
		''' must be a DisplayableResource or an object that IsBindableObject accepts, and a single
		''' failure makes the result False.
		''' </summary>
		Protected Overridable Function CanBindExistingConfigVariableGroupOnMultipleSelection(ByVal obj As MultipleDisplayableObject) As Boolean
			If obj.DisplayableObjects.Count > 1 AndAlso TypeOf obj Is MultiplePropertyContainerDisplayableObjects Then
				Dim areBindable As Boolean = True
				For Each ro In obj.DisplayableObjects
					If Not (TypeOf ro Is DisplayableResource) AndAlso Not IsBindableObject(ro) Then
						areBindable = False
					End If
				Next
				Return areBindable
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Scans in order. A property container that supports removing all bindings returns True,
		''' while one that does not is skipped. A non-container reached before any supporting
		''' container returns False, and a selection with no supporting container also returns
		''' False.
		''' </summary>
		Protected Overridable Function CanRemoveAllBindingsOnMultipleSelection(ByVal obj As MultipleDisplayableObject) As Boolean
			If obj.DisplayableObjects.Count > 1 Then
				For Each dObj As DisplayableObject In obj.DisplayableObjects
					If TypeOf dObj Is PropertyContainerDisplayableObject Then
						If DirectCast(dObj, PropertyContainerDisplayableObject).SupportsRemoveAllBindings = False Then
							Continue For
						End If
						Return True
					End If
					Return False
				Next
			End If
			Return False
		End Function

		''' <summary>
		''' Every object must support live-variable creation, and at least two must be selected; an
		''' empty or single selection returns False.
		''' </summary>
		Protected Overridable Function CanCreateLiveVariableOnMultipleSelection(ByVal obj As MultipleDisplayableObject) As Boolean
			For Each dObj As DisplayableObject In obj.DisplayableObjects
				If Not SupportsToCreateLiveVariable(dObj) Then
					Return False
				End If
			Next

			Return obj.DisplayableObjects.Count > 1
		End Function

		''' <summary>
		''' Collects the selection into one multi-object and narrows the shared action set. Any
		''' object that cannot be multi-selected empties the collection and stops the loop, and the
		''' result then receives no actions at all.
		''' </summary>
		Public Overloads Overrides Function CreateMultipleSelectionObject(ByVal selectedObjects As List(Of IDisplayableObject)) As MultipleDisplayableObject
			Dim result As New MultiplePropertyContainerDisplayableObjects(Me)
			Dim commonActions As New DisplayableObjectActionCollection()
			AddMultipleSelectionActions(commonActions)
			For Each obj In selectedObjects
				If IsMultiSelectable(obj) Then
					result.DisplayableObjects.Add(obj)
				Else
					result.DisplayableObjects.Clear()
					Exit For
				End If
				FilterOutUnapplicableMultipleSelectionActions(obj, commonActions)
			Next
			' Actions are attached only when at least one object remains, so an empty selection
			' yields an object with no menu.
			If result.DisplayableObjects.Count > 0 Then
				For Each action In commonActions
					result.Actions.Add(action)
				Next
			End If
			Return result
		End Function

		Protected MustOverride Function SupportsToCreateLiveVariable(ByVal obj As DisplayableObject) As Boolean
		Protected MustOverride Sub OnAddNewLiveVariable(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)

		''' <summary>
		''' Confirms the count of removable objects first. It then prompts separately about
		''' resources used by blocks and about variables with outgoing bindings; each prompt can
		''' drop those items from the list or cancel everything. The remaining objects are removed
		''' inside one batch update.
		''' </summary>
		Private Sub OnDeleteObjects(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			Dim objectsToDelete As List(Of IRemovableObject) = obj.DisplayableObjects.OfType(Of IRemovableObject)().ToList()
			Dim result As DialogResult = MessageBox.Show($"Are you sure you want to delete {objectsToDelete.Count} objects?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
			If result = DialogResult.Yes Then
				Dim cancelOperation As Boolean = False
				Dim keepUsedResources As Boolean = False
				Dim keepVariableGroupBindings As Boolean = False

				' The used-resource check only counts users of type Block.
				If objectsToDelete.OfType(Of DisplayableResource)().Any(Function(resource As DisplayableResource) DirectCast(resource.Resource, ResourceUsageInfo).GetUsers(Of Block)(True).Count > 0) Then
					' While debugging, used resources cannot be deleted. If some selected
					' resources are unused, the user is asked whether to continue; if all are
					' used, the delete is cancelled.
					If Application.DebugActive Then
						Dim usedResourceMessage = "Can't delete resources that are used in the project while debugging is active."

						If objectsToDelete.OfType(Of DisplayableResource)().Any(Function(resource As DisplayableResource) DirectCast(resource.Resource, ResourceUsageInfo).GetUsers(Of Block)(True).Count = 0) Then
							result = MessageBox.Show($"{usedResourceMessage}{Environment.NewLine}{Environment.NewLine}Do you still want to delete unused resources?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
							If result <> DialogResult.Yes Then
								cancelOperation = True
							End If
						Else
							MessageBox.Show(usedResourceMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							cancelOperation = True
						End If
					Else
						Dim resourceMessage = $"Some resources in the selection are used in the project.{Environment.NewLine}Deleting the resources will also delete the blocks that are using it. Choose:{Environment.NewLine}{Environment.NewLine}<Yes>: to delete all selected resources{Environment.NewLine}<No>: to prevent used resources deletion{Environment.NewLine}<Cancel>: to abort the entire operation"
						result = MessageBox.Show(resourceMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

						' No keeps used resources by pruning them below, Cancel stops the whole
						' operation, and Yes leaves the list intact.
						If result = DialogResult.No Then
							keepUsedResources = True
						ElseIf result = DialogResult.Cancel Then
							cancelOperation = True
						End If
					End If

					If keepUsedResources Then
						objectsToDelete.RemoveAll(Function(objectToDelete As IRemovableObject) TypeOf objectToDelete Is DisplayableResource AndAlso
																										DirectCast(DirectCast(objectToDelete, DisplayableResource).Resource, ResourceUsageInfo).GetUsers(Of Block)(True).Count > 0)
					End If
				End If

				If Not cancelOperation Then
					' Variable containers count as bound when they are a group with outgoing
					' bindings among its children, or a single variable that IsBound.
					If objectsToDelete.OfType(Of DisplayableVariableTreeContainer)().Any(Function(varTreeContainer As DisplayableVariableTreeContainer) (TypeOf varTreeContainer.TreeNodeContainer Is VariableGroup AndAlso
																																	   VariableGroupBindingHelper.HasOutgoingBindingsChild(DirectCast(varTreeContainer.TreeNodeContainer, VariableGroup), True)) OrElse
																																	   (TypeOf varTreeContainer.TreeNodeContainer Is Braretix.Gpl.Model.Configuration.Variables.Variable AndAlso DirectCast(varTreeContainer.TreeNodeContainer, Braretix.Gpl.Model.Configuration.Variables.Variable).IsBound)) Then
						Dim variableMessage = $"Some variables in the selection contains outgoing bindings.{Environment.NewLine}Deleting these variables will also remove the bindings between these variables and the resources properties using it.{Environment.NewLine}{Environment.NewLine}Choose <Yes> to delete them, <No> to not delete them or <Cancel> to abort the entire delete operation."
						result = MessageBox.Show(variableMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

						If result = DialogResult.No Then
							keepVariableGroupBindings = True
						ElseIf result = DialogResult.Cancel Then
							cancelOperation = True
						End If

						' No removes both kinds of bound variable containers from the list and
						' leaves other objects to be deleted.
						If keepVariableGroupBindings Then
							objectsToDelete.RemoveAll(Function(objectToDelete As IRemovableObject) TypeOf objectToDelete Is DisplayableVariableTreeContainer AndAlso
																												  TypeOf DirectCast(objectToDelete, DisplayableVariableTreeContainer).TreeNodeContainer Is VariableGroup AndAlso
																												  VariableGroupBindingHelper.HasOutgoingBindingsChild(DirectCast(DirectCast(objectToDelete, DisplayableVariableTreeContainer).TreeNodeContainer, VariableGroup), True))
							objectsToDelete.RemoveAll(Function(objectToDelete As IRemovableObject) TypeOf objectToDelete Is DisplayableVariableTreeContainer AndAlso
																														  TypeOf DirectCast(objectToDelete, DisplayableVariableTreeContainer).TreeNodeContainer Is Braretix.Gpl.Model.Configuration.Variables.Variable AndAlso
																														  DirectCast(DirectCast(objectToDelete, DisplayableVariableTreeContainer).TreeNodeContainer, Braretix.Gpl.Model.Configuration.Variables.Variable).IsBound)
						End If

					End If
				End If

				If Not cancelOperation Then
					Try
						' The Finally block always pairs the batch-update start with its finish,
						' even when a Remove call throws. The multi-object is reselected after the
						' removals.
						OnBatchUpdateStarted(EventArgs.Empty)
						For Each displayableObject As IRemovableObject In objectsToDelete
							displayableObject.Remove(False)
						Next
						Me.RequestSelection(obj)
					Finally
						OnBatchUpdateFinished(EventArgs.Empty)
					End Try
				End If
			End If
		End Sub

		''' <summary>
		''' Opens the format editor with no starting format. On OK, the chosen format, or Nothing if
		''' none was chosen, is applied to every selected resource, and each resource receives its
		''' own Clone of the format.
		''' </summary>
		Private Sub OnObjectsChangeFormat(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			Using formatCreator As New Formats.FormatCreator
				formatCreator.Text = "Format Editor"
				formatCreator.Application = Application
				formatCreator.Format = Nothing
				formatCreator.ShowDialog()
				If formatCreator.DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub

				Dim multiObject As MultipleDisplayableObject = TryCast(obj, MultipleDisplayableObject)
				' The Null-conditional calls skip suspension when obj is not a
				' MultipleDisplayableObject; suspension and resumption always come as a pair.
				multiObject?.SuspendReplicatePropertyChange()

				If formatCreator.Format IsNot Nothing Then
					formatCreator.RecentFormatHelper.AddToRecentFormats(formatCreator.Format)
				End If

				For Each displayableResource As DisplayableResource In obj.DisplayableObjects.OfType(Of DisplayableResource)()
					Try
						DirectCast(displayableResource.Resource, ResourceUsageInfo).ResourceFormat = formatCreator.Format?.Clone()
					Catch ex As Exception

					End Try
				Next
				multiObject?.ResumeReplicatePropertyChange()
			End Using
		End Sub

#End Region

#Region "Public interface"

		''' <summary>
		''' Replaces the current selection with the tree nodes of the given resources. Resources
		''' that have no node in the tree are skipped without error.
		''' </summary>
		Public Overloads Sub SetInitialSelection(ByVal ParamArray selectedResources() As AdvancedConfigurableResource)
			SelectedObjects.Clear()
			For Each resource As AdvancedConfigurableResource In selectedResources
				Dim displayableObject As IDisplayableObject = GetDisplayableObjectForResource(resource, Me.DisplayableObjects)
				If displayableObject IsNot Nothing Then
					SelectedObjects.Add(displayableObject)
				End If
			Next
		End Sub

		''' <summary>
		''' Selects the group node whose resource type, after the platform resolves its surrogate,
		''' is exactly resourceGroupType. The selection stays empty when no group matches.
		''' </summary>
		Public Overloads Sub SetInitialSelection(ByVal resourceGroupType As Type)
			SelectedObjects.Clear()
			Dim group = DirectCast(Me.FindObject(Function(obj As IDisplayableObject) TypeOf obj Is DisplayableResourceGroup AndAlso Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, DirectCast(obj, DisplayableResourceGroup).ResourceType) Is resourceGroupType), DisplayableResourceGroup)
			If group IsNot Nothing Then
				SelectedObjects.Add(group)
			End If
		End Sub

		Protected Function GetDisplayableObjectForResource(ByVal res As AdvancedConfigurableResource, ByVal currentObjectCollection As PowerList(Of IDisplayableObject)) As DisplayableObject
			Return GetDisplayableObjectForResource(res, currentObjectCollection, Nothing)
		End Function

		''' <summary>
		''' Depth-first, pre-order search for the first IDisplayableResource showing res. An
		''' excluded match is skipped together with its subtree, because Continue For bypasses the
		''' recursive call; a non-excluded match returns without searching its children.
		''' </summary>
		Protected Function GetDisplayableObjectForResource(ByVal res As AdvancedConfigurableResource, ByVal currentObjectCollection As PowerList(Of IDisplayableObject), ByVal excludedObjects As List(Of DisplayableObject)) As DisplayableObject
			For Each obj In currentObjectCollection
				If TypeOf obj Is IDisplayableResource AndAlso DirectCast(obj, IDisplayableResource).Resource Is res Then
					If excludedObjects IsNot Nothing Then
						If excludedObjects.Contains(DirectCast(obj, DisplayableObject)) Then
							Continue For
						End If
						Return DirectCast(obj, DisplayableObject)
					Else
						Return DirectCast(obj, DisplayableObject)
					End If
				End If
				Dim result As DisplayableObject = GetDisplayableObjectForResource(res, obj.DisplayableObjects, excludedObjects)
				If result IsNot Nothing Then Return DirectCast(result, DisplayableObject)
			Next
			Return Nothing
		End Function

		Protected Function GetObjectForResource(ByVal res As AdvancedConfigurableResource, ByVal currentObjectCollection As PowerList(Of IDisplayableObject)) As DisplayableResource
			Return GetObjectForResource(res, currentObjectCollection, Nothing)
		End Function

		''' <summary>
		''' Same search as GetDisplayableObjectForResource, but matches only DisplayableResource
		''' nodes. Callers loop on it with a growing exclusion list to visit every node for one
		''' resource.
		''' </summary>
		Protected Function GetObjectForResource(ByVal res As AdvancedConfigurableResource, ByVal currentObjectCollection As PowerList(Of IDisplayableObject), ByVal excludedObjects As List(Of DisplayableResource)) As DisplayableResource
			For Each obj In currentObjectCollection
				If TypeOf obj Is DisplayableResource AndAlso DirectCast(obj, DisplayableResource).Resource Is res Then
					If excludedObjects IsNot Nothing Then
						If excludedObjects.Contains(DirectCast(obj, DisplayableResource)) Then
							Continue For
						End If
						Return DirectCast(obj, DisplayableResource)
					Else
						Return DirectCast(obj, DisplayableResource)
					End If
				End If
				Dim result As DisplayableResource = GetObjectForResource(res, obj.DisplayableObjects, excludedObjects)
				If result IsNot Nothing Then Return result
			Next
			Return Nothing
		End Function

#End Region

#Region "Application events"

		''' <summary>
		''' A completed project conversion triggers a full tree refresh, because nodes built before
		''' the conversion may no longer match the project.
		''' </summary>
		Private Sub OnProjectConversionCompleted(ByVal sender As Object, ByVal e As EventArgs)
			OnRefreshTreeRequested(EventArgs.Empty)
		End Sub

		''' <summary>
		''' Moves the four resource-manager subscriptions from the old project to the new one, so
		''' this manager reacts only to the current project's changes.
		''' </summary>
		Private Sub OnProjectChanged(ByVal sender As Object, ByVal e As ProjectChangedEventArgs)
			If e.OldProject IsNot Nothing Then
				RemoveHandler e.OldProject.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
				RemoveHandler e.OldProject.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
				RemoveHandler e.OldProject.Project.ResourceManager.Relations.Inserted, AddressOf OnRelationAdded
				RemoveHandler e.OldProject.Project.ResourceManager.Relations.Removed, AddressOf OnRelationRemoved
			End If
			If m_Application.ProjectManager IsNot Nothing Then
				AddHandler m_Application.ProjectManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
				AddHandler m_Application.ProjectManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
				AddHandler m_Application.ProjectManager.Project.ResourceManager.Relations.Inserted, AddressOf OnRelationAdded
				AddHandler m_Application.ProjectManager.Project.ResourceManager.Relations.Removed, AddressOf OnRelationRemoved
			End If
		End Sub

		''' <summary>
		''' Variable containers get no binding actions. Resources always get them, and other nodes
		''' get them only when a refresh-trigger property is bindable. The base handler runs after
		''' the actions are in place.
		''' </summary>
		Protected Overrides Sub OnObjectAdded(ByVal e As DisplayableObjectEventArgs)
			If Not TypeOf e.Object Is DisplayableVariableTreeContainer Then
				If TypeOf e.Object Is DisplayableResource Then
					SetupVariableGroupBindableObject(DirectCast(e.Object, DisplayableResource))
				ElseIf IsBindableObject(e.Object) Then
					SetupVariableGroupBindableObject(DirectCast(e.Object, PropertyContainerDisplayableObject))
				End If
			End If

			MyBase.OnObjectAdded(e)
		End Sub

		Private Function IsBindableObject(ByVal value As Object) As Boolean
			If TypeOf value Is PropertyContainerDisplayableObject Then
				Return HasBindableProperty(CType(value, PropertyContainerDisplayableObject).RefreshTriggerProperties)
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Recursive search over the property tree that returns True at the first bindable property
		''' at any depth.
		''' </summary>
		Private Function HasBindableProperty(ByVal value As IEnumerable(Of ObjectProperty)) As Boolean
			For Each p As ObjectProperty In value
				If BindableVariableGroupCreationHelper.IsPropertyBindable(p) Then
					Return True
				ElseIf p.HasChildren AndAlso HasBindableProperty(p.Properties) Then
					Return True
				End If
			Next
			Return False
		End Function

		Protected Overridable Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
			'Nothing to do
		End Sub

		''' <summary>
		''' Acts only once the resource has left the project. Each node showing it is either
		''' detached from its parent or excluded, and the search repeats until no node remains,
		''' which ends the loop because every pass shrinks the candidates.
		''' </summary>
		Protected Overridable Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
			If TypeOf e.Resource Is AdvancedConfigurableResource AndAlso Not e.Resource.IsInsideProject Then
				'The resource does not exists anymore
				Dim displayableObject As DisplayableResource = GetObjectForResource(CType(e.Resource, AdvancedConfigurableResource), Me.DisplayableObjects)
				Dim excludedObjects As New List(Of DisplayableResource)()
				While displayableObject IsNot Nothing
					If ShouldRemoveDisplayableResourceOnResourceRemoval(displayableObject) Then
						DirectCast(displayableObject, DisplayableResource).Parent.DisplayableObjects.Remove(displayableObject)
					Else
						excludedObjects.Add(displayableObject)
					End If
					displayableObject = GetObjectForResource(CType(e.Resource, AdvancedConfigurableResource), Me.DisplayableObjects, excludedObjects)
				End While
			End If
		End Sub

		''' <summary>
		''' Nodes without a parent are kept, because they cannot be detached from a parent
		''' collection.
		''' </summary>
		Protected Overridable Function ShouldRemoveDisplayableResourceOnResourceRemoval(ByVal resourceObject As DisplayableResource) As Boolean
			Return resourceObject.Parent IsNot Nothing
		End Function

		''' <summary>
		''' For every node showing the relation's source that accepts sub-objects, adds a child node
		''' for the target. Visited nodes are excluded so each source node is handled once, even
		''' though nodes are never removed here.
		''' </summary>
		Private Sub OnRelationAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ResourceRelationship))
			If Not CanAddResourceToDisplayableObjects(e.Element) Then
				Return
			End If

			Dim excludedObjects As New List(Of DisplayableResource)()
			Dim displayableObject As DisplayableResource = GetObjectForResource(CType(e.Element.FromResource, AdvancedConfigurableResource), Me.DisplayableObjects)
			While displayableObject IsNot Nothing
				If displayableObject.SupportsSubObjects Then
					Dim displayableResource As DisplayableResource = CreateDisplayableResource(displayableObject, CType(e.Element.ToResource, AdvancedConfigurableResource))
					displayableObject.DisplayableObjects.Add(displayableResource)
				End If
				excludedObjects.Add(displayableObject)
				displayableObject = GetObjectForResource(CType(e.Element.FromResource, AdvancedConfigurableResource), Me.DisplayableObjects, excludedObjects)
			End While
		End Sub

		''' <summary>
		''' Mirrors OnRelationAdded. Under each node showing the source, removes the first node
		''' found anywhere in its subtree that shows the target.
		''' </summary>
		Protected Overridable Sub OnRelationRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ResourceRelationship))
			Dim excludedObjects As New List(Of DisplayableResource)()
			Dim displayableObject As DisplayableResource = GetObjectForResource(CType(e.Element.FromResource, AdvancedConfigurableResource), Me.DisplayableObjects)
			While displayableObject IsNot Nothing
				If displayableObject.SupportsSubObjects AndAlso TypeOf e.Element.ToResource Is AdvancedConfigurableResource Then
					Dim subObject As DisplayableResource = GetObjectForResource(CType(e.Element.ToResource, AdvancedConfigurableResource), displayableObject.DisplayableObjects)
					If subObject IsNot Nothing Then
						displayableObject.DisplayableObjects.Remove(subObject)
					End If
				End If
				excludedObjects.Add(displayableObject)
				displayableObject = GetObjectForResource(CType(e.Element.FromResource, AdvancedConfigurableResource), Me.DisplayableObjects, excludedObjects)
			End While
		End Sub

#End Region

#Region "Sub objects"

		''' <summary>
		''' A relation is shown only when it has a type other than None and both ends are
		''' AdvancedConfigurableResource.
		''' </summary>
		Friend Overridable Function CanAddResourceToDisplayableObjects(ByVal relation As ResourceRelationship) As Boolean
			If relation.Type = ResourceRelationshipType.None Then Return False
			If Not TypeOf (relation.FromResource) Is AdvancedConfigurableResource OrElse Not TypeOf (relation.ToResource) Is AdvancedConfigurableResource Then Return False
			Return True
		End Function

		''' <summary>
		''' Override point for the node type created for related resources in OnRelationAdded.
		''' </summary>
		Protected Overridable Function CreateDisplayableResource(ByVal parent As IDisplayableObject, ByVal resource As AdvancedConfigurableResource) As DisplayableResource
			Return New DisplayableResource(parent, resource)
		End Function

#End Region

#Region "Variable Group Binding"

		''' <summary>
		''' Idempotent: each of the three binding actions is added only when no action with that key
		''' exists yet. The Remove All Bindings predicate reads the captured node's
		''' SupportsRemoveAllBindings each time it is evaluated.
		''' </summary>
		Private Sub SetupVariableGroupBindableObject(ByVal displayableObject As PropertyContainerDisplayableObject)
			If displayableObject.Actions.GetActionByKey(BindToNewConfigurationVariableGroupActionName) Is Nothing Then
				displayableObject.Actions.Add(New DisplayableObjectAction(BindToNewConfigurationVariableGroupActionName, BindToNewConfigurationVariableGroupActionText, GplApplication.GetApplicationImage("AddVariableGroup"), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnBindNewConfigVariableGroup)) With {.BeginGroup = True})
			End If

			If displayableObject.Actions.GetActionByKey(BindToExistingConfigurationVariableGroupActionName) Is Nothing Then
				displayableObject.Actions.Add(New DisplayableObjectAction(BindToExistingConfigurationVariableGroupActionName, BindToExistingConfigurationVariableGroupActionText, GplApplication.GetApplicationImage("BindToVariableGroup"), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnBindExistingConfigVariableGroup)) With {.BeginGroup = False})
			End If

			If displayableObject.Actions.GetActionByKey(RemoveAllBindingsActionName) Is Nothing Then
				displayableObject.Actions.Add(New DisplayableObjectAction(RemoveAllBindingsActionName, RemoveAllBindingsActionText, GplApplication.GetApplicationImage(RemoveAllBindingsActionName), New Action(Of DisplayableObjectAction, IDisplayableObject)(AddressOf OnRemoveAllBindings), Function(action As DisplayableObjectAction, obj As IDisplayableObject) displayableObject.SupportsRemoveAllBindings) With {.BeginGroup = True})
			End If
		End Sub

		''' <summary>
		''' Needs a container with bindable properties. Existing incoming bindings trigger a prompt:
		''' Yes forces replacement, No binds only unbound properties, and Cancel stops. A new
		''' variable group is then created and bound bidirectionally.
		''' </summary>
		Private Sub OnBindNewConfigVariableGroup(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			If obj IsNot Nothing AndAlso TypeOf obj Is PropertyContainerDisplayableObject Then
				Dim propertyObject As PropertyContainerDisplayableObject = DirectCast(obj, PropertyContainerDisplayableObject)
				If propertyObject.Container Is Nothing OrElse Not BindableVariableGroupCreationHelper.HasBindableProperties(propertyObject.Container, propertyObject.Container.Properties.ToList, True) Then
					Return
				End If

				Dim creationOptions As New BindingCreationOptions With {.UpdateMode = BindingUpdateMode.UpdateModeValueChange, .UpdateDirection = BindingUpdateDirection.BidrectionalBinding, .ForceBinding = True}

				'Check The panel if properties are already bound
				If ObjectPropertyBindingHelper.GetContainerIncommingBindings(propertyObject.Container, True, False).Count > 0 Then
					'If Yes: Ask if we create new bindings on unbind properties - Cancel, Yes - force binding, No - no force binding
					Select Case MessageBox.Show($"The resource '{propertyObject.Container.Name}' already has bound properties. Do you want to replace these bindings?{Environment.NewLine}{Environment.NewLine}Choose <Yes> to replace the existing bindings,{Environment.NewLine}<No> to create bindings only on unbind properties or{Environment.NewLine}<Cancel> to cancel the operation.", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
						Case DialogResult.Cancel
							Return
						Case DialogResult.Yes
							creationOptions.ForceBinding = True
						Case DialogResult.No
							creationOptions.ForceBinding = False
					End Select
				End If


				Dim varGroup As VariableGroup = CreateNewConfigVariableGroup(propertyObject)
				If varGroup IsNot Nothing Then
					CreateVariableGroupBindings(propertyObject, varGroup, creationOptions, True)
				End If
			End If
		End Sub

		''' <summary>
		''' Same flow as OnBindNewConfigVariableGroup, but the group is picked from existing ones
		''' and bindings run one way, from component to plug-in.
		''' </summary>
		Private Sub OnBindExistingConfigVariableGroup(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			If obj IsNot Nothing AndAlso TypeOf obj Is PropertyContainerDisplayableObject Then
				Dim propertyObject As PropertyContainerDisplayableObject = DirectCast(obj, PropertyContainerDisplayableObject)
				If propertyObject.Container Is Nothing OrElse Not BindableVariableGroupCreationHelper.HasBindableProperties(propertyObject.Container, propertyObject.Container.Properties.ToList, True) Then
					Return
				End If

				Dim creationOptions As New BindingCreationOptions With {.UpdateMode = BindingUpdateMode.UpdateModeValueChange, .UpdateDirection = BindingUpdateDirection.UnidirectionalComponentToPlugInBinding, .ForceBinding = True}

				'Check The panel if properties are already bound
				If ObjectPropertyBindingHelper.GetContainerIncommingBindings(propertyObject.Container, True, False).Count > 0 Then
					'If Yes: Ask if we create new bindings on unbind properties - Cancel, Yes - force binding, No - no force binding
					Select Case MessageBox.Show($"The resource '{propertyObject.Container.Name}' already has bound properties. Do you want to replace these bindings?{Environment.NewLine}{Environment.NewLine}Choose <Yes> to replace the existing bindings,{Environment.NewLine}<No> to create bindings only on unbind properties or{Environment.NewLine}<Cancel> to cancel the operation.", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
						Case DialogResult.Cancel
							Return
						Case DialogResult.Yes
							creationOptions.ForceBinding = True
						Case DialogResult.No
							creationOptions.ForceBinding = False
					End Select
				End If


				Dim varGroup As VariableGroup = SelectConfigVariableGroup()
				If varGroup IsNot Nothing Then
					CreateVariableGroupBindings(propertyObject, varGroup, creationOptions, True)
				End If
			End If
		End Sub

		''' <summary>
		''' With no incoming bindings the result starts as No, so nothing is removed and no prompt
		''' appears. Otherwise the user confirms first, and the message adjusts to singular or
		''' plural wording.
		''' </summary>
		Private Sub OnRemoveAllBindings(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			If obj IsNot Nothing AndAlso TypeOf obj Is PropertyContainerDisplayableObject Then

				Dim propObject As PropertyContainerDisplayableObject = DirectCast(obj, PropertyContainerDisplayableObject)
				Dim bindingCount As Integer = ObjectPropertyBindingHelper.GetContainerIncommingBindings(propObject.Container, True, False).Count
				Dim result As DialogResult = If(bindingCount > 0, DialogResult.Yes, DialogResult.No)
				If bindingCount > 0 Then
					result = MessageBox.Show($"The resource '{propObject.Container.Name}' has {bindingCount} binding{If(bindingCount > 1, "s", "")}.{Environment.NewLine}Do you really want to remove {If(bindingCount > 1, "all these bindings", "this binding")}?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
				End If
				If result = DialogResult.Yes Then
					RemoveAllBindings(propObject)
				End If
			End If
		End Sub

		Private Sub OnMultipleBindExistingConfigVariableGroup(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			If obj IsNot Nothing AndAlso TypeOf obj Is MultiplePropertyContainerDisplayableObjects AndAlso Application.ProjectManager.Project IsNot Nothing Then
				MultipleBindExistingConfigVariableGroup(CType(obj, MultiplePropertyContainerDisplayableObjects))
			End If
		End Sub

		Private Sub OnMultipleRemoveAllBindings(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			If obj IsNot Nothing AndAlso TypeOf obj Is MultiplePropertyContainerDisplayableObjects AndAlso Application.ProjectManager.Project IsNot Nothing Then
				MultipleRemoveAllBindings(CType(obj, MultiplePropertyContainerDisplayableObjects))
			End If
		End Sub


		''' <summary>
		''' Delegates to the derived class once per selected object, in selection order.
		''' </summary>
		Private Sub OnAddNewLiveVariables(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
			If obj IsNot Nothing AndAlso TypeOf obj Is MultiplePropertyContainerDisplayableObjects AndAlso Application.ProjectManager.Project IsNot Nothing Then
				For Each o In obj.DisplayableObjects
					OnAddNewLiveVariable(action, o)
				Next
			End If
		End Sub

		''' <summary>
		''' Asks for the group name and parent through a dialog, builds a group from the container's
		''' properties, saves it, then adds it under the chosen parent. Cancelling the dialog
		''' returns Nothing before anything is created.
		''' </summary>
		Private Function CreateNewConfigVariableGroup(ByVal obj As PropertyContainerDisplayableObject) As VariableGroup
			If obj.Container IsNot Nothing AndAlso Application.ProjectManager.Project IsNot Nothing Then
				Dim varGroupName As String
				Dim selectedContainer As ITreeNodeContainer(Of IVariableComponent)
				Using uiVarSelection As New VariableCreatorForm(Application.ProjectManager.Project.VariableManager)
					uiVarSelection.VariableComponentType = GetType(VariableGroup)
					uiVarSelection.VariableGroupName = BindableVariableGroupCreationHelper.GetVariableGroupNameFromContainer(obj.Container)
					If uiVarSelection.ShowDialog <> DialogResult.OK Then Return Nothing
					varGroupName = uiVarSelection.VariableGroupName
					selectedContainer = uiVarSelection.SelectedVariableGroup
				End Using

				Dim varGroup As VariableGroup = BindableVariableGroupCreationHelper.CreateVariableGroupFromContainer(obj.Container, Application.ProjectManager.Project, varGroupName)
				If varGroup IsNot Nothing Then
					DirectCast(varGroup, Component).Save()
					selectedContainer.ChildNodes.Add(varGroup)
				End If
				Return varGroup
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Returns the single chosen group, or Nothing on cancel or empty selection. The predicate
		''' also shows groups that only have binding-enabled children, so they can be browsed, while
		''' the validation callback rejects anything that is not itself a binding-enabled group.
		''' </summary>
		Private Function SelectConfigVariableGroup() As VariableGroup
			Dim result As VariableGroup = Nothing
			Using uiVarSelection As New VariableSelectionForm
				uiVarSelection.Text = "Configuration Variable Group Selector"
				uiVarSelection.VariableManager = Application.ProjectManager.Project.VariableManager
				uiVarSelection.MultipleSelect = False
				uiVarSelection.SelectableTypes.AddRange({GetType(VariableGroup)})
				uiVarSelection.SelectionPredicate = Function(var As IVariableComponent)
														If TypeOf var Is VariableGroup Then
															If DirectCast(var, VariableGroup).BindingEnabled.Value Then
																Return True
															End If
															If BindableVariableGroupCreationHelper.HasVariableGroupBindingEnabledChild(DirectCast(var, VariableGroup), True) Then
																Return True
															End If
														End If
														Return False
													End Function
				uiVarSelection.ValidationCallback = Sub(selectedVariableComponents As List(Of IVariableComponent))
														For Each varComponent In selectedVariableComponents
															If TypeOf varComponent Is VariableGroup Then
																If Not DirectCast(varComponent, VariableGroup).BindingEnabled.Value Then
																	Throw New ArgumentException($"The variable group '{varComponent.Name}' is not binding enabled")
																End If
															Else
																Throw New ArgumentException($"'{varComponent.Name}' is not a variable group")
															End If
														Next
													End Sub
				If uiVarSelection.ShowDialog = DialogResult.OK Then
					If uiVarSelection.SelectedVariableGroups.Count <> 0 Then
						result = uiVarSelection.SelectedVariableGroups(0)
					End If
				End If
			End Using
			Return result
		End Function

		''' <summary>
		''' Layout of the node's display control is suspended while bindings are created and the
		''' selection is refreshed, so the editor is not laid out repeatedly. The project is then
		''' told it has changed.
		''' </summary>
		Private Sub CreateVariableGroupBindings(ByVal obj As PropertyContainerDisplayableObject, ByVal variableGroup As VariableGroup, ByVal creationOptions As BindingCreationOptions, ByVal recursive As Boolean)
			If obj.Container Is Nothing OrElse variableGroup Is Nothing OrElse Application.ProjectManager.Project Is Nothing Then
				Exit Sub
			End If
			If obj.CurrentDisplayControl IsNot Nothing Then
				LayoutLogic.SuspendLayout(obj.CurrentDisplayControl)
			End If
			VariableGroupBindingHelper.CreateBindings(Application.ProjectManager.Project, variableGroup, obj.Container, creationOptions, recursive)
			RefreshSelection()
			If obj.CurrentDisplayControl IsNot Nothing Then
				LayoutLogic.ResumeLayout(obj.CurrentDisplayControl)
			End If
			Application.ProjectManager.Project.NotifyProjectChanged()
		End Sub

		''' <summary>
		''' Same suspend, act, refresh and resume sequence as CreateVariableGroupBindings, disposing
		''' every incoming binding of the container instead.
		''' </summary>
		Private Sub RemoveAllBindings(ByVal obj As PropertyContainerDisplayableObject)
			If obj.Container Is Nothing OrElse Application.ProjectManager.Project Is Nothing Then
				Exit Sub
			End If
			If obj.CurrentDisplayControl IsNot Nothing Then
				LayoutLogic.SuspendLayout(obj.CurrentDisplayControl)
			End If
			ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(obj.Container, True, False)
			RefreshSelection()
			If obj.CurrentDisplayControl IsNot Nothing Then
				LayoutLogic.ResumeLayout(obj.CurrentDisplayControl)
			End If
			Application.ProjectManager.Project.NotifyProjectChanged()
		End Sub

		''' <summary>
		''' Counts incoming bindings across all selected containers so the replace prompt appears
		''' once for the whole selection. The chosen group is then bound to every container one way
		''' and recursively.
		''' </summary>
		Private Sub MultipleBindExistingConfigVariableGroup(ByVal obj As MultiplePropertyContainerDisplayableObjects)
			Dim bindings As New List(Of IBinding)

			For Each dObject As PropertyContainerDisplayableObject In obj.DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)
				If dObject.Container IsNot Nothing Then
					bindings.AddRange(ObjectPropertyBindingHelper.GetContainerIncommingBindings(dObject.Container, True, False))
				End If
			Next

			Dim creationOptions As New BindingCreationOptions With {.UpdateMode = BindingUpdateMode.UpdateModeValueChange, .UpdateDirection = BindingUpdateDirection.UnidirectionalComponentToPlugInBinding, .ForceBinding = True}
			'Check The panel if properties are already bound
			If bindings.Count > 0 Then
				'If Yes: Ask if we create new bindings on unbind properties - Cancel, Yes - force binding, No - no force binding
				Select Case MessageBox.Show($"The selected resources already have bound properties. Do you want to replace these bindings?{Environment.NewLine}{Environment.NewLine}Choose <Yes> to replace the existing bindings,{Environment.NewLine}<No> to create bindings only on unbind properties or{Environment.NewLine}<Cancel> to cancel the operation.", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
					Case DialogResult.Cancel
						Return
					Case DialogResult.Yes
						creationOptions.ForceBinding = True
					Case DialogResult.No
						creationOptions.ForceBinding = False
				End Select
			End If

			Dim varGroup As VariableGroup = SelectConfigVariableGroup()
			If varGroup IsNot Nothing Then
				If obj.GetDisplayControl IsNot Nothing Then
					LayoutLogic.SuspendLayout(obj.GetDisplayControl)
				End If
				For Each dObject As PropertyContainerDisplayableObject In obj.DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)
					If dObject.Container IsNot Nothing Then
						VariableGroupBindingHelper.CreateBindings(Application.ProjectManager.Project, varGroup, dObject.Container, creationOptions, True)
					End If
				Next
				RefreshSelection()
				If obj.GetDisplayControl IsNot Nothing Then
					LayoutLogic.ResumeLayout(obj.GetDisplayControl)
				End If
				Application.ProjectManager.Project.NotifyProjectChanged()
			End If
		End Sub

		''' <summary>
		''' Sums incoming bindings over all containers for one confirmation. A zero total removes
		''' nothing and shows no prompt.
		''' </summary>
		Private Sub MultipleRemoveAllBindings(ByVal obj As MultiplePropertyContainerDisplayableObjects)
			Dim bindings As New List(Of IBinding)
			For Each dObject As PropertyContainerDisplayableObject In obj.DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)
				If dObject.Container IsNot Nothing Then
					bindings.AddRange(ObjectPropertyBindingHelper.GetContainerIncommingBindings(dObject.Container, True, False))
				End If
			Next
			Dim bindingCount As Integer = bindings.Count
			Dim result As DialogResult = If(bindingCount > 0, DialogResult.Yes, DialogResult.No)
			If bindingCount > 0 Then
				result = MessageBox.Show($"The selected resources have a total of {bindingCount} binding{If(bindingCount > 1, "s", "")}.{Environment.NewLine}Do you really want to remove {If(bindingCount > 1, "all these bindings", "this binding")}?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
			End If

			If result = DialogResult.Yes Then
				If obj.GetDisplayControl IsNot Nothing Then
					LayoutLogic.SuspendLayout(obj.GetDisplayControl)
				End If
				For Each dObject As PropertyContainerDisplayableObject In obj.DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)
					If dObject.Container IsNot Nothing Then
						ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(dObject.Container, True, False)
					End If
				Next
				RefreshSelection()
				If obj.GetDisplayControl IsNot Nothing Then
					LayoutLogic.ResumeLayout(obj.GetDisplayControl)
				End If
				Application.ProjectManager.Project.NotifyProjectChanged()
			End If
		End Sub

		''' <summary>
		''' Builds text queries for the bindable editor properties of the first object's container,
		''' then resolves each query against every selected container. The list gains one entry for
		''' each query that resolves on each container, so properties repeat across objects.
		''' </summary>
		Private Function GetMultipleSelectionAllCommonBindableProperties(ByVal obj As MultiplePropertyContainerDisplayableObjects) As List(Of ObjectProperty)
			Dim result As New List(Of ObjectProperty)

			If obj.DisplayableObjects.Count > 0 Then
				' DirectCast requires the first selected object to be a
				' PropertyContainerDisplayableObject.
				Dim pcObject As PropertyContainerDisplayableObject = DirectCast(obj.DisplayableObjects(0), PropertyContainerDisplayableObject)
				If pcObject.Container IsNot Nothing Then
					Dim options As New QueryBuildingOptions With {.RepresentationMode = QueryRepresentation.Text}
					Dim editorProperties As List(Of ObjectProperty) = ObjectBindingHelper.GetPropertiesFromEditorControl(obj.GetDisplayControl, True)
					editorProperties = BindableVariableGroupCreationHelper.GetBindableProperties(editorProperties)
					Dim queries As List(Of String) = ObjectPropertyQueryHelper.BuildPropertyQueries(pcObject.Container, editorProperties, options)

					For Each dObject As PropertyContainerDisplayableObject In obj.DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)()
						If dObject.Container IsNot Nothing Then
							For Each query In queries
								Dim p As ObjectProperty = ObjectPropertyQueryHelper.TryResolvePropertyFromQuery(dObject.Container, query)
								If p IsNot Nothing Then
									result.Add(p)
								End If
							Next
						End If
					Next
				End If
			End If

			Return result
		End Function

		''' <summary>
		''' The base runs first, then listeners are notified, stale documents are released, and the
		''' selected resources are hooked. A resource reporting a users update while the batch runs
		''' can then push its documents into batch mode.
		''' </summary>
		Protected Overrides Sub OnMultipleObjectsBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
			MyBase.OnMultipleObjectsBatchUpdateStarted(sender, e)
			MyBase.NotifyBatchUpdateStarted(EventArgs.Empty)
			ClearMultipleDisplayableObjectDocumentsInBatchUpdate()
			RegisterMultipleDisplayableObjectResourceEventHandlers(TryCast(sender, MultipleDisplayableObject))
		End Sub

		''' <summary>
		''' Reverses the start order: resources are unhooked first so no new documents join, then
		''' every tracked document finishes its batch update, and only then are listeners notified.
		''' </summary>
		Protected Overrides Sub OnMultipleObjectsBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
			MyBase.OnMultipleObjectsBatchUpdateFinished(sender, e)
			UnregisterMultipleDisplayableObjectResourceEvents(TryCast(sender, MultipleDisplayableObject))
			ClearMultipleDisplayableObjectDocumentsInBatchUpdate()
			MyBase.NotifyBatchUpdateFinished(EventArgs.Empty)
		End Sub

#End Region

#Region "Multiple selection handlers"

#Region "Resources event handlers"

		Private Sub ClearMultipleDisplayableObjectResourceEventHandlers()
			m_MultipleDisplayableObjectEventRegisteredResources.Clear()
		End Sub

		Private Sub RegisterMultipleDisplayableObjectResourceEventHandlers(ByVal multipleDisplayableObject As MultipleDisplayableObject)
			If multipleDisplayableObject IsNot Nothing Then
				For Each displayableResource As DisplayableResource In multipleDisplayableObject.DisplayableObjects.OfType(Of DisplayableResource)()
					RegisterMultipleDisplayableObjectResourceEventHandlers(displayableResource.Resource)
				Next
			End If
		End Sub

		''' <summary>
		''' Skips null and already tracked resources, so each resource is hooked at most once.
		''' </summary>
		Private Sub RegisterMultipleDisplayableObjectResourceEventHandlers(ByVal resource As AdvancedConfigurableResource)
			If resource IsNot Nothing AndAlso Not m_MultipleDisplayableObjectEventRegisteredResources.Contains(resource) Then
				m_MultipleDisplayableObjectEventRegisteredResources.Add(resource)
			End If
		End Sub

		Private Sub OnMultipleDisplayableObjectEventRegisteredResourcesInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of AdvancedConfigurableResource)) Handles m_MultipleDisplayableObjectEventRegisteredResources.Inserted
			AddHandler e.Element.ResourceDrivenUsersUpdateStarted, AddressOf OnResourceDrivenUsersUpdateStarted
		End Sub

		Private Sub UnregisterMultipleDisplayableObjectResourceEvents(ByVal multipleDisplayableObject As MultipleDisplayableObject)
			If multipleDisplayableObject IsNot Nothing Then
				For Each displayableResource As DisplayableResource In multipleDisplayableObject.DisplayableObjects.OfType(Of DisplayableResource)()
					UnregisterMultipleDisplayableObjectResourceEvents(displayableResource.Resource)
				Next
			End If
		End Sub

		''' <summary>
		''' Only tracked resources are removed, so the Removed handler never detaches a handler that
		''' was not attached.
		''' </summary>
		Private Sub UnregisterMultipleDisplayableObjectResourceEvents(ByVal resource As AdvancedConfigurableResource)
			If resource IsNot Nothing AndAlso m_MultipleDisplayableObjectEventRegisteredResources.Contains(resource) Then
				m_MultipleDisplayableObjectEventRegisteredResources.Remove(resource)
			End If
		End Sub

		Private Sub OnMultipleDisplayableObjectEventRegisteredResourcesRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of AdvancedConfigurableResource)) Handles m_MultipleDisplayableObjectEventRegisteredResources.Removed
			RemoveHandler e.Element.ResourceDrivenUsersUpdateStarted, AddressOf OnResourceDrivenUsersUpdateStarted
		End Sub

		''' <summary>
		''' Each user that is a Block placed on a document adds that document to the batch set.
		''' Non-block users, and blocks with no document, become Nothing and are ignored by
		''' AddMultipleDisplayableObjectDocumentsInBatchUpdate.
		''' </summary>
		Protected Sub OnResourceDrivenUsersUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
			Dim resource As ConfigurableResource = TryCast(sender, ConfigurableResource)
			If resource IsNot Nothing Then
				For Each resourceRelatedBlock As Block In resource.ResourceUsers.Select(Function(userInfo) TryCast(userInfo.User, Block))
					AddMultipleDisplayableObjectDocumentsInBatchUpdate(TryCast(resourceRelatedBlock, Shape)?.Document)
				Next
			End If
		End Sub

#End Region

#Region "Drawing document batch update"

		Private Sub ClearMultipleDisplayableObjectDocumentsInBatchUpdate()
			m_MultipleDisplayableObjectDocumentsInBatchUpdate.Clear()
		End Sub

		''' <summary>
		''' Duplicates are skipped, so each document begins its batch update only once per batch.
		''' </summary>
		Private Sub AddMultipleDisplayableObjectDocumentsInBatchUpdate(ByVal document As IDrawingDocument)
			If document IsNot Nothing AndAlso Not m_MultipleDisplayableObjectDocumentsInBatchUpdate.Contains(document) Then
				m_MultipleDisplayableObjectDocumentsInBatchUpdate.Add(document)
			End If
		End Sub

		Private Sub OnMultipleDisplayableObjectDocumentsBatchUpdateInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IDrawingDocument)) Handles m_MultipleDisplayableObjectDocumentsInBatchUpdate.Inserted
			e.Element.BeginBatchUpdate()
		End Sub

		Private Sub OnMultipleDisplayableObjectDocumentsBatchUpdateRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IDrawingDocument)) Handles m_MultipleDisplayableObjectDocumentsInBatchUpdate.Removed
			e.Element.FinishBatchUpdate()
		End Sub

#End Region

#End Region

		Public Property SortMode As DisplayableResourceSortMode
			Get
				Return m_SortMode
			End Get
			Set(value As DisplayableResourceSortMode)
				m_SortMode = value
				NotifyRefreshSortRequested(EventArgs.Empty)
			End Set
		End Property

		Public Property SortOrder As System.Windows.Forms.SortOrder
			Get
				Return m_SortOrder
			End Get
			Set(value As System.Windows.Forms.SortOrder)
				m_SortOrder = value
				NotifyRefreshSortRequested(EventArgs.Empty)
			End Set
		End Property

		Public ReadOnly Property Application As GplApplication
			Get
				Return m_Application
			End Get
		End Property

		Public Overrides ReadOnly Property DisplayName As String
			Get
				Return "Resources Configuration"
			End Get
		End Property

		''' <summary>
		''' Always returns the fixed application image; assignments are ignored.
		''' </summary>
		Public Overrides Property Image As Drawing.Image
			Get
				Return GplApplication.GetApplicationImage("ResourcesViewer")
			End Get
			Set
				'Do nothing
			End Set
		End Property

		Protected Sub OnGroupToolsRefreshRequested(ByVal e As LabeledPropertyGroupPanelEventArgs)
			RaiseEvent GroupToolsRefreshRequested(Me, e)
		End Sub

		Public Sub NotifyGroupToolsRefreshRequested(ByVal e As LabeledPropertyGroupPanelEventArgs)
			OnGroupToolsRefreshRequested(e)
		End Sub

		''' <summary>
		''' Resolves the resource either as the container itself or as the model object behind a
		''' view-model container. Any other object returns Nothing.
		''' </summary>
		Private Function GetResourceInfo(ByVal obj As IDisplayableObject) As ResourceUsageInfo
			Dim propertyObject As PropertyContainerDisplayableObject = TryCast(obj, PropertyContainerDisplayableObject)
			If propertyObject IsNot Nothing Then
				If TypeOf propertyObject.Container Is ResourceUsageInfo Then
					Return CType(propertyObject.Container, ResourceUsageInfo)
				ElseIf TypeOf propertyObject.Container Is ComponentViewModel AndAlso TypeOf CType(propertyObject.Container, ComponentViewModel).ModelObject Is ResourceUsageInfo Then
					Return CType(CType(propertyObject.Container, ComponentViewModel).ModelObject, ResourceUsageInfo)
				End If
			End If
			Return Nothing
		End Function

		Private Function TryGetResourceInfo(ByVal obj As IDisplayableObject, ByRef result As ResourceUsageInfo) As Boolean
			result = GetResourceInfo(obj)
			Return result IsNot Nothing
		End Function

		''' <summary>
		''' When obj resolves on its own, only that resource is returned. Otherwise its direct
		''' children are tried one level deep, without recursion, so a group node yields the
		''' resources of its immediate children.
		''' </summary>
		Private Function GetResourceInfos(ByVal obj As IDisplayableObject) As List(Of ResourceUsageInfo)
			Dim result As New List(Of ResourceUsageInfo)
			Dim tmpPropertyObject As ResourceUsageInfo = Nothing
			If TryGetResourceInfo(obj, tmpPropertyObject) Then
				result.Add(tmpPropertyObject)
			Else
				If obj.DisplayableObjects.Count > 0 Then
					For Each childObj In obj.DisplayableObjects
						If TryGetResourceInfo(childObj, tmpPropertyObject) Then
							result.Add(tmpPropertyObject)
						End If
					Next
				End If
			End If
			Return result
		End Function

		''' <summary>
		''' Walks obj and every descendant. It keeps the referenceable model behind each
		''' DisplayableResource that supports removal; these are the candidates passed to the
		''' reference analyzer.
		''' </summary>
		Public Function GetDeletableReferenceableObjects(ByVal obj As IDisplayableObject) As List(Of IReferenceable)
			Dim deletableObjects As New List(Of IReferenceable)
			Dim allDisplayableObjects As New List(Of PropertyContainerDisplayableObject)
			FillDisplayableResources(obj, allDisplayableObjects)
			For Each dObject As PropertyContainerDisplayableObject In allDisplayableObjects
				Dim containerIReferenceable As IReferenceable = GetIReferenceable(dObject)
				If containerIReferenceable IsNot Nothing AndAlso TypeOf dObject Is DisplayableResource AndAlso DirectCast(dObject, DisplayableResource).SupportsRemove Then
					deletableObjects.Add(containerIReferenceable)
				End If
			Next
			Return deletableObjects
		End Function

		''' <summary>
		''' Uses the same two-way resolution as GetResourceInfo, either the container itself or the
		''' view model's model object.
		''' </summary>
		Public Function GetIReferenceable(ByVal value As PropertyContainerDisplayableObject) As IReferenceable
			If TypeOf value.Container Is IReferenceable Then
				Return CType(value.Container, IReferenceable)
			ElseIf TypeOf value.Container Is ComponentViewModel AndAlso TypeOf CType(value.Container, ComponentViewModel).ModelObject Is IReferenceable Then
				Return CType(CType(value.Container, ComponentViewModel).ModelObject, IReferenceable)
			End If
			Return Nothing
		End Function

		Private Sub FillDisplayableResources(ByVal obj As IDisplayableObject, ByVal items As List(Of PropertyContainerDisplayableObject))
			If TypeOf obj Is PropertyContainerDisplayableObject Then
				items.Add(CType(obj, PropertyContainerDisplayableObject))
			End If
			For Each childObj In obj.DisplayableObjects
				FillDisplayableResources(childObj, items)
			Next
		End Sub

		''' <summary>
		''' True when the object, or any descendant, is a DisplayableResource that supports removal;
		''' the recursion stops at the first match.
		''' </summary>
		Private Function CanObjectDelete(ByVal value As IDisplayableObject) As Boolean
			If TypeOf value Is DisplayableResource AndAlso DirectCast(value, DisplayableResource).SupportsRemove Then
				Return True
			Else
				For Each childObj In value.DisplayableObjects
					If CanObjectDelete(childObj) Then
						Return True
					End If
				Next
			End If
			Return False
		End Function

		Public Overrides Sub OnEditUnusedObjects(ByVal obj As Object)
			Dim displayableObj As IDisplayableObject = TryCast(obj, IDisplayableObject)
			If displayableObj IsNot Nothing Then
				' The analyzer receives only the deletable referenceable objects under the node,
				' and the dialog is owned by the main form.
				Using objectAnalyzer As New ObjectReferenceForm(Application.DevicePlatform.GetReferenceAnalyzer(Application.ProjectManager.Project, GetDeletableReferenceableObjects(displayableObj)))
					objectAnalyzer.ShowDialog(Application.MainForm)
				End Using
			End If

		End Sub

	End Class


End Namespace
