' Wires the ShortStack device platform into the application's user interface and answers the
' common object platform's overridable questions about commands, block types and resource kinds.
' Initialize runs the common setup and then registers the ShortStack resource viewers. Each
' configuration request becomes a predicate over tree nodes. ShowObjectTree then builds a fresh
' tree manager and displayer, walks the whole tree with that predicate to collect the
' preselection, and shows the dialog modally. Other public methods query the project's resource
' manager for free outputs, change network variable types, or pass schedule and calendar resources
' to a scheduler type that is loaded at run time.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Win.ObjectTree
Imports System.Windows.Forms

Namespace UIPlatforms.ShortStack

    ''' <summary>
    ''' Represents the ShortStack (LonWorks) user interface platform.
    ''' </summary>
    <SupportsDevicePlatformType(GetType(ShortStackPlatform))> _
    Public Class ShortStackUIPlatform
        Inherits CommonObjectUIPlatform

#Region " Constructors "

        Public Sub New(ByVal application As GplApplication)
            MyBase.New(application)

        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Viewers are registered only after MyBase.Initialize has returned.
        ''' </summary>
        Public Overrides Sub Initialize()
            MyBase.Initialize()

            RegisterResourceViewers()
        End Sub

        Public Overrides Sub DisplayDeviceInformation()
            ' The dialog is modal and is disposed by Using when it closes. The DirectCast throws
            ' if the application's device platform is not a ShortStackPlatform.
            Using dialog As DeviceInformation = New DeviceInformation()
                dialog.Platform = DirectCast(Me.Application.DevicePlatform, ShortStackPlatform)
                dialog.ShowDialog()
            End Using
        End Sub

        ''' <summary>
        ''' The resource name is the namespace of GplApplication plus the file name, read from this
        ''' assembly. If no such resource exists, GetManifestResourceStream returns Nothing and the
        ''' StreamReader constructor throws.
        ''' </summary>
        Public Overrides Function GetDefaultToolboxXml() As String
            ' The ShortStack platform ships no toolbox of its own: the default toolbox is used.
            Using resourceStream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(GplApplication).Namespace & ".NeuronChipDefaultToolbox.xml")
                Using reader As New IO.StreamReader(resourceStream)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Opens the object tree with the specified resources selected.
        ''' </summary>
        Public Overrides Sub ShowResourceConfiguration(ByVal ParamArray selectedResources As AdvancedConfigurableResource())
            ' A node is preselected when it is a DisplayableResource whose Resource is found by
            ' Array.IndexOf in the given array. An empty ParamArray opens the tree with nothing
            ' selected.
            ShowObjectTree(Function(obj) TypeOf obj Is DisplayableResource AndAlso Array.IndexOf(selectedResources, DirectCast(obj, DisplayableResource).Resource) >= 0)
        End Sub

        ''' <summary>
        ''' Opens the object tree with the group of the specified resource type selected.
        ''' </summary>
        Public Overrides Sub ShowResourceConfiguration(ByVal resourceGroupType As Type)
            ' Group nodes are matched on exact type identity, so a group whose ResourceType
            ' derives from resourceGroupType is not selected.
            ShowObjectTree(Function(obj) TypeOf obj Is DisplayableResourceGroup AndAlso DirectCast(obj, DisplayableResourceGroup).ResourceType Is resourceGroupType)
        End Sub

        ''' <summary>
        ''' The number of hardware outputs not yet in a floating pair; 0 when no floating output is
        ''' free. With showMessage, the user is told when fewer than two are available.
        ''' </summary>
        Public Function GetHardwareOutputAvailableNumberForCreatingFloatingPair(ByVal showMessage As Boolean) As Integer
            Dim resourceManager As ResourceManager = Application.ProjectManager.Project.ResourceManager
            Dim freeOutputs As Integer = 0
            ' Every hardware output whose signal type is not Floating counts as free. For example,
            ' five outputs with two set to Floating give 3.
            For Each output As ShortStackHardwareOutputResource In resourceManager.GetResources(Of ShortStackHardwareOutputResource)(True)
                If output.SignalType.Value <> OutputSignalType.Floating Then
                    freeOutputs += 1
                End If
            Next
            ' When the project already holds the platform's maximum number of floating resources,
            ' no new pair can be made. The count is then forced to 0, however many outputs are
            ' free.
            If resourceManager.GetResources(GetType(ShortStackFloatingOutputResource), True).Count >= Application.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackFloatingOutputResource)) Then
                freeOutputs = 0
            End If
            ' A pair needs two outputs, so the message appears for a count of 0 or 1. The raw
            ' count is still returned, so callers must compare it with 2 themselves.
            If freeOutputs < 2 AndAlso showMessage Then
                MessageBox.Show("No hardware outputs are available to create a floating pair.", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return freeOutputs
        End Function

        Public Sub ChangeNetworkVariableType(ByVal resource As INetworkVariableChangeableType, ByVal newType As TypeFormatInfo)
            ' Wraps the single resource in a list so both overloads share one path, including the
            ' prompt when newType is Nothing.
            ChangeNetworkVariableType(New List(Of INetworkVariableChangeableType) From {resource}, newType)
        End Sub

        ''' <summary>
        ''' Gives every resource the new network variable type. Without a type, the user is asked
        ''' for the type name, starting from the first resource's.
        ''' </summary>
        Public Sub ChangeNetworkVariableType(ByVal resources As List(Of INetworkVariableChangeableType), ByVal newType As TypeFormatInfo)
            ' An empty list returns before any prompt is shown.
            If resources.Count = 0 Then Return
            If newType Is Nothing Then
                ' The prompt starts from the first resource's type text, or from an empty string
                ' when that resource has no type.
                Dim current As String = If(resources(0).Type IsNot Nothing, resources(0).Type.ToString(), String.Empty)
                Dim typeName As String = InputBox("Network variable type:", Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, current)
                ' InputBox returns an empty string on Cancel. That, or confirming the proposed
                ' name unchanged, leaves every resource untouched.
                If String.IsNullOrEmpty(typeName) OrElse typeName = current Then Return
                ' The typed name is only wrapped in a TypeFormatInfo here and is not checked
                ' against known types.
                newType = New TypeFormatInfo(typeName)
            End If
            For Each resource As INetworkVariableChangeableType In resources
                ' Setting the type gives the resource the type's default format; SetType then
                ' applies both to the device's network variable.
                resource.Type = newType
                ' Resources are changed one at a time. An exception from SetType stops the loop,
                ' and the earlier resources keep their new type.
                resource.SetType()
            Next
        End Sub

        ''' <summary>
        ''' Opens the scheduler (RALNEZO.Scheduler, found at run time: it uses this assembly) on
        ''' the schedule or calendar resource.
        ''' </summary>
        Public Sub BuildScheduleOrCalendar(ByVal resource As ResourceUsageInfo)
            ' With throwOnError True, Type.GetType throws when the assembly or type cannot be
            ' loaded, so none of the steps below run.
            Dim builderType As Type = Type.GetType("Braretix.Scheduler.ScheduleCalendarObjectsManager, RALNEZO.Scheduler", True)
            ' The builder is typed Object, so the calls below are late bound and resolved at run
            ' time. A missing member fails only when it is called.
            Dim builder As Object = Activator.CreateInstance(builderType, Me.Application.DevicePlatform.Device)

            ' Both the schedule and the calendar resources are handed over before configuring,
            ' whichever kind is being opened.
            builder.SetScheduleCalendarResource(Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackScheduleResource), True))
            builder.SetScheduleCalendarResource(Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(ShortStackCalendarResource), True))

            ' Any resource that is not a ShortStackScheduleResource is configured as a calendar.
            If TypeOf resource Is ShortStackScheduleResource Then
                builder.ConfigureSchedule(resource.Index)
            Else
                builder.ConfigureCalendar(resource.Index)
            End If

            builder.Clear()
        End Sub

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' LonWorks objects have no priority array.
        ''' </summary>
        Protected Overrides Function HasResourcePriorityArrayTable(ByVal resource As AdvancedConfigurableResource) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Does nothing, consistent with HasResourcePriorityArrayTable returning False.
        ''' </summary>
        Protected Overrides Sub ConfigureResourcePriorityArray(ByVal value As AdvancedConfigurableResource)
        End Sub

        ''' <summary>
        ''' A ShortStack module block is its own object: the resources of the selection.
        ''' </summary>
        Protected Overrides Function GetObjectResources(ByVal obj As Object, ByVal action As ModuleResourceActionInfo) As ObjectResourcesInfo
            ' The action argument is not used: every action gets the ShortStack resources of obj.
            Return GetResources(Of ShortStackResource)(obj)
        End Function

        Protected Overrides Function SupportObjectCommand(ByVal resource As AdvancedConfigurableResource, ByVal command As ObjectCommand) As Boolean
            ' Resources that are not ShortStack resources are refused before any command is
            ' checked.
            Dim ssResource As ShortStackResource = TryCast(resource, ShortStackResource)
            If ssResource Is Nothing Then
                Return False
            End If
            ' Each command family maps to its own SetValueHelper permission check. Commands not
            ' listed are never supported.
            Select Case command
                Case ObjectCommand.SetValue, ObjectCommand.SetConstant
                    Return SetValueHelper.IsSetAllowed(Application, ssResource)
                Case ObjectCommand.Override, ObjectCommand.CommandableOverride, ObjectCommand.Auto
                    Return SetValueHelper.IsOverrideAllowed(Application, ssResource)
                Case ObjectCommand.EmergencyOverride, ObjectCommand.EmergencyAuto
                    Return SetValueHelper.IsEmergencyOverrideAllowed(Application, ssResource)
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Only ShortStackBooleanValueResource counts as binary. An enumeration resource, for
        ''' example, answers False here and True in IsMultiStateObjectType.
        ''' </summary>
        Protected Overrides Function IsBinaryObjectType(ByVal value As AdvancedConfigurableResource) As Boolean
            Return TypeOf value Is ShortStackBooleanValueResource
        End Function

        Protected Overrides Function IsMultiStateObjectType(ByVal value As AdvancedConfigurableResource) As Boolean
            Return TypeOf value Is ShortStackEnumValueResource
        End Function

        Protected Overrides Function IsRightResourceType(ByVal index As ModuleObjectCommandGroup, ByVal obj As Object) As Boolean
            ' The four multisensor groups share one resource type, and so do the two sunblind
            ' groups. This mapping follows the same group split as GetGroupBlockType.
            Select Case index
                Case ModuleObjectCommandGroup.MultiSensorSpaceTemp, ModuleObjectCommandGroup.MultiSensorIlluminance, ModuleObjectCommandGroup.MultiSensorRemoteSpaceTemp, ModuleObjectCommandGroup.MultiSensorMotion
                    Return IsRightResourceType(Of ShortStackMultiSensorResource)(obj)
                Case ModuleObjectCommandGroup.SunblindOutputTranslation, ModuleObjectCommandGroup.SunblindOutputRotation
                    Return IsRightResourceType(Of ShortStackSunblindOutputResource)(obj)
                Case ModuleObjectCommandGroup.LightOutput
                    Return IsRightResourceType(Of ShortStackLightOutputResource)(obj)
                Case ModuleObjectCommandGroup.LightAndSunblindInput
                    Return IsRightResourceType(Of ShortStackLightAndSunblindModuleInputResource)(obj)
                Case ModuleObjectCommandGroup.Wireless
                    Return IsRightResourceType(Of ShortStackWirelessInputResource)(obj)
                Case Else
                    Return False
            End Select
        End Function

        Protected Overrides Sub ExecuteCommandOnObjects(ByVal obj As Object, ByVal action As ObjectActionInfo)
            ' An object with no ShortStack resources returns before the command is looked at.
            Dim info As ObjectResourcesInfo = GetResources(Of ShortStackResource)(obj)
            If info.Resources.Count = 0 Then
                Return
            End If
            ' DirectCast throws if the action is not a CommandActionInfo. Commands without a case
            ' here do nothing.
            Select Case DirectCast(action, CommandActionInfo).Command
                Case ObjectCommand.SetValue, ObjectCommand.SetConstant
                    SetValueHelper.SetValues(Application, info)
                Case ObjectCommand.Override, ObjectCommand.CommandableOverride
                    SetValueHelper.OverrideValues(Application, info)
                Case ObjectCommand.Auto
                    SetValueHelper.AutoValues(Application, info)
            End Select
        End Sub

        ''' <summary>
        ''' No per-group commands are added, and IsStaticGroupCommands returns False for every
        ''' group.
        ''' </summary>
        Protected Overrides Sub AddGroupCommands(ByVal group As ObjectActionInfo, ByVal index As ModuleObjectCommandGroup)
        End Sub

        Protected Overrides Function IsStaticGroupCommands(ByVal index As ModuleObjectCommandGroup) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Writes the frame with the read/write memory element private transfer, its first byte the
        ''' memory element (&amp;H30), as ShortStackPlatform reads them.
        ''' </summary>
        Protected Overrides Sub WriteInternalVariable(ByVal data As Byte())
            ' Byte 0 of the caller's array is overwritten in place, so callers must leave that
            ' byte for it.
            data(0) = &H30
            DirectCast(Application.DevicePlatform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.ReadWriteMemoryElement, data)
        End Sub

        Protected Overrides Function GetGroupBlockType(ByVal value As ModuleObjectCommandGroup) As Type
            ' Groups that are not listed give Nothing, and IsRightResourceType returns False for
            ' the same groups.
            Select Case value
                Case ModuleObjectCommandGroup.MultiSensorSpaceTemp, ModuleObjectCommandGroup.MultiSensorIlluminance, ModuleObjectCommandGroup.MultiSensorRemoteSpaceTemp, ModuleObjectCommandGroup.MultiSensorMotion
                    Return GetType(ShortStackMultiSensor)
                Case ModuleObjectCommandGroup.SunblindOutputTranslation, ModuleObjectCommandGroup.SunblindOutputRotation
                    Return GetType(ShortStackSunblindOutput)
                Case ModuleObjectCommandGroup.LightOutput
                    Return GetType(ShortStackLightOutput)
                Case ModuleObjectCommandGroup.LightAndSunblindInput
                    Return GetType(ShortStackLightSunblindModuleInput)
                Case ModuleObjectCommandGroup.Wireless
                    Return GetType(ShortStackWirelessModule)
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region " Private Methods "

        Private Sub RegisterResourceViewers()
            ' Nine viewers are registered, each a new instance, in the order listed.
            RegisterResourceViewer(New ResourceViewers.ShortStack.HardwareIOsViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.NetworkVariablesViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.VariablesViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.ContantsViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.InternalVariablesViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.PidViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.WirelessInputsViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.VavViewer)
            RegisterResourceViewer(New ResourceViewers.ShortStack.SmartVueViewer)
        End Sub

        Private Sub ShowObjectTree(ByVal isSelected As Func(Of IDisplayableObject, Boolean))
            ' The manager and the displayer are created on each call and disposed when the modal
            ' dialog closes. The tree therefore reflects the project as it is at the time of the
            ' call.
            Using manager As New ShortStackResourceConfigurationTreeManager(Application)
                Using displayer As New ShortStackObjectTreeDisplayer()
                    displayer.TreeManager = manager
                    Dim selection As New List(Of IDisplayableObject)
                    ' The whole selection is collected before the dialog opens and is assigned
                    ' once.
                    FindDisplayableObjects(manager.DisplayableObjects, isSelected, selection)
                    displayer.SelectedObjects = selection
                    displayer.ShowDialog()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Depth-first pre-order walk: each node is tested before its children, and the children
        ''' are searched whether or not the parent matched. All matches are collected in tree order.
        ''' </summary>
        Private Shared Sub FindDisplayableObjects(ByVal objects As IEnumerable(Of IDisplayableObject), ByVal isSelected As Func(Of IDisplayableObject, Boolean), ByVal result As List(Of IDisplayableObject))
            For Each obj As IDisplayableObject In objects
                If isSelected(obj) Then
                    result.Add(obj)
                End If
                FindDisplayableObjects(obj.DisplayableObjects, isSelected, result)
            Next
        End Sub

#End Region

    End Class

End Namespace
