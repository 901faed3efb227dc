' Adds SmartSense support to the IP UI platform by building a SmartSense branch in the resource
' tree, styling its nodes and wiring the tree actions that create and delete SmartSense entities.
' CustomizeResourceTree first registers per-type setup methods and a tree-wide ActionInvoking
' handler, then adds Devices, Configurations and Resources nodes under a SmartSense group. The
' "Add ..." actions on those nodes reach the common resource through the node's parent and create
' values, group definitions or custom actions through its managers. Before a Delete runs, the
' handler collects the SmartSense entities in the chosen subtree and asks for confirmation if
' anything still uses them. The class also supplies a grid editor for module resources and
' registers the SmartSense dynamic UI customization handlers.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.ObjectTree.IP
Imports Braretix.Gpl.UI.UIPlatforms.ObjectTree.IP.SmartSense
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.Runtime
Imports Braretix.Shared.Runtime
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
   ''' <summary>
   ''' Extends the IP platform extension; every SmartSense tree node, action, editor and UI handler
   ''' is registered from this class.
   ''' </summary>
   Public Class SmartSenseUIPlatformExtension
      Inherits IPUIPlatformExtension

#Region "Constants"

      ''' <summary>
      ''' Action key used to add SmartSense light group definitions to the resource tree.
      ''' </summary>
      Private Const AddSmartSenseLightGroupDefinitionActionKey As String = "AddSmartSenseLightGroupDefinition"

      ''' <summary>
      ''' Action key used to add SmartSense sunblind group definitions to the resource tree.
      ''' </summary>
      Private Const AddSmartSenseSunblindGroupDefinitionActionKey As String = "AddSmartSenseSunblindGroupDefinition"

      ''' <summary>
      ''' Action key used to add SmartSense numeric values to the resource tree.
      ''' </summary>
      Private Const AddSmartSenseNumericValueActionKey As String = "AddSmartSenseNumericValue"

      ''' <summary>
      ''' Action key used to add SmartSense enumeration values to the resource tree.
      ''' </summary>
      Private Const AddSmartSenseEnumerationValueActionKey As String = "AddSmartSenseEnumerationValue"

      ''' <summary>
      ''' Action key used to add SmartSense custom actions to the resource tree.
      ''' </summary>
      Private Const AddSmartSenseCustomActionActionKey As String = "AddSmartSenseCustomAction"

#End Region

#Region "Construction"

      ''' <summary>
      ''' The base constructor runs first, so Platform is available to later calls; the platform
      ''' argument is also used directly here to register the shape action.
      ''' </summary>
      Public Sub New(platform As IPUIPlatform)
         MyBase.New(platform)
         ' Adds a "Configure..." action to SmartSenseModule shapes, handled by
         ' OnConfigureResource; 500 is passed as given.
         platform.RegisterObjectAction(GetType(SmartSenseModule), New Model.Shapes.ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))
      End Sub

#End Region

#Region "Implementation of CustomizeResourceManager"
      ''' <inheritdoc />
      Public Overrides Sub CustomizeResourceTree(treeManager As IPResourceConfigurationManager, projectManager As ProjectManager)
         ' When the device platform lacks the SmartSense module template, the method returns
         ' before registering anything, so no SmartSense nodes, setup methods or delete checks
         ' exist for that project.
         If Not Platform.Application.DevicePlatform.SupportsRequirement("Template:SmartSenseModule") Then
            Return
         End If

         ' Records whether notifications were already suspended, so the Finally block resumes them
         ' only if this call did the suspending and an outer suspension is left in place.
         Dim needToResume As Boolean = False

         ' Setup methods and the delete handler are registered before any SmartSense node is
         ' created below.
         RegisterSetupMethods(treeManager)
         RegisterEventHandlers(treeManager)

         Try
            If projectManager IsNot Nothing AndAlso projectManager.Project IsNot Nothing Then
               needToResume = projectManager.Project.ChangeNotificationsSuspended
               projectManager.Project.SuspendChangeNotifications()
            End If

            ' Without a common resource in the project, the whole SmartSense branch is skipped and
            ' only the registrations above remain.
            Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(projectManager.Project.ResourceManager)

            If commonResource IsNot Nothing Then
               Dim ssGroup As New SmartSenseDisplayableGroup(treeManager, commonResource)

               treeManager.DisplayableObjects.Add(ssGroup)

               ' Lists the project's module resources, using the surrogate type the platform
               ' resolves for SmartSenseModuleResource.
               Dim devicesGroup As New IPDisplayableResourceGroup(ssGroup, "Devices", Platform.ResolveSurrogateType(Of SmartSenseModuleResource)(), projectManager.Project.ResourceManager)

               ssGroup.DisplayableObjects.Add(devicesGroup)

               ' The device platform is cast to IPPlatform so its device template can be queried;
               ' a template without the module component yields Nothing, and then the Devices
               ' group keeps its default add settings.
               Dim moduleComponent As ISmartSenseModuleComponent = CType(CType(Platform.Application.DevicePlatform, Model.Platforms.IP.IPPlatform).DeviceTemplate.GetComponent(GetType(ISmartSenseModuleComponent)), ISmartSenseModuleComponent)

               If moduleComponent IsNot Nothing Then
                  If moduleComponent.HasInternalModule Then
                     ' An internal module is created as an inactive resource at the component's
                     ' MinimumIndex, given the component's internal model type and a MAC address
                     ' of 0, and then saved.
                     Dim internalModule As SmartSenseModuleResource = CType(Platform.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(Platform.ResolveSurrogateType(Of SmartSenseModuleResource)(), moduleComponent.MinimumIndex), SmartSenseModuleResource)

                     internalModule.ModelType.Value = CType(moduleComponent.InternalModelType, SmartSenseModelType)
                     internalModule.MacAddress.Value = 0

                     internalModule.Save()
                  End If

                  ' When the device has only an internal module, both single and multiple add are
                  ' turned off, so the user cannot add further devices.
                  devicesGroup.SupportsAdd = Not moduleComponent.InternalOnly
                  devicesGroup.SupportsAddMultiple = Not moduleComponent.InternalOnly
               End If

               Dim configurationsGroup As New IPDisplayableResourceGroup(ssGroup, "Configurations", Platform.ResolveSurrogateType(Of SmartSenseConfigurationResource)(), projectManager.Project.ResourceManager)
               ' The group's type is abstract: configurations come from the typed add actions (Add Simple Configuration).
               configurationsGroup.SupportsAdd = False

               ssGroup.DisplayableObjects.Add(configurationsGroup)

               ' Wraps the common resource itself; the setup method registered for
               ' SmartSenseCommonResource fills this node with its Values, Group Definitions and
               ' Custom Actions groups.
               Dim resourcesNode As New PropertyContainerDisplayableObject(ssGroup, commonResource, False)

               resourcesNode.SetDisplayName("Resources")
               ssGroup.DisplayableObjects.Add(resourcesNode)
            End If
         Finally
            ' Uses the same null checks as the suspend step, so notifications are resumed only
            ' where they could have been suspended.
            If projectManager IsNot Nothing AndAlso projectManager.Project IsNot Nothing AndAlso Not needToResume Then
               projectManager.Project.ResumeChangeNotifications()
            End If
         End Try
      End Sub

      ''' <inheritdoc />
      Public Overrides Sub OnResourceTreeValidationBegin(treeManager As IPResourceConfigurationManager)
         ' Compiles the SmartSense configuration before tree validation starts; the
         ' null-conditional call skips compiling when the common resource has no compilation
         ' manager.
         Dim commonResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(treeManager.Application.ProjectManager.Project.ResourceManager)
         If commonResource IsNot Nothing Then
            commonResource.ConfigurationCompilationManager?.CompileConfiguration()
         End If
      End Sub

      ''' <summary>
      ''' Handles adding group definitions of a given type.
      ''' </summary>
      ''' <param name="action"> The executing action. </param>
      ''' <param name="obj">    The object on which the action was executed. </param>
      Private Sub OnAddSmartSenseGroupDefinition(action As DisplayableObjectAction, obj As IDisplayableObject)
         ' obj is the "Group Definitions" node, whose parent is the Resources node that wraps the
         ' common resource; any other placement leaves the manager Nothing and the action does
         ' nothing.
         Dim commonResource As SmartSenseCommonResource = Nothing
         Dim groupDefinitionManager As SmartSenseGroupDefinitionManager = Nothing
         Dim groupDefinition As SmartSenseGroupDefinition = Nothing

         If TypeOf (If(obj IsNot Nothing, obj.Parent, Nothing)) Is PropertyContainerDisplayableObject Then
            commonResource = TryCast(CType(obj.Parent, PropertyContainerDisplayableObject).Container, SmartSenseCommonResource)

            If commonResource IsNot Nothing Then
               groupDefinitionManager = commonResource.GroupDefinitionManager
            End If
         End If

         If groupDefinitionManager IsNot Nothing Then
            ' The action key picks the definition subtype; a key not handled here throws instead
            ' of being ignored.
            Select Case action.Key
               Case AddSmartSenseLightGroupDefinitionActionKey
                  groupDefinition = groupDefinitionManager.CreateGroupDefinition(GetType(SmartSenseLightGroupDefinition))

               Case AddSmartSenseSunblindGroupDefinitionActionKey
                  groupDefinition = groupDefinitionManager.CreateGroupDefinition(GetType(SmartSenseSunblindGroupDefinition))

               Case Else
                  Throw New NotImplementedException($"Action {action.Key} not implemented yet")
            End Select

            ' Selects the last child node, because the new definition is taken to be appended at
            ' the end of the collection shown by this node.
            If groupDefinition IsNot Nothing AndAlso obj.DisplayableObjects.Count > 0 Then
               obj.TreeManager.RequestSelection(obj.DisplayableObjects(obj.DisplayableObjects.Count - 1))
            End If
         End If
      End Sub

      Private Sub OnConfigureResource(action As Model.ObjectActionInfo, obj As Object)
         ' Follows the limited resource's index property to its resource; DirectCast throws if obj
         ' is not an ILimitedResource or if the resource is of another type.
         Dim resource As AdvancedConfigurableResource = DirectCast(DirectCast(obj, Model.Shapes.Blocks.ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)

         ' With a resource assigned, its own configuration opens; otherwise the configuration for
         ' the resource type is shown instead.
         If resource IsNot Nothing Then
            Platform.ShowResourceConfiguration(resource)
         Else
            Platform.ShowResourceConfiguration(DirectCast(obj, Model.Shapes.Blocks.ILimitedResource).ResourceType)
         End If
      End Sub

      ''' <summary>
      ''' Each mapping pairs a surrogate-resolved SmartSense type with the method that prepares
      ''' nodes of that type; being overridable, a derived extension can replace the set.
      ''' </summary>
      Protected Overridable Sub RegisterSetupMethods(treeManager As IPResourceConfigurationManager)
         treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseCommonResource)(), AddressOf SetupSmartSenseCommonResourceObject)
         treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseModuleResource)(), AddressOf SetupSmartSenseModuleResourceObject)
         treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseValue)(), AddressOf SetupSmartSenseValueObject)
         treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseCustomAction)(), AddressOf SetupSmartSenseCustomAction)
         treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseObjectResource)(), AddressOf SetupSmartSenseObjectResource)
         treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseGroupDefinition)(), AddressOf SetupSmartSenseGroupDefinitionObject)
      End Sub

      ''' <summary>
      ''' Builds three child groups under the common resource node; in each, the generic add and
      ''' clear are disabled and remove is allowed, so new items come only from the typed actions
      ''' attached here.
      ''' </summary>
      Private Sub SetupSmartSenseCommonResourceObject(displayableContainer As PropertyContainerDisplayableObject)
         displayableContainer.Image = ResourceImageManager.GetResourceImage("Folder")
         Dim valuesGroup As SmartSenseDisplayableValueCollectionGroup

         ' The Values group is bound to the value manager's live collection, so values created by
         ' OnAddNewSmartSenseValue appear in it.
         valuesGroup = New SmartSenseDisplayableValueCollectionGroup(displayableContainer, "Values", DirectCast(displayableContainer.Container, SmartSenseCommonResource).ValueManager.Values)
         valuesGroup.Image = GplApplication.GetApplicationImage("SharedRegisters")
         valuesGroup.SupportsElementAdd = False
         valuesGroup.SupportsElementRemove = True
         valuesGroup.SupportsElementClear = False
         ' Both value actions share OnAddNewSmartSenseValue, which tells them apart by action key;
         ' BeginGroup is set only on the first one.
         valuesGroup.Actions.Add(New DisplayableObjectAction(AddSmartSenseNumericValueActionKey, "Add Numeric Value", GplApplication.GetApplicationImage("Registers"), AddressOf OnAddNewSmartSenseValue) With {.BeginGroup = True})
         valuesGroup.Actions.Add(New DisplayableObjectAction(AddSmartSenseEnumerationValueActionKey, "Add Enumeration Value", GplApplication.GetApplicationImage("Registers"), AddressOf OnAddNewSmartSenseValue))

         displayableContainer.DisplayableObjects.Add(valuesGroup)

         ' Bound to the group definition manager's collection; the two actions below both go to
         ' OnAddSmartSenseGroupDefinition and differ only by key and image.
         Dim groupDefinitionsGroup As New DisplayablePropertyContainerCollectionGroup(Of SmartSenseGroupDefinition)(displayableContainer, "Group Definitions", DirectCast(displayableContainer.Container, SmartSenseCommonResource).GroupDefinitionManager.GroupDefinitions)

         groupDefinitionsGroup.Image = GplApplication.GetApplicationImage("GroupDefinition")
         groupDefinitionsGroup.SupportsElementAdd = False
         groupDefinitionsGroup.SupportsElementRemove = True
         groupDefinitionsGroup.SupportsElementClear = False
         groupDefinitionsGroup.Actions.Add(New DisplayableObjectAction(AddSmartSenseLightGroupDefinitionActionKey, "Add Lights Definition", Shape.GetBlockImageWithResourceColorScheme("LightOutput"), AddressOf OnAddSmartSenseGroupDefinition))
         groupDefinitionsGroup.Actions.Add(New DisplayableObjectAction(AddSmartSenseSunblindGroupDefinitionActionKey, "Add Sunblinds Definition", Shape.GetBlockImageWithResourceColorScheme("SunblindOutput"), AddressOf OnAddSmartSenseGroupDefinition))
         displayableContainer.DisplayableObjects.Add(groupDefinitionsGroup)

         ' Bound to the custom action manager's collection, filled by
         ' OnAddNewSmartSenseCustomAction.
         Dim customActionsGroup As New DisplayablePropertyContainerCollectionGroup(Of SmartSenseCustomAction)(displayableContainer, "Custom Actions", DirectCast(displayableContainer.Container, SmartSenseCommonResource).CustomActionManager.CustomActions)

         customActionsGroup.Image = GplApplication.GetApplicationImage("CustomActions")
         customActionsGroup.SupportsElementAdd = False
         customActionsGroup.SupportsElementRemove = True
         customActionsGroup.SupportsElementClear = False

         customActionsGroup.Actions.Add(New DisplayableObjectAction(AddSmartSenseCustomActionActionKey, "Add Custom Action", GplApplication.GetApplicationImage("CustomAction"), AddressOf OnAddNewSmartSenseCustomAction) With {.BeginGroup = True})

         displayableContainer.DisplayableObjects.Add(customActionsGroup)
      End Sub

      ''' <summary>
      ''' The cast throws if the node's resource is not a SmartSenseModuleResource.
      ''' </summary>
      Private Sub SetupSmartSenseModuleResourceObject(displayableResource As DisplayableResource)
         Dim moduleResource As SmartSenseModuleResource = CType(displayableResource.Resource, SmartSenseModuleResource)

         ' Internal modules, such as the one CustomizeResourceTree creates, cannot be removed from
         ' the tree.
         displayableResource.SupportsRemove = Not moduleResource.IsInternal
      End Sub

      ''' <summary>
      ''' Every value node gets the registers image, but only collection elements wrapping a
      ''' SmartSenseValue have their removability set, taken from the value's IsRemovableByUser
      ''' flag.
      ''' </summary>
      Private Sub SetupSmartSenseValueObject(displayableObject As IDisplayableObject)
         Dim displayableValue As DisplayablePropertyContainerCollectionElement(Of SmartSenseValue) = TryCast(displayableObject, DisplayablePropertyContainerCollectionElement(Of SmartSenseValue))
         Dim targetValueHolder As SmartSenseValue = If(displayableValue Is Nothing, Nothing, TryCast(displayableValue.Container, SmartSenseValue))

         displayableObject.Image = GplApplication.GetApplicationImage("Registers")

         If displayableValue IsNot Nothing AndAlso targetValueHolder IsNot Nothing Then
            displayableValue.SupportsRemove = targetValueHolder.IsRemovableByUser
         End If
      End Sub

      ''' <summary>
      ''' Custom action nodes, when they are collection elements, are always removable; the image is
      ''' set for any node passed in.
      ''' </summary>
      Private Sub SetupSmartSenseCustomAction(displayableObject As IDisplayableObject)
         Dim displayableItem As DisplayablePropertyContainerCollectionElement(Of SmartSenseCustomAction) = TryCast(displayableObject, DisplayablePropertyContainerCollectionElement(Of SmartSenseCustomAction))

         displayableObject.Image = GplApplication.GetApplicationImage("CustomAction")

         If displayableItem IsNot Nothing Then
            displayableItem.SupportsRemove = True
         End If
      End Sub

      ''' <summary>
      ''' Lets the tree offer a format change on SmartSense object resources.
      ''' </summary>
      Private Sub SetupSmartSenseObjectResource(displayableResource As DisplayableResource)
         displayableResource.SupportsChangeFormat = True
      End Sub

      ''' <summary>
      ''' Picks the node image from the definition subtype: lights and sunblinds get their block
      ''' images, any other subtype or a missing container gets no image; collection elements are
      ''' always removable.
      ''' </summary>
      Private Sub SetupSmartSenseGroupDefinitionObject(displayableObject As IDisplayableObject)
         Dim displayableValueHolder As DisplayablePropertyContainerCollectionElement(Of SmartSenseGroupDefinition) = TryCast(displayableObject, DisplayablePropertyContainerCollectionElement(Of SmartSenseGroupDefinition))
         Dim targetValueHolder As SmartSenseGroupDefinition = If(displayableValueHolder Is Nothing, Nothing, TryCast(displayableValueHolder.Container, SmartSenseGroupDefinition))

         If displayableValueHolder IsNot Nothing Then
            Select Case True
               Case TypeOf targetValueHolder Is SmartSenseLightGroupDefinition
                  displayableObject.Image = Shape.GetBlockImageWithResourceColorScheme("LightOutput")

               Case TypeOf targetValueHolder Is SmartSenseSunblindGroupDefinition
                  displayableObject.Image = Shape.GetBlockImageWithResourceColorScheme("SunblindOutput")

               Case Else
                  displayableObject.Image = Nothing
            End Select

            displayableValueHolder.SupportsRemove = True
         End If
      End Sub

#End Region

#Region "Implementation of GetLimitedResourceEditor"

      ''' <inheritdoc/>
      Public Overrides Function GetLimitedResourceEditor(resourceType As Type) As ILimitedResourceEditor
         ' Select Case compares Type values for equality, so only the exact
         ' SmartSenseModuleResource type gets the grid editor; derived or surrogate types and
         ' every other type get Nothing.
         Select Case resourceType
            Case GetType(SmartSenseModuleResource)
               Return New GridViewSmartSenseModuleResourceEditor(Platform.Application, resourceType)

            Case Else
               Return Nothing
         End Select
      End Function

#End Region

#Region "Implementation of RegisterDynamicUICustomizationHandlers"

      ''' <inheritdoc/>
      Public Overrides Sub RegisterDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)
         'Add a specialized handler for SmartSense module resource
         dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseModuleCustomizationHandler(dynamicUIControl))

         'Add a specialized handler for SmartSense values (numeric and enumerations)
         dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseValueCustomizationHandler(dynamicUIControl))

         'Add a specialized handler for SmartSense value holders to add link to add new SmartSense values and open the configuration of the value
         dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseValueHolderAddAndConfigureCustomizationHandler(dynamicUIControl))

         'Add a specialized handler for SmartSense enumeration values to add a configuration link
         dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseEnumValueConfigureLinkCustomizationHandler(dynamicUIControl))

         ' Adds the handler for SmartSense limits properties, the last of the five SmartSense UI
         ' handlers.
         dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseLimitsPropertiesCustomizationHandler(dynamicUIControl))
      End Sub

#End Region

#Region "Implementation of RegisterEventHandlers"

      ''' <summary>
      ''' Called on every CustomizeResourceTree run that passes the template check, so the tree
      ''' manager's delete actions are checked by this extension.
      ''' </summary>
      Private Sub RegisterEventHandlers(treeManager As IPResourceConfigurationManager)
         'Connect displayable object tree so we can perform checks before deleting resources
         AddHandler treeManager.ActionInvoking, AddressOf OnDisplayableObjectTreeManagerActionInvoking
      End Sub

      ''' <summary>
      ''' Acts only on the "Delete" action key; any other action passes through unchanged. A user
      ''' count above zero marks values, group definitions and custom actions as referenced, while
      ''' configurations are matched by index against each resource's Configuration value.
      ''' </summary>
      Private Sub OnDisplayableObjectTreeManagerActionInvoking(sender As Object, e As ActionInvokingEventArgs)
         'Check for delete action
         If e.Action.Key.Equals("Delete") Then
            'Get Smart-Sense entities from displayable object
            Dim targetEntity As List(Of ISmartSenseEntity) = GetSmartSenseEntitiesFromDisplayableObject(e.Object)

            ' If the deleted node and its subtree hold no SmartSense entity, the delete goes ahead
            ' with no prompt.
            If targetEntity.Count <> 0 Then
               Dim projectResources As ResourceManager = Platform.Application.ProjectManager.Project.ResourceManager
               Dim referencedEntity As New List(Of ISmartSenseEntity)
               ' Gathers every project resource that can point at a SmartSense configuration, used
               ' only for the configuration check below.
               Dim usersResources As List(Of ISmartSenseConfigurationResourceUser) = projectResources.GetResources(Of ISmartSenseConfigurationResourceUser)(True)
               Dim ssccrForDeletion As New List(Of ISmartSenseConfigurationResourceUser)

               'Check if entities are referenced and add them to collection of referenced entities
               For Each entity In targetEntity
                  Select Case True
                     Case TypeOf entity Is SmartSenseValue
                        If DirectCast(entity, SmartSenseValue).ValueUsers.Count > 0 Then
                           referencedEntity.Add(entity)
                        End If

                     Case TypeOf entity Is SmartSenseGroupDefinition
                        If DirectCast(entity, SmartSenseGroupDefinition).Users.Count > 0 Then
                           referencedEntity.Add(entity)
                        End If

                     Case TypeOf entity Is SmartSenseCustomAction
                        If DirectCast(entity, SmartSenseCustomAction).Users.Count > 0 Then
                           referencedEntity.Add(entity)
                        End If

                     Case TypeOf entity Is SmartSenseConfigurationResource
                        For Each usersResource In usersResources
                           ' A configuration is added once per matching user: with index 3 used by
                           ' two resources, it appears twice in referencedEntity and both users go
                           ' to ssccrForDeletion.
                           If DirectCast(entity, SmartSenseConfigurationResource).Index = usersResource.Configuration.Value Then
                              referencedEntity.Add(entity)
                              ssccrForDeletion.Add(usersResource)
                           End If
                        Next
                  End Select
               Next

               'Display message if there is at least one of the entities referenced. When called from ModuleManager and group definitions has been deleted,
               ' the delete is triggered twice (once by the datagridview, then by the treeview). In this case referencedEntity.Count >= 1 though 
               'there is no 'real' referenced entity anymore.
               If referencedEntity.Count <> 0 Then
                  ' Gathers the names of the users of each referenced entity; for configurations,
                  ' only users whose Configuration still equals the entity's index are named.
                  Dim sameReferences As New List(Of String)

                  'Get list of entities referencing the target one(s)
                  For Each entity In referencedEntity
                     Select Case True
                        Case TypeOf entity Is SmartSenseValue
                           For Each valueUser As ISmartSenseValueUser In DirectCast(entity, SmartSenseValue).ValueUsers
                              sameReferences.Add(valueUser.Name)
                           Next

                        Case TypeOf entity Is SmartSenseGroupDefinition
                           For Each groupdefinitionUser As ISmartSenseGroupDefinitionUser In DirectCast(entity, SmartSenseGroupDefinition).Users
                              sameReferences.Add(groupdefinitionUser.Name)
                           Next

                        Case TypeOf entity Is SmartSenseCustomAction
                           For Each customActionUser As ISmartSenseCustomActionUser In DirectCast(entity, SmartSenseCustomAction).Users
                              sameReferences.Add(customActionUser.Name)
                           Next

                        Case TypeOf entity Is SmartSenseConfigurationResource
                           For Each ssccr As ISmartSenseConfigurationResourceUser In ssccrForDeletion
                              If DirectCast(entity, SmartSenseConfigurationResource).Index = ssccr.Configuration.Value Then
                                 sameReferences.Add(ssccr.Name)
                              End If
                           Next
                     End Select
                  Next

                  ' Builds the message pieces from the counts; for one value "A" used by "B" and
                  ' "C", the text reads "The object 'A' is referenced by 'B', ...:" followed by
                  ' the OK and Cancel lines, with "object" singular because one entity was
                  ' targeted.
                  Dim plurialInObject As String = $"{If(referencedEntity.Count > 1, "Some", "The")}"
                  Dim plurialOfObject As String = $"{If(referencedEntity.Count > 1, "s", "")}"
                  Dim namesInObject As String = $"{referencedEntity(0).Name}"
                  Dim namesInObjectAnd As String = $"{If(referencedEntity.Count > 1, ", ...", "")}"
                  Dim plurialVerb As String = $"{If(referencedEntity.Count > 1, "are", "is")}"
                  ' Only the first referenced entity and the first user are named; further ones
                  ' are shown as ", ...".
                  Dim namesInValueHolder As String = $"{sameReferences(0)}"
                  Dim namesInValueHolderAnd As String = $"{If(sameReferences.Count > 1, ", ...", "")}"
                  Dim plurialConfirmation As String = $"{If(targetEntity.Count > 1, "s", "")}"
                  Dim result As DialogResult

                  result = MessageBox.Show(String.Format("{0} object{1} '{2}'{3} {4} referenced by '{6}'{7}:{5}{5}     Click 'OK' to delete the object{8};{5}{5}     Click 'Cancel' to cancel the delete.", plurialInObject, plurialOfObject, namesInObject, namesInObjectAnd, plurialVerb, Environment.NewLine, namesInValueHolder, namesInValueHolderAnd, plurialConfirmation), ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)

                  ' On OK, only configuration users are changed, their Configuration reset to -1
                  ' so they no longer match the deleted configuration; users of values, group
                  ' definitions and custom actions are not touched here, and the delete proceeds.
                  If result = DialogResult.OK Then
                     For Each entity In ssccrForDeletion
                        'Set invalid index to force update
                        entity.Configuration.FastSetValue(-1)
                     Next
                  Else
                     'Cancel delete
                     e.Cancel = True
                  End If
               End If
            End If
         End If
      End Sub

      ''' <summary>
      ''' Recursively parse displayable object tree in order to get SmartSense entities.
      ''' </summary>
      Private Function GetSmartSenseEntitiesFromDisplayableObject(obj As IDisplayableObject) As List(Of ISmartSenseEntity)
         ' Walks depth-first: the node's own entity, if its container is one, comes first, then
         ' the entities of each child in order. For a group holding two value nodes, the result is
         ' those two values.
         Dim entities As New List(Of ISmartSenseEntity)

         'Get entity if it is the container itself
         If TypeOf obj Is PropertyContainerDisplayableObject AndAlso TypeOf CType(obj, PropertyContainerDisplayableObject).Container Is ISmartSenseEntity Then
            entities.Add(DirectCast(CType(obj, PropertyContainerDisplayableObject).Container, ISmartSenseEntity))
         End If

         'Get entities from sub-nodes
         For Each subObject In obj.DisplayableObjects
            Dim subEntities = GetSmartSenseEntitiesFromDisplayableObject(subObject)

            If subEntities.Count <> 0 Then
               entities.AddRange(subEntities)
            End If
         Next

         Return entities
      End Function

#End Region

#Region "Event Handlers"

      ''' <summary>
      ''' Handles adding value holder instances of a given type.
      ''' </summary>
      ''' <param name="action"> The executing action. </param>
      ''' <param name="obj">    The object on which the action was executed. </param>
      Private Sub OnAddNewSmartSenseValue(action As DisplayableObjectAction, obj As IDisplayableObject)
         ' obj is the "Values" node, whose parent is the Resources node wrapping the common
         ' resource; if not, no value is created.
         Dim commonResource As SmartSenseCommonResource = Nothing
         Dim valueManager As SmartSenseValueManager = Nothing
         Dim value As SmartSenseValue = Nothing

         If TypeOf (If(obj IsNot Nothing, obj.Parent, Nothing)) Is PropertyContainerDisplayableObject Then
            commonResource = TryCast(CType(obj.Parent, PropertyContainerDisplayableObject).Container, SmartSenseCommonResource)

            If commonResource IsNot Nothing Then
               valueManager = commonResource.ValueManager
            End If
         End If

         If valueManager IsNot Nothing Then
            ' The action key selects a numeric or enumeration value; any other key throws.
            Select Case action.Key
               Case AddSmartSenseNumericValueActionKey
                  value = valueManager.CreateValue(SmartSenseValueType.Numeric)

               Case AddSmartSenseEnumerationValueActionKey
                  value = valueManager.CreateValue(SmartSenseValueType.Enumeration)

               Case Else
                  Throw New NotImplementedException($"Action {action.Key} not implemented yet")
            End Select

            ' Selects the last child node, because the new value is taken to be appended at the
            ' end of the bound collection.
            If value IsNot Nothing AndAlso obj.DisplayableObjects.Count > 0 Then
               obj.TreeManager.RequestSelection(obj.DisplayableObjects(obj.DisplayableObjects.Count - 1))
            End If
         End If
      End Sub

      ''' <summary>
      ''' Handles adding custom actions.
      ''' </summary>
      ''' <param name="action"> The executing action. </param>
      ''' <param name="obj">    The object on which the action was executed. </param>
      Private Sub OnAddNewSmartSenseCustomAction(action As DisplayableObjectAction, obj As IDisplayableObject)
         ' obj is the "Custom Actions" node, found the same way as in the value and group
         ' definition handlers.
         Dim commonResource As SmartSenseCommonResource = Nothing
         Dim customActionManager As SmartSenseCustomActionManager = Nothing
         Dim item As SmartSenseCustomAction = Nothing

         If TypeOf (If(obj IsNot Nothing, obj.Parent, Nothing)) Is PropertyContainerDisplayableObject Then
            commonResource = TryCast(CType(obj.Parent, PropertyContainerDisplayableObject).Container, SmartSenseCommonResource)

            If commonResource IsNot Nothing Then
               customActionManager = commonResource.CustomActionManager
            End If
         End If

         If customActionManager IsNot Nothing Then
            Select Case action.Key
               Case AddSmartSenseCustomActionActionKey
                  ' Each new custom action is created with the default name "Custom Action".
                  item = customActionManager.CreateCustomAction("Custom Action")

               Case Else
                  Throw New NotImplementedException($"Action {action.Key} not implemented yet")
            End Select

            ' Selects the last child node so the newly added custom action is shown selected.
            If item IsNot Nothing AndAlso obj.DisplayableObjects.Count > 0 Then
               obj.TreeManager.RequestSelection(obj.DisplayableObjects(obj.DisplayableObjects.Count - 1))
            End If
         End If
      End Sub

#End Region

   End Class

End Namespace
