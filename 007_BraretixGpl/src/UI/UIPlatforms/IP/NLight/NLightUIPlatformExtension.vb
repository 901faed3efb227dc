' Adds nLight support to the IP UI platform, in three parts. First, it registers shape context
' actions: a Configure entry, and a BACnet Objects menu that is rebuilt from the selection each
' time it is built. Second, it adds an nLight branch to the resource tree with Devices, Profiles
' and Channels groups and their actions. Third, it supplies grid editors and property UI handlers.
' BACnet commands pass the short object name through the menu entry's description to GetResources,
' which resolves it on every selected owner before calling BacnetIPSetValueHelper. Profile and
' channel imports read lists from an online device and run an NLightImportWorker whose state
' events open and close tree batch updates.
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports Braretix.Gpl.Configuration.Synchronization.IP.NLight
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Configuration.IP.NLight.Import
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.GplApplication
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.TemplateManagement
Imports Braretix.Gpl.UIPlatforms.IP.NLight
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime

Namespace UI.UIPlatforms.IP.NLight

Partial Public Class NLightUIPlatformExtension
	Inherits IPUIPlatformExtension

	''' <summary>
	''' Action names identify the device tree actions; AddMultipleSelectionActions reuses the
	''' load-template name and text so single and multiple selections show the same entry.
	''' </summary>
	Public Const AddNLightDevicePointActionName As String = "AddNLightDevicePoint"
	Public Const AddNLightDevicePointActionText As String = "Add Point..."

	Public Const LoadNLightDeviceTemplateActionName As String = "LoadNLightDeviceTemplate"
	Public Const LoadNLightDeviceTemplateActionText As String = "Load Device Template..."

	Public Const SaveAsNLightDeviceTemplateActionName As String = "SaveAsNLightDeviceTemplate"
	Public Const SaveAsNLightDeviceTemplateActionText As String = "Save As Device Template..."

	''' <summary>
	''' One image instance is shared by every nLight tree node set up below, shown as the badge
	''' whenever ShouldDisplayNotInSyncImageAttribute returns True.
	''' </summary>
	Private _NotInSyncImage As Image = GetApplicationImage("NotInSyncYellow")

	''' <summary>
	''' A single menu instance is registered for all three shape types and for collections; its
	''' SubActions are cleared and refilled by OnBuildBacnetMenu, so they reflect whichever
	''' selection was built last.
	''' </summary>
	Private m_BacnetMenu As ShapeActionInfo

	Public Sub New(platform As IPUIPlatform)
		MyBase.New(platform)

		' All three Configure entries go to OnConfigureResource, which opens the configuration of
		' the resource the shape is bound to.
		platform.RegisterObjectAction(GetType(NLightDevice), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))
		platform.RegisterObjectAction(GetType(NLightProfile), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))
		platform.RegisterObjectAction(GetType(NLightChannel), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))

		' This entry has no command handler of its own; the last argument is a builder callback,
		' so its children come only from OnBuildBacnetMenu.
		m_BacnetMenu = New ShapeActionInfo("BACnet Objects", Nothing, Nothing, String.Empty, 500, AddressOf OnBuildBacnetMenu)
		platform.RegisterObjectAction(GetType(NLightDevice), m_BacnetMenu)
		platform.RegisterObjectAction(GetType(NLightProfile), m_BacnetMenu)
		platform.RegisterObjectAction(GetType(NLightChannel), m_BacnetMenu)
		' Registering on IEnumerable lets the same menu apply to multi-shape selections, which
		' GetResourceOwners walks item by item.
		platform.RegisterObjectAction(GetType(IEnumerable), m_BacnetMenu)
	End Sub

	Public Overloads Overrides Sub CustomizeResourceTree(treeManager As IPResourceConfigurationManager, project As Documents.ProjectManager)
		' The whole nLight branch, including the per-type node setup callbacks, is added only when
		' the device platform declares nLight template support; otherwise the tree gets no nLight
		' nodes at all.
		If Platform.Application.DevicePlatform.SupportsRequirement("Template:NLightDevice") Then
			' Each setup callback runs for tree nodes of the matching resource type and adds that
			' type's actions, badge and refresh trigger.
			treeManager.RegisterDisplayableObjectSetupMethod(
				GetType(NLightDeviceResource),
				Sub(a) SetupNLightDeviceObject(a))

			treeManager.RegisterDisplayableObjectSetupMethod(
				GetType(NLightProfileResource),
				Sub(a) SetupNLightProfileObject(a))

			treeManager.RegisterDisplayableObjectSetupMethod(
				GetType(NLightBacnetObjectResource),
				Sub(a) SetupNLightBacnetObject(a))

			treeManager.RegisterDisplayableObjectSetupMethod(
				GetType(NLightChannelResource),
				Sub(a) SetupNLightChannelObject(a))

			' The group nesting is nLight at the top, holding Devices, Profiles and Channels in
			' that order.
			Dim nLightGroup As DisplayableObjectGroup = New DisplayableObjectGroup(treeManager, "nLight")
			treeManager.DisplayableObjects.Add(nLightGroup)

			Dim devicesGroup As NLightDisplayableDeviceResourceGroup = New NLightDisplayableDeviceResourceGroup(nLightGroup, "Devices", project.Project.ResourceManager)
			nLightGroup.DisplayableObjects.Add(devicesGroup)

			' Profiles.
			Dim profilesGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(nLightGroup, "Profiles", GetType(NLightProfileResource), project.Project.ResourceManager)
			' The generic add, renumber and bulk add are turned off for profiles; the custom Add
			' action below, bound to the Ins key, takes the place of the generic add.
			profilesGroup.SupportsAdd = False
			profilesGroup.SupportsRenumber = False
			profilesGroup.SupportsAddMultiple = False
			profilesGroup.Actions.Add(New DisplayableObjectAction("AddProfile", "Add", GetApplicationImage("Plus"), AddressOf OnAddProfileAction) With {.Shortcut = Shortcut.Ins})
			profilesGroup.Actions.Add(New DisplayableObjectAction("ImportFromDevice", "Import From Device", GetApplicationImage("Open"), AddressOf OnProfileImportAction) With {.BeginGroup = True})
			' Refresh Statuses and Clear carry query callbacks that enable them only while at
			' least one profile resource exists.
			profilesGroup.Actions.Add(New DisplayableObjectAction("RefreshStatuses", "Refresh Statuses", GetResourceImage("RepeatHS"), AddressOf OnProfileRefreshAction, AddressOf OnQueryProfileRefreshAction) With {.BeginGroup = True})
			profilesGroup.Actions.Add(New DisplayableObjectAction("Clear", "Clear", GetApplicationImage("Delete"), AddressOf OnProfileClearAction, AddressOf OnQueryProfileClearAction) With {.BeginGroup = True})
			nLightGroup.DisplayableObjects.Add(profilesGroup)

			' Channels.
			Dim channelsGroup As IPDisplayableResourceGroup = New IPDisplayableResourceGroup(nLightGroup, "Channels", GetType(NLightChannelResource), project.Project.ResourceManager)
			' Channels keep the generic single add, since SupportsAdd is left as it is, but get no
			' bulk add or renumber; Refresh and Clear are gated by channel count as for profiles.
			channelsGroup.SupportsAddMultiple = False
			channelsGroup.SupportsRenumber = False
			channelsGroup.Actions.Add(New DisplayableObjectAction("ImportFromDevice", "Import From Device", GetApplicationImage("Open"), AddressOf OnChannelImportAction) With {.BeginGroup = True})
			channelsGroup.Actions.Add(New DisplayableObjectAction("RefreshStatuses", "Refresh Statuses", GetResourceImage("RepeatHS"), AddressOf OnChannelRefreshAction, AddressOf OnQueryChannelRefreshAction) With {.BeginGroup = True})
			channelsGroup.Actions.Add(New DisplayableObjectAction("Clear", "Clear", GetApplicationImage("Delete"), AddressOf OnChannelClearAction, AddressOf OnQueryChannelClearAction) With {.BeginGroup = True})
			nLightGroup.DisplayableObjects.Add(channelsGroup)
		End If
	End Sub

	''' <summary>
	''' The three handlers are added to the dynamic property UI so device, profile and channel
	''' property pages can be customised.
	''' </summary>
	Public Overrides Sub RegisterDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)
		dynamicUIControl.UICustomizationHandlers.Add(New NLightDeviceDynamicUICustomizationHandler(dynamicUIControl))

		dynamicUIControl.UICustomizationHandlers.Add(New NLightProfileDynamicUICustomizationHandler(dynamicUIControl))

		dynamicUIControl.UICustomizationHandlers.Add(New NLightChannelDynamicUICustomizationHandler(dynamicUIControl))
	End Sub

	''' <summary>
	''' Inserted right after the Delete action in the multiple-selection menu, starting a new group,
	''' so several devices can receive one template in a single step.
	''' </summary>
	Public Overrides Sub AddMultipleSelectionActions(actions As DisplayableObjectActionCollection)
		actions.InsertAfter("Delete", New DisplayableObjectAction(
									  LoadNLightDeviceTemplateActionName,
									  LoadNLightDeviceTemplateActionText,
									  GetApplicationImage("CodeLibrary"),
									  AddressOf OnLoadTemplatesAction,
									  AddressOf OnQueryLoadTemplatesAction
								  ) With {.BeginGroup = True})
	End Sub

	''' <summary>
	''' Counts, for each short object name, how many objects across the selected owners carry it;
	''' only names whose count equals the number of owners get a menu entry. Example: three selected
	''' devices with "Occupancy" on all three and "Dim" on two give counts of 3 and 2, so only
	''' "Occupancy" is listed. Returns False when there is nothing to list.
	''' </summary>
	Private Function OnBuildBacnetMenu(action As ObjectActionInfo, obj As Object) As Boolean
		Dim objectNames As Dictionary(Of String, BacnetObjectMenuItemInfo) = New Dictionary(Of String, BacnetObjectMenuItemInfo)

		' Get a list of all resource owners for the selected objects.
		Dim objectResources As List(Of INLightObjectResourceOwner) = GetResourceOwners(obj)

		' Loop on every object in the resource owner and add it to the list of objects.
		For Each resourceOwner As INLightObjectResourceOwner In objectResources
			For Each [object] As NLightBacnetObjectResource In resourceOwner.GetObjects()
				Dim objInfo As BacnetObjectMenuItemInfo = Nothing

				' Entries are keyed by the short name's value, and the first object seen with a
				' given name fixes the ObjectType used for the whole entry.
				If Not objectNames.TryGetValue([object].ShortObjectName.Value, objInfo) Then
					objInfo = New BacnetObjectMenuItemInfo()
					objInfo.ObjectType = [object].ObjectType
					objectNames.Add([object].ShortObjectName.Value, objInfo)
				End If

				objInfo.Count += 1
			Next
		Next

		' Clearing is required because the shared menu instance still holds the sub-actions from
		' the previous build.
		Me.m_BacnetMenu.SubActions.Clear()

		' Add the items as application actions.
		For Each keyValue As KeyValuePair(Of String, BacnetObjectMenuItemInfo) In objectNames
			' With an empty selection both the owner list and the name table are empty, so no
			' entry is added and the function returns False.
			If keyValue.Value.Count = objectResources.Count Then
				' The key becomes both the entry text and, below, the sub-action's description,
				' which the command handlers read back through action.Description to find the
				' object on each owner.
				Dim shortObjectNameMenuItem As ShapeActionInfo = New ShapeActionInfo(keyValue.Key, Nothing, Nothing)

				' Analog, binary and multi-state value objects get a single set-value command;
				' every other object type gets the Override and Auto pair instead.
				Select Case keyValue.Value.ObjectType
					Case ObjectType.AnalogValue,
						ObjectType.BinaryValue,
						ObjectType.MultiStateValue
						' Single Command.
						shortObjectNameMenuItem.SubActions.Add(New ObjectResourceActionInfo(
																			   ObjectCommand.SetValue,
																			   ObjectTypes.ObjectValueType,
																			   Nothing,
																			   AddressOf OnSetBacnetObjectValue,
																			   keyValue.Key,
																			   500,
																			   Nothing
																		   ))
					Case Else
						' Override Command.
						shortObjectNameMenuItem.SubActions.Add(New ObjectResourceActionInfo(
																			   ObjectCommand.Override,
																			   ObjectTypes.ObjectValueType,
																			   Nothing,
																			   AddressOf OnOverrideBacnetObjectValue,
																			   keyValue.Key,
																			   500,
																			   Nothing
																		   ))

						' Auto Command.
						shortObjectNameMenuItem.SubActions.Add(New ObjectResourceActionInfo(
																			   ObjectCommand.Auto,
																			   ObjectTypes.ObjectValueType,
																			   Nothing,
																			   AddressOf OnAutoBacnetObjectValue,
																			   keyValue.Key,
																			   500,
																			   Nothing
																		   ))
				End Select
				Me.m_BacnetMenu.SubActions.Add(shortObjectNameMenuItem)
			End If
		Next

		' The result reports whether the rebuilt menu has any entries.
		Return Me.m_BacnetMenu.SubActions.Count > 0
	End Function

	''' <summary>
	''' A collection is all-or-nothing: the first item that is not a limited resource bound to an
	''' INLightObjectResourceOwner empties the whole result. A mixed selection therefore yields no
	''' owners and no BACnet entries.
	''' </summary>
	Private Function GetResourceOwners(ByVal obj As Object) As List(Of INLightObjectResourceOwner)
		Dim resourceOwners As List(Of INLightObjectResourceOwner) = New List(Of INLightObjectResourceOwner)()
		If TypeOf obj Is IEnumerable Then
			For Each o As Object In CType(obj, IEnumerable)
				Dim limitedResource As Shapes.Blocks.ILimitedResource = TryCast(o, Shapes.Blocks.ILimitedResource)

				' The null-conditional makes items that are not limited resources evaluate to
				' Nothing, which sends them into the empty-return branch.
				If limitedResource?.IndexProperty.Resource Is Nothing OrElse TypeOf limitedResource?.IndexProperty.Resource IsNot INLightObjectResourceOwner Then
					Return New List(Of INLightObjectResourceOwner)()
				End If

				resourceOwners.Add(CType(limitedResource.IndexProperty.Resource, INLightObjectResourceOwner))
			Next
		Else
			' For a single object, a limited resource with a bound resource yields a one-item
			' list; anything else leaves the list empty.
			Dim limitedResource As Shapes.Blocks.ILimitedResource = TryCast(obj, Shapes.Blocks.ILimitedResource)

			If limitedResource?.IndexProperty.Resource IsNot Nothing Then
				resourceOwners.Add(CType(limitedResource.IndexProperty.Resource, INLightObjectResourceOwner))
			End If
		End If

		Return resourceOwners
	End Function

	''' <summary>
	''' Looks up the named BACnet object on every owner behind the selection and registers each one
	''' with a description such as "The Room1 Occupancy object". If any owner lacks the name, the
	''' result is an empty info, and the command handlers then do nothing.
	''' </summary>
	Private Function GetResources(objectName As String, ByVal obj As Object) As ObjectResourcesInfo
		Dim objectResources As New ObjectResourcesInfo()

		For Each resourceOwner As INLightObjectResourceOwner In GetResourceOwners(obj)
			Dim [object] As NLightBacnetObjectResource = resourceOwner.GetObject(objectName)

			If [object] Is Nothing Then
				Return New ObjectResourcesInfo()
			Else
				' The owner's Name is put into each description so objects with the same short
				' name on different devices can be told apart.
				objectResources.RegisterResource([object], String.Format("The {0} {1} object", CType(resourceOwner, AdvancedConfigurableResource).Name, objectName))
			End If
		Next

		Return objectResources
	End Function

	''' <summary>
	''' The three command handlers share one pattern: action.Description holds the short object name
	''' set when the menu was built, and the helper is called only when GetResources found at least
	''' one object.
	''' </summary>
	Private Sub OnOverrideBacnetObjectValue(action As ObjectActionInfo, ByVal obj As Object)
		Dim resources As ObjectResourcesInfo = GetResources(action.Description, obj)

		If resources.Resources.Count <> 0 Then
			' Override and Auto are offered only for object types other than the value types;
			' those value types use SetValues instead.
			BacnetIPSetValueHelper.OverrideValues(Platform.Application, resources)
		End If
	End Sub

	Private Sub OnAutoBacnetObjectValue(action As ObjectActionInfo, ByVal obj As Object)
		Dim resources As ObjectResourcesInfo = GetResources(action.Description, obj)

		If resources.Resources.Count <> 0 Then
			BacnetIPSetValueHelper.AutoValues(Platform.Application, resources)
		End If
	End Sub

	Private Sub OnSetBacnetObjectValue(action As ObjectActionInfo, ByVal obj As Object)
		Dim resources As ObjectResourcesInfo = GetResources(action.Description, obj)

		If resources.Resources.Count <> 0 Then
			BacnetIPSetValueHelper.SetValues(Platform.Application, resources)
		End If
	End Sub

	''' <summary>
	''' Opens the configuration of the bound resource; a shape with no bound resource opens the
	''' configuration view for its resource type instead.
	''' </summary>
	Private Sub OnConfigureResource(action As ObjectActionInfo, ByVal obj As Object)
		Dim configurableResource As AdvancedConfigurableResource = CType(CType(obj, Shapes.Blocks.ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)

		If configurableResource IsNot Nothing Then
			Platform.ShowResourceConfiguration(New AdvancedConfigurableResource() {configurableResource})
		Else
			Platform.ShowResourceConfiguration((CType(obj, Shapes.Blocks.ILimitedResource)).ResourceType)
		End If
	End Sub

	''' <summary>
	''' Device nodes are removable and get Add Point, Save As Template in a new group, and Load
	''' Template. Add Point and Load Template are enabled only while the device is in manual mode.
	''' </summary>
	Private Sub SetupNLightDeviceObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True
		displayableResource.Actions.Add(New DisplayableObjectAction(
										AddNLightDevicePointActionName,
										AddNLightDevicePointActionText,
										GetApplicationImage("Plus"),
										AddressOf OnAddPointAction,
										AddressOf OnQueryAddPointAction
								   ) With {.BeginGroup = True})

		displayableResource.Actions.Add(New DisplayableObjectAction(
										 SaveAsNLightDeviceTemplateActionName,
										 SaveAsNLightDeviceTemplateActionText,
										 GetApplicationImage("CodeLibrary"),
										 AddressOf OnSaveAsTemplateAction
								  ) With {.BeginGroup = True})

		displayableResource.Actions.Add(New DisplayableObjectAction(
										  LoadNLightDeviceTemplateActionName,
										  LoadNLightDeviceTemplateActionText,
										  GetApplicationImage("CodeLibrary"),
										  AddressOf OnLoadTemplateAction,
										  AddressOf OnQueryLoadTemplateAction
								  ))

		' Inserted at index 0 so the not-in-sync badge comes first among the node's image
		' attributes.
		displayableResource.ImageAttributes.Insert(0, New DisplayableObjectImageAttribute("NotInSync", _NotInSyncImage, AddressOf ShouldDisplayNotInSyncImageAttribute))
		' Listing InSyncStatusProperty as a refresh trigger makes a status change redraw the node
		' and re-evaluate the badge.
		displayableResource.RefreshTriggerProperties.Add(CType(displayableResource.Resource, INLightResource).InSyncStatusProperty)
	End Sub

	Private Sub SetupNLightProfileObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True

		displayableResource.ImageAttributes.Insert(0, New DisplayableObjectImageAttribute("NotInSync", _NotInSyncImage, AddressOf ShouldDisplayNotInSyncImageAttribute))
		displayableResource.RefreshTriggerProperties.Add(CType(displayableResource.Resource, INLightResource).InSyncStatusProperty)
	End Sub

	Private Sub SetupNLightBacnetObject(displayableResource As DisplayableResource)
		' BACnet objects belonging to a profile cannot be removed from the tree while other nLight
		' BACnet objects can; no BACnet object node can be renamed.
		displayableResource.SupportsRemove = TypeOf displayableResource.Resource IsNot NLightProfileBacnetObjectResource
		displayableResource.AllowRename = False

		displayableResource.ImageAttributes.Insert(0, New DisplayableObjectImageAttribute("NotInSync", _NotInSyncImage, AddressOf ShouldDisplayNotInSyncImageAttribute))
		displayableResource.RefreshTriggerProperties.Add(CType(displayableResource.Resource, INLightResource).InSyncStatusProperty)
	End Sub

	Private Sub SetupNLightChannelObject(displayableResource As DisplayableResource)
		displayableResource.SupportsRemove = True

		displayableResource.ImageAttributes.Insert(0, New DisplayableObjectImageAttribute("NotInSync", _NotInSyncImage, AddressOf ShouldDisplayNotInSyncImageAttribute))
		displayableResource.RefreshTriggerProperties.Add(CType(displayableResource.Resource, INLightResource).InSyncStatusProperty)
	End Sub

	''' <summary>
	''' Lets the Devices group summarise NLightDeviceResource; the Contains check keeps the type
	''' from being added twice when this runs more than once on the same list.
	''' </summary>
	Public Overrides Sub GetDisplayableObjectSummarizableResourceTypes(displayableObject As IDisplayableObject, resourceTypes As List(Of Type))
		If TypeOf displayableObject Is NLightDisplayableDeviceResourceGroup AndAlso Not resourceTypes.Contains(GetType(NLightDeviceResource)) Then
			resourceTypes.Add(GetType(NLightDeviceResource))
		End If
	End Sub

	''' <summary>
	''' Builds a grid editor for each nLight resource type. Each column takes a key, a header and a
	''' property path; paths like "Model/Value" read the Value of the resource's Model property,
	''' matching deviceResource.Model.Value used elsewhere. Any other type gets Nothing.
	''' </summary>
	Public Overrides Function GetLimitedResourceEditor(resourceType As Type) As ILimitedResourceEditor
		If resourceType Is GetType(NLightDeviceResource) Then
			Dim editor As GridViewLimitedResourceEditor = New GridViewLimitedResourceEditor(Platform.Application, resourceType)

			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "Name", "Name", "Name"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "Model", "Model", "Model/Value"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "Label", "Label", "Label/Value"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "Identifier", "Identifier", "UniqueIdentifier/Value"))

			Return editor
		ElseIf resourceType Is GetType(NLightProfileResource) Then
			Dim editor As GridViewLimitedResourceEditor = New GridViewLimitedResourceEditor(Platform.Application, resourceType)

			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "Name", "Name", "Name"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "ProfileName", "Profile Name", "ProfileName/Value"))

			Return editor
		ElseIf resourceType Is GetType(NLightChannelResource) Then
			Dim editor As GridViewLimitedResourceEditor = New GridViewLimitedResourceEditor(Platform.Application, resourceType)

			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "Name", "Name", "Name"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "ChannelMode", "Channel Mode", "ChannelMode/Value"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "ChannelType", "Channel Type", "ChannelType/Value"))
			' Channel device type, device ID, zone and number are read from the Reportable*
			' properties; the zone column is headed "Zone (port)".
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "DeviceType", "Device Type", "ReportableGatewayType/Value"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "DeviceId", "Device ID", "ReportableGatewayId/Value"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "ZoneId", "Zone (port)", "ReportableZoneId/Value"))
			editor.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(editor, "ReportableChannelNumber", "Channel Number", "ReportableChannelNumber/Value"))

			Return editor
		Else
			Return Nothing
		End If
	End Function

	#Region "Profiles"

	''' <summary>
	''' Creates the profile through the helper, then searches the group's child nodes for the one
	''' holding that exact resource and selects it. The selection depends on the node for the new
	''' resource already existing when FindObject runs.
	''' </summary>
	Private Sub OnAddProfileAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		Dim [resource] As NLightProfileResource = NLightResourceHelper.CreateNLightProfileResource(CType(obj, IPDisplayableResourceGroup).ResourceManager)
		Dim treeManager As DisplayableObjectTreeManager = CType(obj, IPDisplayableResourceGroup).TreeManager
		Dim displayableResource As DisplayableResource = treeManager.FindObject(Of DisplayableResource)(CType(obj, IPDisplayableResourceGroup).DisplayableObjects, Function(dr) dr.Resource Is [resource])
		treeManager.RequestSelection(New IDisplayableObject() {displayableResource})
	End Sub

	''' <summary>
	''' The import steps are: check the device is online, read the profile list, stop on a read
	''' error or an empty list, then show a modal selection form. The profiles picked there are
	''' imported asynchronously by the worker.
	''' </summary>
	Private Sub OnProfileImportAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		Dim resourceManager As ResourceManager = CType(obj, IPDisplayableResourceGroup).ResourceManager

		' The device must be online (project is connected) in order to import profiles.
		If Not resourceManager.Project.DevicePlatform.DeviceIsOnline() Then
			MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
			Return
		End If

		' Get the list of nLight profiles from the device.
		Dim profileInfoCollection As NLightProfileInfoCollection = New NLightProfileInfoCollection()

		' A read failure is reported and stops the import.
		Try
			' Any exception while reading is shown as its message, and the import stops before a
			' worker or form is created.
			profileInfoCollection.ReadFromDevice(resourceManager.Project.DevicePlatform.Device)
		Catch ex As Exception
			MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
			Return
		End Try

		If profileInfoCollection.Count = 0 Then
			MessageBox.Show("No nLight profiles available.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Return
		End If

		Dim worker As NLightImportWorker = New NLightImportWorker(resourceManager.Project)
		' The handler is attached before the dialog opens so import state changes can bracket tree
		' batch updates; it is removed in Finally even when the form throws.
		AddHandler worker.StateChanged, AddressOf OnImportWorkerStateChanged

		Try
			' Display the import dialog.
			Using importForm As NLightProfileImportSelectionForm = New NLightProfileImportSelectionForm()
				importForm.MultipleSelect = True

				' Set the worker.
				importForm.ImportWorker = worker

				' The list of profiles.
				importForm.Objects = profileInfoCollection.Cast(Of Object)().ToList()

				' Set the callback.
				importForm.SelectionCallback = Sub(selectedObjects As List(Of Object))
												   ' An empty selection starts no import.
												   If selectedObjects.Count > 0 Then
													   worker.ImportAsync(New NLightProfileImportRequest(resourceManager.Project,
																						 selectedObjects.Cast(Of NLightProfileInfo)(),
																						 Platform.ResourcesTreeDisplayer))
												   End If
											   End Sub

				importForm.Owner = Platform.ResourcesTreeDisplayer
				' Shown modally over the resources tree, which also serves as the owner passed in
				' the import request.
				importForm.ShowDialog(importForm.Owner)
			End Using
		Finally
			RemoveHandler worker.StateChanged, AddressOf OnImportWorkerStateChanged
		End Try
	End Sub

	''' <summary>
	''' Working starts a batch update on the resources tree and Idle ends it; the InBatchUpdate
	''' checks keep start and finish paired if a state repeats. Every other state is ignored.
	''' </summary>
	Private Sub OnImportWorkerStateChanged(sender As Object, e As NLightImportWorkerStateChangedEventArgs)
		Dim resourcesTreeDisplayer As CommonObjectTreeDisplayer = Platform.ResourcesTreeDisplayer

		If resourcesTreeDisplayer.InvokeRequired Then
			' When raised off the UI thread, the same handler is queued onto the tree's thread
			' with the original arguments, and this call returns without acting.
			resourcesTreeDisplayer.BeginInvoke(New Global.System.EventHandler(Of Object)(AddressOf OnImportWorkerStateChanged), sender, e)
			Return
		End If

		Select Case e.NewState
			Case NLightImportWorkerState.Working
				' We are starting working.
				If Not Platform.ResourcesTreeDisplayer.TreeManager.InBatchUpdate Then
					Platform.ResourcesTreeDisplayer.TreeManager.NotifyBatchUpdateStarted(System.EventArgs.Empty)
				End If
			Case NLightImportWorkerState.Idle
				' We are not working anymore.
				If Platform.ResourcesTreeDisplayer.TreeManager.InBatchUpdate Then
					Platform.ResourcesTreeDisplayer.TreeManager.NotifyBatchUpdateFinished(System.EventArgs.Empty)
				End If
			Case Else
				Return
		End Select
	End Sub

	''' <summary>
	''' Clear is enabled only while the resource manager returns at least one profile resource.
	''' </summary>
	Private Function OnQueryProfileClearAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		Return (CType(obj, IPDisplayableResourceGroup).ResourceManager.GetResources(Of NLightProfileResource)(True)).Count > 0
	End Function

	''' <summary>
	''' Asks for confirmation, then deletes every profile inside a batch update and refreshes the
	''' selection. The Finally ends the batch only if one is still open, so a failure during
	''' deletion still closes it.
	''' </summary>
	Private Sub OnProfileClearAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		If MessageBox.Show("Are-you sure you want to delete all nLight profiles?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
			Try
				obj.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
				NLightResourceHelper.DeleteNLightProfileResources((CType(obj, IPDisplayableResourceGroup)).ResourceManager.Project)
				obj.TreeManager.RefreshSelection()
			Finally
				If obj.TreeManager.InBatchUpdate Then
					obj.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
				End If
			End Try
		End If
	End Sub

	''' <summary>
	''' Refresh Statuses has the same enabling rule as Clear: at least one profile resource.
	''' </summary>
	Private Function OnQueryProfileRefreshAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		Return (CType(obj, IPDisplayableResourceGroup).ResourceManager.GetResources(Of NLightProfileResource)(True)).Count > 0
	End Function

	''' <summary>
	''' Synchronizes profile configurations with the device and needs the device to be online. The
	''' wait cursor is restored in Finally whether or not synchronization throws.
	''' </summary>
	Private Sub OnProfileRefreshAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		' The device must be online (project is connected) in order to synchronize the resources.
		If Not CType(obj, IPDisplayableResourceGroup).ResourceManager.Project.DevicePlatform.DeviceIsOnline() Then
			MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
			Return
		End If

		Cursor.Current = Cursors.WaitCursor

		Try
			' Create the project configuration synchronizer.
			Dim synchronizer As NLightConfigurationSynchronizer = New NLightConfigurationSynchronizer(
				CType(CType(obj, IPDisplayableResourceGroup).ResourceManager.Project.DevicePlatform, IPPlatform),
				CType(obj, IPDisplayableResourceGroup).ResourceManager.Project
			)

			' Synchronize.
			synchronizer.SynchronizeNLightProfileResourceConfigurations(True)

		Finally
			Cursor.Current = Cursors.Default
		End Try
	End Sub

	#End Region

	#Region "Points"

	''' <summary>
	''' Opens the point picker for the selected device; the chosen pole is passed only when the
	''' feature applies to poles, and Nothing is passed otherwise.
	''' </summary>
	Private Sub OnAddPointAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		Dim deviceResource As NLightDeviceResource = CType(CType(obj, IPDisplayableResource).Resource, NLightDeviceResource)

		' Select the feature for the NLight device.
		Using addPointForm As AddPointForm = New AddPointForm()
			addPointForm.ShowDialog()

			If addPointForm.DialogResult = DialogResult.OK Then
				If NLightFeatureHelper.IsFeatureApplicableToPoles(addPointForm.Feature) Then
					NLightResourceHelper.AddFeatureToDeviceResource(deviceResource, addPointForm.Feature, addPointForm.Pole)
				Else
					NLightResourceHelper.AddFeatureToDeviceResource(deviceResource, addPointForm.Feature, Nothing)
				End If
			End If
		End Using
	End Sub

	''' <summary>
	''' Add Point is enabled only when the device's mode is Manual.
	''' </summary>
	Private Function OnQueryAddPointAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		Return IsDeviceModeManual(CType(CType(obj, DisplayableResource).Resource, NLightDeviceResource))
	End Function

	#End Region

	#Region "Device Template"

	''' <summary>
	''' Handler for the save as template action.
	''' </summary>
	Private Sub OnSaveAsTemplateAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		' Validation runs before the save dialog opens, so an invalid device never reaches it; the
		' template name defaults to the device model.
		Dim deviceResource As NLightDeviceResource = CType(CType(obj, IPDisplayableResource).Resource, NLightDeviceResource)

		If IsResourceValidForTemplate(deviceResource) Then
			Using saveTemplateForm As SaveTemplateForm = New SaveTemplateForm(New NLightDeviceTemplateManager()) With {.CustomFormTitle = "Save As nLight Device Template"}

				saveTemplateForm.Owner = Platform.ResourcesTreeDisplayer
				saveTemplateForm.TemplateName = deviceResource.Model.Value

				saveTemplateForm.ShowDialog(saveTemplateForm.Owner)

				If saveTemplateForm.DialogResult = DialogResult.OK Then
					' Save a device resource as template.
					NLightResourceHelper.SaveResourceAsTemplate(deviceResource, CType(saveTemplateForm.TemplateFile, NLightDeviceTemplateFile))
				End If
			End Using
		End If
	End Sub

	''' <summary>
	''' Determines whether the device is valid for a template.
	''' </summary>
	Private Function IsResourceValidForTemplate(ByVal deviceResource As NLightDeviceResource) As Boolean
		' Builds template info from the device and validates it. An NLightTemplateException is
		' reported and gives False; exceptions of other types are not caught here.
		Dim templateInfo As NLightDeviceTemplateInfo = NLightResourceHelper.GetTemplateInfoFromResource(deviceResource)

		Try
			' Do validation.
			templateInfo.Validate()
		Catch ex As NLightTemplateException
			MessageBox.Show(String.Format("The selected device is not valid for a template: {0}", GetNLightExceptionMessage(ex)), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])

			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Handles the exceptions and returns the messages to display.
	''' </summary>
	Private Function GetNLightExceptionMessage(ByVal ex As NLightTemplateException) As String
		' Select Case True takes the first branch whose condition holds. No-model-name and
		' pole-without-feature errors show their own message, no-feature errors get fixed text,
		' and any other template error gets a generic message.
		Select Case True
			Case TypeOf ex Is NLightTemplateNoModelNameException, TypeOf ex Is NLightTemplatePoleNoFeatureException
				Return ex.Message

			Case TypeOf ex Is NLightTemplateNoFeatureException
				Return "The nLight device template must contain at least 1 point."
			Case Else
				Return "Invalid template error."
		End Select
	End Function

	''' <summary>
	''' Handler for load a device template.
	''' </summary>
	Private Sub OnLoadTemplateAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		Dim displayableNLightResource As IPDisplayableResource = CType(obj, IPDisplayableResource)
		Dim nLightResources(0) As NLightDeviceResource

		' A one-element array (upper bound 0) wraps the single device so this action and the
		' multiple-selection action can share LoadDeviceTemplate.
		nLightResources(0) = CType(displayableNLightResource.Resource, NLightDeviceResource)
		LoadDeviceTemplate(nLightResources.ToList())
	End Sub

	''' <summary>
	''' Determines whether the action can be executed.
	''' </summary>
	Private Function OnQueryLoadTemplateAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		' Load Template is enabled only for devices in Manual mode, like Add Point.
		Return IsDeviceModeManual(CType(CType(obj, DisplayableResource).Resource, NLightDeviceResource))
	End Function

	''' <summary>
	''' Loads the device template for the devices.
	''' </summary>
	Private Sub LoadDeviceTemplate(ByVal devices As List(Of NLightDeviceResource))
		' The callback runs when a template is chosen. It validates the file, loads and validates
		' its info, warns when a target device already has points, and on approval applies the
		' template to every device. Validation exceptions inside the callback are not caught here.
		Using selectTemplateForm As SelectTemplateForm = New SelectTemplateForm(New NLightDeviceTemplateManager()) With {.CustomFormTitle = "Load nLight device template"}

			selectTemplateForm.Owner = Platform.ResourcesTreeDisplayer
			selectTemplateForm.SelectionCallback = Sub(templateFile As TemplateFile)
					   Dim template As NLightDeviceTemplateFile = CType(templateFile, NLightDeviceTemplateFile)

					   template.Validate()

					   Dim templateInfo As NLightDeviceTemplateInfo = CType(template.Load(), NLightDeviceTemplateInfo)
					   templateInfo.Validate()

					   Dim applyTemplate As Boolean = True

					   ' Warning message if one of the devices we are loading the template has points.
					   Dim deviceHasPoints As List(Of NLightDeviceResource) = devices.FindAll(Function(resource) resource.GetObjects().Count > 0)

					   If deviceHasPoints.Count > 0 Then
						   Dim sb As StringBuilder = New StringBuilder()

						   If deviceHasPoints.Count > 1 Then
							   sb.AppendLine("At least one device selected already has points.")
						   Else
							   sb.AppendLine(String.Format("Device '{0}' already has points.", deviceHasPoints(0).Name))
						   End If
						   sb.AppendLine("Do you wan't to continue?")

						   ' Any answer other than Yes cancels the apply for all devices, not just
						   ' those that already have points.
						   If MessageBox.Show(sb.ToString(), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
							   applyTemplate = False
						   End If
					   End If

					   ' Apply the template to the device.
					   If applyTemplate Then
						   ' Once approved, each device in the list is updated, including those
						   ' that had no points.
						   For Each device In devices
							   NLightResourceHelper.UpdateNLightDeviceResourceFromTemplate(device, templateInfo)
						   Next
					   End If
				   End Sub
			selectTemplateForm.ShowDialog(selectTemplateForm.Owner)
		End Using
	End Sub

	''' <summary>
	''' Determines whether the device is in manual configuration mode.
	''' </summary>
	Private Function IsDeviceModeManual(ByVal nLightResource As NLightDeviceResource) As Boolean
		' Manual mode is the only state in which points and templates can be edited from the tree.
		Return nLightResource.ModeProperty.Value = NLightResourceConfigurationMode.Manual
	End Function

	#End Region

	#Region "Channels"

	''' <summary>
	''' Works like the profile import, except that the channel list is sorted before it is shown and
	''' the request carries NLightChannelInfo items.
	''' </summary>
	Private Sub OnChannelImportAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		Dim resourceManager As ResourceManager = CType(obj, IPDisplayableResourceGroup).ResourceManager

		' The device must be online (project is connected) in order to import channels.
		If Not resourceManager.Project.DevicePlatform.DeviceIsOnline() Then
			MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
			Return
		End If

		' Get the list of nLight channels from the device.
		Dim channelInfoCollection As NLightChannelInfoCollection = New NLightChannelInfoCollection()
		' A read failure is reported and stops the import.
		Try
			channelInfoCollection.ReadFromDevice(resourceManager.Project.DevicePlatform.Device)
		Catch ex As Exception
			MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
			Return
		End Try

		If channelInfoCollection.Count = 0 Then
			MessageBox.Show("No nLight channels available.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Return
		End If

		' Sort the channels.
		channelInfoCollection.Sort()

		' Create import worker.
		Dim worker As NLightImportWorker = New NLightImportWorker(resourceManager.Project)
		' As with profiles, the state handler brackets tree batch updates and is removed in
		' Finally.
		AddHandler worker.StateChanged, AddressOf OnImportWorkerStateChanged

		Try
			' Display the import dialog.
			Using importForm As NLightChannelImportSelectionForm = New NLightChannelImportSelectionForm()
				importForm.MultipleSelect = True

				' Set the worker.
				importForm.ImportWorker = worker

				' The list of channels.
				importForm.Objects = channelInfoCollection.Cast(Of Object)().ToList()

				' Set the callback.
				importForm.SelectionCallback = Sub(selectedObjects As List(Of Object))
												   If selectedObjects.Count > 0 Then
													   worker.ImportAsync(New NLightChannelImportRequest(resourceManager.Project,
																										 selectedObjects.Cast(Of NLightChannelInfo)(),
																										 Platform.ResourcesTreeDisplayer))
												   End If
											   End Sub

				importForm.Owner = Platform.ResourcesTreeDisplayer
				importForm.ShowDialog(importForm.Owner)
			End Using
		Finally
			RemoveHandler worker.StateChanged, AddressOf OnImportWorkerStateChanged
		End Try
	End Sub

	''' <summary>
	''' Clear is enabled only while at least one channel resource exists.
	''' </summary>
	Private Function OnQueryChannelClearAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		Return (CType(obj, IPDisplayableResourceGroup).ResourceManager.GetResources(Of NLightChannelResource)(True)).Count > 0
	End Function

	''' <summary>
	''' Deletes every channel after confirmation inside one batch update; the Finally closes the
	''' batch only if it is still open.
	''' </summary>
	Private Sub OnChannelClearAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		If MessageBox.Show("Are-you sure you want to delete all nLight channels?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
			Try
				obj.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
				NLightResourceHelper.DeleteNLightChannelResources((CType(obj, IPDisplayableResourceGroup)).ResourceManager.Project)
				obj.TreeManager.RefreshSelection()
			Finally
				If obj.TreeManager.InBatchUpdate Then
					obj.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
				End If
			End Try
		End If
	End Sub

	''' <summary>
	''' Refresh Statuses for channels follows the same rule: at least one channel resource.
	''' </summary>
	Private Function OnQueryChannelRefreshAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		Return (CType(obj, IPDisplayableResourceGroup).ResourceManager.GetResources(Of NLightChannelResource)(True)).Count > 0
	End Function

	''' <summary>
	''' Synchronizes channel configurations while the device is online, with a wait cursor that the
	''' Finally restores.
	''' </summary>
	Private Sub OnChannelRefreshAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		' The device must be online (project is connected) in order to synchronize the resources.
		If Not CType(obj, IPDisplayableResourceGroup).ResourceManager.Project.DevicePlatform.DeviceIsOnline() Then
			MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
			Return
		End If

		Cursor.Current = Cursors.WaitCursor

		Try
			' Create the project configuration synchronizer.
			Dim synchronizer As NLightConfigurationSynchronizer = New NLightConfigurationSynchronizer(
				CType(CType(obj, IPDisplayableResourceGroup).ResourceManager.Project.DevicePlatform, IPPlatform),
				CType(obj, IPDisplayableResourceGroup).ResourceManager.Project
			)

			' Synchronize.
			synchronizer.SynchronizeNLightChannelResourceConfigurations(True)

		Finally
			Cursor.Current = Cursors.Default
		End Try
	End Sub

	#End Region

	''' <summary>
	''' Shows the badge only for nodes whose resource is an INLightResource with status NotInSync or
	''' PartiallyInSync; other statuses, other nodes and non-nLight resources show none.
	''' </summary>
	Private Function ShouldDisplayNotInSyncImageAttribute(imageAttribute As DisplayableObjectImageAttribute, obj As IDisplayableObject) As Boolean
		Dim displayableResource As DisplayableResource = TryCast(obj, DisplayableResource)

		If displayableResource Is Nothing Then
			Return False
		End If

		Dim inSyncResource As INLightResource = TryCast(displayableResource.Resource, INLightResource)

		If inSyncResource Is Nothing Then
			Return False
		Else
			Return New NLightConfigurationInSyncStatus() {NLightConfigurationInSyncStatus.NotInSync, NLightConfigurationInSyncStatus.PartiallyInSync}.Contains(inSyncResource.InSyncStatusProperty.Value)
		End If
	End Function

	#Region "Private sub classes"
	''' <summary>
	''' A tally for one short object name, used only while OnBuildBacnetMenu compares its Count with
	''' the number of selected owners.
	''' </summary>
	Private Class BacnetObjectMenuItemInfo

		''' <summary>
		''' Gets or sets object type.
		''' </summary>
		Public Property ObjectType As ObjectType


		''' <summary>
		''' Gets or sets the object count.
		''' </summary>
		Public Property Count As Integer

	End Class
	#End Region

End Class

End Namespace
