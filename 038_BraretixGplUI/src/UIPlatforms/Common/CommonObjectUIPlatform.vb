' Abstract base for a UI platform that builds menu actions for sending object commands (override,
' auto, set value, priority-array setup) to device resources, and for writing values to internal
' variables. Actions are built as trees of ObjectActionInfo and registered for shapes, blocks and
' collections, or added to Resources Viewer context menus. Each action has a query callback that
' decides whether it is offered and an apply callback that runs it. The query callbacks resolve
' the selection to resources through GetResourceFromObject and GetResources and then check command
' support and object type. The apply callbacks all hand off to ExecuteCommandOnObjects in the
' concrete platform, which supplies the device-specific checks and writes through the MustOverride
' members.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.SmartProperties
Imports Braretix.Gpl.UI.UIPlatforms.Common.ModuleResourceAssociation
Imports Braretix.Gpl.UI.UIPlatforms.Navigators.ResourceShapeFetchers
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers.Common
Imports System.Collections.Generic
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports System
Imports Braretix.Win.Forms
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.SmartProperties.Categories
Imports Braretix.Gpl.Model.Configuration.ParametersResources
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Namespace UIPlatforms.Common
    ''' <summary>
    ''' Common UI platform for handling module object commands
    ''' </summary>
    Public MustInherit Class CommonObjectUIPlatform
        Inherits UIPlatform

        ''' <summary>
        ''' Maps each block type to the group action that CreateObjectActionsOnObjectBlocks last
        ''' registered it with, so a block type is registered once per group.
        ''' </summary>
        Protected m_GroupCommands As Dictionary(Of Type, ObjectActionInfo)

        Protected MustOverride Function HasResourcePriorityArrayTable(ByVal resource As AdvancedConfigurableResource) As Boolean

        Protected MustOverride Sub ConfigureResourcePriorityArray(ByVal value As AdvancedConfigurableResource)

        ''' <summary>
        ''' Callers read Resources(0) of the result, so for a module-resource action it is expected
        ''' to yield at least one resource.
        ''' </summary>
        Protected MustOverride Function GetObjectResources(ByVal obj As Object, ByVal action As ModuleResourceActionInfo) As ObjectResourcesInfo

        ''' <summary>
        ''' May be called with Nothing when a selected item has no AdvancedConfigurableResource
        ''' behind it, so implementations decide what that case means.
        ''' </summary>
        Protected MustOverride Function SupportObjectCommand(ByVal resource As AdvancedConfigurableResource, ByVal command As ObjectCommand) As Boolean

        Protected MustOverride Function IsBinaryObjectType(ByVal value As AdvancedConfigurableResource) As Boolean

        Protected MustOverride Function IsMultiStateObjectType(ByVal value As AdvancedConfigurableResource) As Boolean

        ''' <summary>
        ''' Used both by the module-resource query callbacks and, through the resource check, by the
        ''' priority-array query.
        ''' </summary>
        Protected MustOverride Function IsRightResourceType(ByVal index As ModuleObjectCommandGroup, ByVal obj As Object) As Boolean

        ''' <summary>
        ''' Single sink for every apply callback; obj may be one item or a collection, and action
        ''' may be an object, module or context-menu action, which GetCommand and GetObjectType
        ''' unpack.
        ''' </summary>
        Protected MustOverride Sub ExecuteCommandOnObjects(ByVal obj As Object, ByVal action As ObjectActionInfo)

        Protected MustOverride Sub AddGroupCommands(ByVal group As ObjectActionInfo, ByVal index As ModuleObjectCommandGroup)

        Protected MustOverride Function IsStaticGroupCommands(ByVal index As ModuleObjectCommandGroup) As Boolean

        ''' <summary>
        ''' Receives the buffer built in SetInternalVariableValues, once per internal variable.
        ''' </summary>
        Protected MustOverride Sub WriteInternalVariable(ByVal data As Byte())

        ''' <summary>
        ''' Returning Nothing makes CreateObjectActionsOnObjectBlocks skip that enum value entirely.
        ''' </summary>
        Protected MustOverride Function GetGroupBlockType(ByVal value As ModuleObjectCommandGroup) As Type

        Public Sub New(ByVal application As GplApplication)
            MyBase.New(application)
            ' Created here so the dictionary exists before any registration method runs.
            m_GroupCommands = New Dictionary(Of Type, ObjectActionInfo)()
        End Sub

#Region "Resource Viewer Action"

        ''' <summary>
        ''' Adds one context-menu item per object type, keyed by command name plus type name, so one
        ''' command can appear as several entries filtered by type at query time.
        ''' </summary>
        Protected Sub CreateResourceViewerObjectAction(ByVal viewer As ResourceViewers.ResourceViewGrid, ByVal command As ObjectCommand)
            Dim displayName As String = GetCommandDisplayName(command)
            Dim objectTypes As ObjectTypes()
            Select Case command
                ' The Auto commands are offered once for any value-type object. Every other
                ' command gets separate Analog, Binary and MultiState items, for example
                ' "SetValueAnalog", "SetValueBinary" and "SetValueMultiState".
                Case ObjectCommand.Auto, ObjectCommand.EmergencyAuto
                    objectTypes = New ObjectTypes() {UIPlatforms.ObjectTypes.ObjectValueType}
                Case Else
                    objectTypes = New ObjectTypes() {UIPlatforms.ObjectTypes.Analog, UIPlatforms.ObjectTypes.Binary, UIPlatforms.ObjectTypes.MultiState}
            End Select
            For Each objectType As ObjectTypes In objectTypes
                viewer.AddContextMenuObjectCommandItem(command.ToString() & objectType.ToString(), displayName, 10, True, True, New ResourceViewGridActionCallBack(AddressOf OnApplyObjectCommandOnViewer), New ResourceViewGridActionQueryCallBack(AddressOf OnQueryObjectCommandOnViewer), command, objectType)
            Next
        End Sub

        ''' <summary>
        ''' Reads the enum field's DescriptionAttribute and takes the first one, so every command
        ''' passed here must carry a Description attribute.
        ''' </summary>
        Private Function GetCommandDisplayName(ByVal command As ObjectCommand) As String
            Dim atts As System.ComponentModel.DescriptionAttribute() = _
                DirectCast(System.Attribute.GetCustomAttributes(command.[GetType]().GetField(command.ToString()), GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute())
            Return atts(0).Description
        End Function

#End Region

#Region "Module Object Commands"

        ''' <summary>
        ''' Create default actions used to set values/toggle on objects on unique blocks
        ''' </summary>
        Protected Overridable Sub CreateObjectActionsOnObjectBlocks(ByVal groupname As String)
            ' This first group, registered for collections, holds the generic command items. The
            ' second group built below has the same name and is registered for collections and for
            ' each block type.
            CreateObjectCommands(groupname, GetType(IEnumerable))
            ' Set Value for internal variables is registered for both collections and single
            ' InternalVariable objects, and it shows only when every selected item resolves to an
            ' internal variable resource.
            Dim setvalueaction As ShapeActionInfo = New ObjectResourceActionInfo(ObjectCommand.SetValue, UIPlatforms.ObjectTypes.ObjectValueType, Nothing, New ObjectActionCallback(AddressOf OnInternalVariableSetValues), String.Empty, 600, New ObjectActionQueryCallback(AddressOf OnQueryInternalVariableSetValues))
            RegisterObjectAction(New System.Type() {GetType(IEnumerable), GetType(InternalVariable)}, setvalueaction)
            'Create the group action that holds the module object commands
            Dim parentmodulecommand As ObjectActionInfo = New ShapeActionInfo(groupname, Nothing, Nothing, String.Empty, 400, Nothing)
            RegisterObjectAction(GetType(IEnumerable), parentmodulecommand)
            'Register an action for each module 
            For Each item As Object In System.[Enum].GetValues(GetType(ModuleObjectCommandGroup))
                Dim _block As Type = GetGroupBlockType(CType(item, ModuleObjectCommandGroup))
                If _block IsNot Nothing Then
                    ' Several enum values may map to the same block type, and they then share its
                    ' group, so each call registers each block type only once.
                    If Not m_GroupCommands.ContainsKey(_block) OrElse m_GroupCommands(_block) IsNot parentmodulecommand Then
                        m_GroupCommands(_block) = parentmodulecommand
                        RegisterObjectAction(_block, parentmodulecommand)
                    End If
                    ' Static group commands are added to the shared group for every enum value
                    ' that maps to a block, even when the block type was already registered.
                    AddStaticModuleGroupCommands(parentmodulecommand, CType(item, ModuleObjectCommandGroup))
                End If
            Next item
        End Sub

        ''' <summary>
        ''' Create the object commands group and register it for the given type
        ''' </summary>
        Protected Function CreateObjectCommands(ByVal groupname As String, ByVal registeringType As Type) As ObjectActionInfo
            'Create the group action that holds the module object commands
            Dim parentmodulecommand As ObjectActionInfo = New ShapeActionInfo(groupname, Nothing, Nothing, String.Empty, 400, Nothing)
            ' The group is registered before its sub-actions are added, so whatever holds the
            ' registration sees the sub-actions added afterwards.
            RegisterObjectAction(registeringType, parentmodulecommand)

            ' The six commands yield 2 + 4 × 3 = 14 sub-actions, because Auto and EmergencyAuto
            ' each add one value-type item and the other four add three typed items. The
            ' priority-array item below makes 15.
            For Each command As ObjectCommand In New ObjectCommand() {ObjectCommand.EmergencyOverride, ObjectCommand.EmergencyAuto, ObjectCommand.[Override], ObjectCommand.CommandableOverride, ObjectCommand.Auto, ObjectCommand.SetValue}
                Dim objectTypes As ObjectTypes()
                Select Case command
                    Case ObjectCommand.Auto, ObjectCommand.EmergencyAuto
                        objectTypes = New ObjectTypes() {UIPlatforms.ObjectTypes.ObjectValueType}
                    Case Else
                        objectTypes = New ObjectTypes() {UIPlatforms.ObjectTypes.Analog, UIPlatforms.ObjectTypes.Binary, UIPlatforms.ObjectTypes.MultiState}
                End Select
                For Each objectType As ObjectTypes In objectTypes
                    parentmodulecommand.SubActions.Add(New ObjectResourceActionInfo(command, objectType, Nothing, New ObjectActionCallback(AddressOf OnApplyObjectCommandOnShapes), String.Empty, 400, New ObjectActionQueryCallback(AddressOf OnQueryObjectCommandOnShapes)))
                Next
            Next

            'assign priority array
            parentmodulecommand.SubActions.Add(New ObjectResourceActionInfo(ObjectCommand.ConfigurePriorityArray, UIPlatforms.ObjectTypes.ObjectValueType, Nothing, _
            New ObjectActionCallback(AddressOf OnConfigureObjectResourcePriorityArray), String.Empty, 300, _
            New ObjectActionQueryCallback(AddressOf OnQueryObjectResourcePriorityArray)) With {.BeginGroup = True})
            Return parentmodulecommand
        End Function

        Protected Function AddStaticModuleGroupCommands(ByVal actionOwner As ObjectActionInfo, ByVal group As ModuleObjectCommandGroup) As ObjectActionInfo
            Dim groupaction As ObjectActionInfo = Nothing
            ' Non-static groups get nothing here, and Nothing is returned, so callers must expect
            ' a null result.
            If IsStaticGroupCommands(group) Then
                ' GetGroup returns actionOwner itself when the enum value has no display name, so
                ' the commands then land directly in the owner.
                groupaction = GetGroup(actionOwner, group)
                AddGroupCommands(groupaction, group)
            End If
            Return groupaction
        End Function

        Protected Function OnQueryObjectCommandOnViewer(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrappers As ResourceWrapper()) As Boolean
            ' Commands go to the live device, so nothing is offered while it is offline.
            If Application.DevicePlatform.DeviceIsOnline = False Then
                Return False
            End If
            Dim objaction As ContextMenuToolObjectCommandActionInfo = TryCast(action, ContextMenuToolObjectCommandActionInfo)
            If objaction Is Nothing Then
                Return False
            End If
            ' Both checks must pass: every selected resource must support the command, and all of
            ' them must be of the item's object type.
            Return IsObjectCommandSupported(resourceWrappers, objaction.Command) AndAlso DoObjectTypeMatch(resourceWrappers, objaction.ObjectType)
        End Function

        ''' <summary>
        ''' Shape actions skip the online check that the viewer and module-resource queries make.
        ''' </summary>
        Protected Overridable Function OnQueryObjectCommandOnShapes(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            Dim objaction As ObjectResourceActionInfo = TryCast(action, ObjectResourceActionInfo)
            If objaction Is Nothing Then
                Return False
            End If
            Return IsObjectCommandSupported(obj, objaction.Command) AndAlso DoObjectTypeMatch(obj, objaction.ObjectType)
        End Function

        Protected Function OnQueryObjects(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' ObjectCommand.None asks the platform only whether each object can take commands at
            ' all, not whether it supports a specific one.
            Return IsObjectCommandSupported(obj, ObjectCommand.None)
        End Function

        Protected Overridable Function OnQueryObjectCommandOnModuleResource(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            Dim moduleobjectaction As ModuleResourceActionInfo = TryCast(action, ModuleResourceActionInfo)
            If moduleobjectaction Is Nothing Then
                Return False
            End If
            Return Application.DevicePlatform.DeviceIsOnline AndAlso IsRightResourceType(moduleobjectaction.Module, obj)
        End Function


        Protected Function OnQueryObjectResourcePriorityArray(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' Only single ILimitedResource objects qualify, so a multi-selection collection never
            ' offers priority-array configuration here.
            If Not (TypeOf obj Is ILimitedResource) Then
                Return False
            End If
            If TypeOf action Is ModuleResourceActionInfo Then
                ' For module actions the table check uses the first resource that
                ' GetObjectResources yields for the object.
                Return IsRightResourceType(DirectCast(action, ModuleResourceActionInfo).Module, obj) AndAlso HasResourcePriorityArrayTable(GetObjectResources(obj, DirectCast(action, ModuleResourceActionInfo)).Resources(0))
            End If
            ' Otherwise the decision rests on the resource behind the object's index property,
            ' which must be an AdvancedConfigurableResource for the cast to succeed.
            Return SupportObjectCommand(DirectCast(DirectCast(obj, ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource), ObjectCommand.ConfigurePriorityArray)

        End Function

        Protected Sub OnConfigureObjectResourcePriorityArray(ByVal action As ObjectActionInfo, ByVal obj As Object)
            If Not (TypeOf obj Is ILimitedResource) Then
                Return
            End If
            ' Mirrors OnQueryObjectResourcePriorityArray: the index-property resource by default,
            ' replaced by the first module resource for module actions.
            Dim resource As AdvancedConfigurableResource = DirectCast(DirectCast(obj, ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)
            If TypeOf action Is ModuleResourceActionInfo Then
                resource = GetObjectResources(obj, DirectCast(action, ModuleResourceActionInfo)).Resources(0)
            End If
            ConfigureResourcePriorityArray(resource)
        End Sub

        Protected Function GetObjectType(ByVal action As ObjectActionInfo) As ObjectTypes
            ' Select Case True takes the first matching TypeOf case. Actions with no object type,
            ' including module-resource actions, count as ObjectValueType.
            Select Case True
                Case TypeOf action Is ObjectResourceActionInfo
                    Return (TryCast(action, ObjectResourceActionInfo)).ObjectType
                Case TypeOf action Is ContextMenuToolObjectCommandActionInfo
                    Return (TryCast(action, ContextMenuToolObjectCommandActionInfo)).ObjectType
                Case Else
                    Return UIPlatforms.ObjectTypes.ObjectValueType
            End Select
        End Function

        Protected Function GetCommand(ByVal action As ObjectActionInfo) As ObjectCommand
            ' Actions of other kinds yield ObjectCommand.None, the same value OnQueryObjects uses
            ' for a support-only check.
            Select Case True
                Case TypeOf action Is ModuleResourceActionInfo
                    Return (TryCast(action, ModuleResourceActionInfo)).Command
                Case TypeOf action Is ObjectResourceActionInfo
                    Return (TryCast(action, ObjectResourceActionInfo)).Command
                Case TypeOf action Is ContextMenuToolObjectCommandActionInfo
                    Return (TryCast(action, ContextMenuToolObjectCommandActionInfo)).Command
                Case Else
                    Return ObjectCommand.None
            End Select
        End Function

        Protected Function IsObjectCommandSupported(ByVal obj As Object, ByVal command As ObjectCommand) As Boolean
            ' For a collection every item must pass, so an empty collection passes. Items that do
            ' not resolve to an AdvancedConfigurableResource reach SupportObjectCommand as
            ' Nothing.
            If TypeOf obj Is System.Collections.IEnumerable Then
                For Each item As Object In DirectCast(obj, IEnumerable)
                    Dim resource As AdvancedConfigurableResource = TryCast(GetResourceFromObject(item), AdvancedConfigurableResource)
                    If Not SupportObjectCommand(resource, command) Then
                        Return False
                    End If
                Next
                Return True
            End If
            Return SupportObjectCommand(TryCast(GetResourceFromObject(obj), AdvancedConfigurableResource), command)
        End Function

        Protected Function IsObjectValueType(ByVal resource As AdvancedConfigurableResource) As Boolean
            ' With the default IsAnalogObjectType, which is true whenever the other two are false,
            ' this is true for any resource. It narrows only if IsAnalogObjectType is overridden.
            Return IsAnalogObjectType(resource) OrElse IsBinaryObjectType(resource) OrElse _
            IsMultiStateObjectType(resource)
        End Function

        Protected Function DoObjectTypeMatch(ByVal obj As Object, ByVal value As ObjectTypes) As Boolean
            ' Only items resolving to AdvancedConfigurableResource are checked; other items are
            ' dropped here rather than failing the match.
            Dim resourcesinfo As ObjectResourcesInfo = GetResources(Of AdvancedConfigurableResource)(obj)
            For Each resource As AdvancedConfigurableResource In resourcesinfo.Resources
                ' Every resource must match. For example, two binary resources pass Binary, but
                ' one binary and one multistate resource fail it. Unknown type values always fail.
                Select Case value
                    Case UIPlatforms.ObjectTypes.Analog
                        If Not IsAnalogObjectType(resource) Then
                            Return False
                        End If
                    Case UIPlatforms.ObjectTypes.Binary
                        If Not IsBinaryObjectType(resource) Then
                            Return False
                        End If
                    Case UIPlatforms.ObjectTypes.MultiState
                        If Not IsMultiStateObjectType(resource) Then
                            Return False
                        End If
                    Case UIPlatforms.ObjectTypes.ObjectValueType
                        If Not IsObjectValueType(resource) Then
                            Return False
                        End If
                    Case Else
                        Return False
                End Select
            Next
            ' An empty resource list never matches, so an action needs at least one resource to
            ' appear.
            Return resourcesinfo.Resources.Count > 0
        End Function

        Protected Function GetResourceFromObject(ByVal obj As Object) As ResourceUsageInfo
            ' Checked in order: a resource itself, then a limited resource's index-property
            ' resource, then a viewer wrapper's resource. Anything else gives Nothing.
            If TypeOf obj Is ResourceUsageInfo Then
                Return CType(obj, ResourceUsageInfo)
            End If
            If TypeOf obj Is ILimitedResource Then
                Return CType(obj, ILimitedResource).IndexProperty.Resource
            End If
            If TypeOf obj Is ResourceWrapper Then
                Return CType(obj, ResourceWrapper).Resource
            End If
            Return Nothing
        End Function

        Protected Overridable Function IsAnalogObjectType(ByVal resource As AdvancedConfigurableResource) As Boolean
            ' Analog is the fallback category, meaning any resource that is neither binary nor
            ' multistate.
            Return Not IsBinaryObjectType(resource) AndAlso Not IsMultiStateObjectType(resource)
        End Function

        Protected Function IsRightResourceType(Of T As AdvancedConfigurableResource)(ByVal obj As Object) As Boolean
            Dim resourcesinfo As ObjectResourcesInfo = GetResources(Of T)(obj)
            ' For collections the match count must equal the item count, so every item must be a
            ' T. For example, three wrappers with two internal variables give 2 against 3 and
            ' fail. Enumerables that are neither arrays nor ICollection are compared against 1.
            If TypeOf obj Is IEnumerable Then
                Return resourcesinfo.Resources.Count > 0 AndAlso resourcesinfo.Resources.Count = If(TypeOf obj Is Array, DirectCast(obj, Array).Length, If(TypeOf obj Is ICollection, DirectCast(obj, ICollection).Count, 1))
            End If
            Return resourcesinfo.Resources.Count > 0
        End Function

        Protected Function GetResources(Of T)(ByVal obj As Object) As ObjectResourcesInfo
            Dim resourcesinfo As ObjectResourcesInfo = New ObjectResourcesInfo()
            ' A collection is searched one level deep, and items that do not resolve to a resource
            ' are skipped.
            If TypeOf obj Is IEnumerable Then
                For Each item As Object In DirectCast(obj, IEnumerable)
                    Dim resource As ResourceUsageInfo = GetResourceFromObject(item)
                    If resource IsNot Nothing Then
                        ' Matching resources are cast to AdvancedConfigurableResource, so T is
                        ' expected to be that type or one derived from it.
                        If resource.[GetType]() Is GetType(T) OrElse GetType(T).IsAssignableFrom(resource.[GetType]()) Then
                            resourcesinfo.Resources.Add(DirectCast(resource, AdvancedConfigurableResource))
                        End If
                    End If
                Next
                Return resourcesinfo
            End If
            ' A single object adds at most one resource, so callers test Resources.Count rather
            ' than a null result.
            Dim singleres As ResourceUsageInfo = GetResourceFromObject(obj)
            If singleres IsNot Nothing Then
                If singleres.[GetType]() Is GetType(T) OrElse GetType(T).IsAssignableFrom(singleres.[GetType]()) Then
                    resourcesinfo.Resources.Add(DirectCast(singleres, AdvancedConfigurableResource))
                End If
            End If
            Return resourcesinfo
        End Function

        Protected Sub OnApplyObjectCommandOnModuleResource(ByVal action As ObjectActionInfo, ByVal obj As Object)
            ExecuteCommandOnObjects(obj, action)
        End Sub

        Protected Sub OnApplyObjectCommandOnViewer(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrappers As ResourceWrapper())
            ' The wrapper array is passed on as the object, and the context-menu action as the
            ' action, so ExecuteCommandOnObjects sees viewer and shape selections the same way.
            ExecuteCommandOnObjects(resourceWrappers, action)
        End Sub

        Protected Sub OnApplyObjectCommandOnShapes(ByVal action As ObjectActionInfo, ByVal obj As Object)
            ExecuteCommandOnObjects(obj, action)
        End Sub

        Public Function GetRelationshipInfo(ByVal objectresource As AdvancedConfigurableResource, ByVal resourceOwner As AdvancedConfigurableResource) As String
            ' A resource that owns itself shows its bare name. Otherwise the result reads like
            ' "Pump1's Speed object".
            If objectresource Is resourceOwner Then
                Return objectresource.Name
            End If
            Return String.Format("{0}'s {1} object", resourceOwner.Name, objectresource.Name)
        End Function

        ''' <summary>
        ''' Create group for shape's object command
        ''' </summary>
        Private Function GetGroup(ByVal parent As ObjectActionInfo, ByVal item As ModuleObjectCommandGroup) As ObjectActionInfo
            '-- Create the group, or use the parent when the group has no display name
            Dim groupname As String = GetGroupDisplayName(item)
            ' An enum value without GroupDisplayNameAttribute gets no submenu. Otherwise each call
            ' adds a new submenu to the parent.
            If String.IsNullOrEmpty(groupname) Then
                Return parent
            End If
            Return AddSubmenu(parent, New ShapeActionInfo(groupname, Nothing, Nothing, String.Empty, 400, Nothing))
        End Function

        ''' <summary>
        ''' Retrieve module object command display name 
        ''' </summary>
        Private Function GetGroupDisplayName(ByVal index As ModuleObjectCommandGroup) As String
            Dim atts As GroupDisplayNameAttribute() = _
                DirectCast(System.Attribute.GetCustomAttributes(GetType(ModuleObjectCommandGroup).GetField(index.ToString()), GetType(GroupDisplayNameAttribute)), GroupDisplayNameAttribute())

            ' An empty string signals "no attribute", which GetGroup treats as "no submenu".
            If atts.Length > 0 Then
                Return atts(0).DisplayName
            End If
            Return String.Empty
        End Function

        Protected Function TryGetAssocietedEnumItem(ByVal value As ModuleObjectCommandGroup, ByRef item As Object) As Boolean
            Dim atts As UIPlatforms.GroupEnumItemAttribute() = _
                DirectCast(System.Attribute.GetCustomAttributes(GetType(ModuleObjectCommandGroup).GetField(value.ToString()), GetType(UIPlatforms.GroupEnumItemAttribute)), UIPlatforms.GroupEnumItemAttribute())
            ' When no attribute is present, item is left as the caller passed it.
            If atts.Length > 0 Then
                item = atts(0).Enumitem
                Return True
            End If
            Return False
        End Function

        Protected Function AddSubmenu(ByVal parent As ObjectActionInfo, ByVal value As ObjectActionInfo) As ObjectActionInfo
            ' Returns the child, not the parent, so callers can add sub-actions to it directly.
            parent.SubActions.Add(value)
            Return value
        End Function


        Protected Function OnQueryInternalVariableSetValues(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' Offered only online, and only when every selected item is an internal variable (see
            ' IsRightResourceType).
            Return Application.DevicePlatform.DeviceIsOnline AndAlso IsRightResourceType(Of InternalVariableResource)(obj)
        End Function

        Protected Function OnQueryInternalVariableSetValueOnViewer(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrapper As ResourceWrapper()) As Boolean
            Return Application.DevicePlatform.DeviceIsOnline AndAlso IsRightResourceType(Of InternalVariableResource)(resourceWrapper)
        End Function

        Protected Function OnInternalVariableSetValueOnViewer(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrapper As ResourceWrapper()) As Boolean
            ' The action argument is not used by OnInternalVariableSetValues, so Nothing is
            ' passed.
            OnInternalVariableSetValues(Nothing, resourceWrapper)
        End Function

        Protected Sub OnInternalVariableSetValues(ByVal action As ObjectActionInfo, ByVal obj As Object)
            SetInternalVariableValues(GetResources(Of InternalVariableResource)(obj))
        End Sub

        Protected Sub SetInternalVariableValues(ByVal info As ObjectResourcesInfo)
            ' The first resource's current value is passed to the dialog, so the list must hold at
            ' least one resource.
            Dim resource As InternalVariableResource = DirectCast(info.Resources(0), InternalVariableResource)
            Dim enteredValue As Single = Nothing
            Dim data As Byte()
            ' The dialog is shown once, and the same value then goes to every selected variable.
            ' Cancelling writes nothing.
            If Braretix.Win.Forms.InputDialog.GetData(Of Single)("Enter Value", "Value:", enteredValue, resource.Value.Value, True) Then
                data = BinaryConverter.GetBytes(enteredValue)
                For Each _resource As InternalVariableResource In info.Resources
                    resource = _resource
                    ' New Byte(10) gives 11 bytes, indexes 0 to 10. The resource index is written
                    ' little-endian from offset 1 and the entered value's bytes from offset 7.
                    Dim rawData As Byte() = New Byte(10) {}
                    BinaryConverter.PutBytes(resource.Index, rawData, 1, Endianness.LittleEndian)
                    rawData(6) = 1 'write value 
                    Array.Copy(data, 0, rawData, 7, data.Length)
                    ' The device write comes before the local value is updated and saved, once per
                    ' variable.
                    WriteInternalVariable(rawData)
                    resource.Value.Value = enteredValue
                    resource.Value.Save()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Registers the viewer in the Resources Viewer with a "Configure..." item in its context
        ''' menu that opens the resource tree on the selected resource (a viewer that has its own
        ''' Configure item keeps it).
        ''' </summary>
        Protected Sub RegisterResourceViewer(ByVal viewer As ResourceViewers.ResourceViewGrid)
            ' The query lambda returns True, so the Configure item is offered for any selection,
            ' online or not.
            viewer.AddContextMenuItem("Configure", "Configure...", 0, False, False, AddressOf ShowResourceConfigurationFromViewer, Function(action, resourceWrapper) True)
            Application.ResourcesViewer.RegisterResourceViewer(viewer)
        End Sub

        Protected Overridable Sub ShowResourceConfigurationFromViewer(ByVal action As ContextMenuToolActionInfo, ByVal resourceWrapper As ResourceWrapper())
            ' With nothing selected, the configuration opens without a target.
            If resourceWrapper Is Nothing OrElse resourceWrapper.Length = 0 Then
                ShowResourceConfiguration()
                Return
            End If
            ' Only the first selected resource is opened, even when several are selected.
            ShowResourceConfiguration(New AdvancedConfigurableResource() {DirectCast(resourceWrapper(0).Resource, AdvancedConfigurableResource)})
        End Sub

#End Region

#Region "Common Object Creation behavior "

        Protected Sub RegisterShapeTypesMultipleCreationCommand(ByVal displayableObjects As IEnumerable(Of IDisplayableObject))
            ' Depth-first walk over the whole tree; children are visited whether or not their
            ' parent is a resource group.
            For Each obj As IDisplayableObject In displayableObjects
                If TypeOf obj Is DisplayableResourceGroup Then
                    TryRegisterShapeAssociatedWithResourceType(DirectCast(obj, DisplayableResourceGroup))
                End If
                If obj.DisplayableObjects.Count > 0 Then
                    RegisterShapeTypesMultipleCreationCommand(obj.DisplayableObjects)
                End If
            Next obj
        End Sub

        Protected Overridable Function TryRegisterShapeAssociatedWithResourceType(ByVal group As DisplayableResourceGroup) As Boolean
            Dim resourcetype As Type = group.ResourceType
            ' Groups without a resource type, or that do not allow adding several at once, get no
            ' creation command.
            If resourcetype Is Nothing OrElse Not group.SupportsAddMultiple Then
                Return False
            End If
            ' Substitutes the device platform's type for the group's declared type before
            ' registering the shape.
            resourcetype = Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, resourcetype)
            Return RegisterResourceAssociatedShapeTypeForCreatingShapeWithOptions(resourcetype)
        End Function

#End Region

#Region "ObjectAction on Blocks"

        Protected Function OnQueryBlocks(ByVal action As ObjectActionInfo, ByVal obj As Object, ByVal typeReferences As Type()) As Boolean
            If Application.DevicePlatform.DeviceIsOnline = False Then
                Return False
            End If
            ' BlockTypeMatch returns a boxed Boolean, which CBool unboxes.
            Return CBool(BlockTypeMatch(obj, typeReferences))
        End Function

        Protected Function BlockTypeMatch(ByVal obj As Object, ByVal typeReferences As Type()) As Object
            Select Case True
                ' A single block must be one of the referenced types or derive from one. Anything
                ' that is neither a block nor a collection fails.
                Case TypeOf obj Is Block
                    Return IsTypeReferenced(obj.[GetType](), typeReferences)
                Case TypeOf obj Is IEnumerable
                    ' Nested collections are checked recursively, and every element must match. An
                    ' empty collection falls through to True.
                    For Each subocobj As Object In CType(obj, IEnumerable)
                        If Not BlockTypeMatch(subocobj, typeReferences) Then
                            Return False
                        End If
                    Next subocobj
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Private Function IsTypeReferenced(ByVal value As Type, ByVal typeReferences As Type()) As Boolean
            For Each item As Type In typeReferences
                ' IsAssignableFrom also accepts subclasses and interface implementations, so a
                ' base type in the list matches all blocks derived from it.
                If value Is item OrElse item.IsAssignableFrom(value) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Protected Sub SelectValidBlocks(ByVal obj As Object, ByVal blocks As List(Of Block), ByVal validBlockTypes As Type())
            Select Case True
                Case TypeOf obj Is Block
                    ' Unlike IsTypeReferenced, this needs an exact type match, so subclasses of a
                    ' listed type are not collected.
                    If validBlockTypes.Contains(obj.[GetType]()) Then
                        blocks.Add(DirectCast(obj, Block))
                    ElseIf TypeOf obj Is CompositeBlock Then
                        For Each shape As Shape In CType(obj, CompositeBlock).Shapes
                            SelectValidBlocks(shape, blocks, validBlockTypes)
                        Next shape
                    End If
                Case TypeOf obj Is IEnumerable
                    ' Collections are flattened recursively into the same list. Items that are
                    ' neither blocks nor collections are ignored.
                    For Each item As Object In CType(obj, IEnumerable)
                        Me.SelectValidBlocks(item, blocks, validBlockTypes)
                    Next item
            End Select
        End Sub


#End Region
    End Class
End Namespace
