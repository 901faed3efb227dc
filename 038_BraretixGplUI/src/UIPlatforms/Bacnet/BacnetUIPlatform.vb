' Fills in the BACnet answers to the hooks of the common object UI platform. It decides which
' object commands a resource supports through SetValueHelper's checks. It resolves module command
' groups to block types, resource types and the sub-object resources a command acts on. It sends
' the chosen command to the matching SetValueHelper action. Resource configuration opens a modal
' object tree with the matching nodes preselected by a recursive search. The class also shows the
' device information dialog, drives a schedule/calendar builder loaded by reflection, and writes
' internal variables as private data.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime
Imports System.Windows.Forms

Namespace UIPlatforms.Bacnet

    ''' <summary>
    ''' Represents the BACnet MS/TP user interface platform.
    ''' </summary>
    <SupportsDevicePlatformType(GetType(BacnetPlatform))> _
    Public Class BacnetUIPlatform
        Inherits CommonObjectUIPlatform

#Region " Constructors "

        ''' <summary>
        ''' The application passed here is the Application that every member below uses for the
        ''' device platform and the project.
        ''' </summary>
        Public Sub New(ByVal application As GplApplication)
            MyBase.New(application)

        End Sub

#End Region

#Region " Public Methods "

        Public Overrides Sub Initialize()
            MyBase.Initialize()

            ' Runs after the base initialization, so the viewers are registered on an already
            ' initialized platform.
            RegisterResourceViewers()
        End Sub

        ''' <summary>
        ''' Images of the resources, read from the application's resource images.
        ''' </summary>
        Public Shared Function GetResourcesImage(ByVal name As String) As Image
            ' Shared, so callers need no platform instance; it only forwards to the application's
            ' resource images.
            Return GplApplication.GetResourceImage(name)
        End Function

        Public Overrides Sub DisplayDeviceInformation()
            ' Project information is read from the device only when it is online.
            If Application.DevicePlatform.DeviceIsOnline Then
                DirectCast(Application.DevicePlatform, BacnetPlatform).ProjectInformation.ReadFromDevice()
            End If

            ' The Using block disposes the dialog once the modal ShowDialog returns.
            Using dialog As DeviceInformation = New DeviceInformation()
                dialog.Platform = DirectCast(Me.Application.DevicePlatform, BacnetPlatform)
                dialog.ShowDialog()
            End Using
        End Sub

        Public Overrides Function GetDefaultToolboxXml() As String
            ' The BACnet platform ships no toolbox of its own: the default toolbox is used.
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
            ' Array.IndexOf compares each node's Resource with the given resources; an empty array
            ' preselects nothing, but the tree still opens.
            ShowObjectTree(Function(obj) TypeOf obj Is DisplayableResource AndAlso Array.IndexOf(selectedResources, DirectCast(obj, DisplayableResource).Resource) >= 0)
        End Sub

        ''' <summary>
        ''' Opens the object tree with the group of the specified resource type selected.
        ''' </summary>
        Public Overrides Sub ShowResourceConfiguration(ByVal resourceGroupType As Type)
            ' Is compares Type objects, so only a group whose ResourceType is exactly the given
            ' type matches, not a group of a derived type.
            ShowObjectTree(Function(obj) TypeOf obj Is DisplayableResourceGroup AndAlso DirectCast(obj, DisplayableResourceGroup).ResourceType Is resourceGroupType)
        End Sub

        ''' <summary>
        ''' A floating pair needs two hardware outputs that are not yet in a floating pair, and a
        ''' free floating output.
        ''' </summary>
        Public Function IsHardwareOutputAvailableForCreatingFloatingPair(ByVal showMessage As Boolean) As Boolean
            ' Availability needs two conditions: at least two hardware outputs whose signal type
            ' is not Floating, and fewer floating output resources than the platform's maximum.
            Dim resourceManager As ResourceManager = Application.ProjectManager.Project.ResourceManager
            Dim freeOutputs As Integer = 0
            For Each output As BacnetHardwareOutputResource In resourceManager.GetResources(Of BacnetHardwareOutputResource)(True)
                If output.SignalType.Value <> OutputSignalType.Floating Then
                    freeOutputs += 1
                End If
            Next
            ' Example: with 4 hardware outputs, 2 of them Floating, 1 floating resource and a
            ' maximum of 4, freeOutputs is 2 and 1 < 4, so the result is True. With 3 outputs and
            ' 2 of them Floating, freeOutputs is 1 and the result is False.
            Dim available As Boolean = freeOutputs >= 2 AndAlso
                resourceManager.GetResources(GetType(BacnetFloatingOutputResource), True).Count < Application.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetFloatingOutputResource))
            ' The message only informs; the returned value is the same whether or not it is shown.
            If Not available AndAlso showMessage Then
                MessageBox.Show("No hardware outputs are available to create a floating pair.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return available
        End Function

        ''' <summary>
        ''' Opens the scheduler (RALNEZO.Scheduler, found at run time: it uses this assembly) on
        ''' the schedule or calendar resource.
        ''' </summary>
        Public Sub BuildScheduleOrCalendar(ByVal resource As ResourceUsageInfo)
            ' With throwOnError True, Type.GetType throws instead of returning Nothing when the
            ' scheduler type or its assembly cannot be loaded; the builder is constructed with the
            ' device.
            Dim builderType As Type = Type.GetType("Braretix.Scheduler.ScheduleCalendarObjectsManager, RALNEZO.Scheduler", True)
            Dim builder As Object = Activator.CreateInstance(builderType, Me.Application.DevicePlatform.Device)

            ' builder is typed Object, so these calls are late-bound and resolved at run time. The
            ' builder receives every schedule resource, then every calendar resource, before one
            ' of them is configured.
            builder.SetScheduleCalendarResource(Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetScheduleResource), True))
            builder.SetScheduleCalendarResource(Me.Application.ProjectManager.Project.ResourceManager.GetResources(GetType(BacnetCalendarResource), True))

            ' Any resource that is not a schedule is handled as a calendar.
            If TypeOf resource Is BacnetScheduleResource Then
                builder.ConfigureSchedule(resource.Index)
            Else
                builder.ConfigureCalendar(resource.Index)
            End If

            ' Clear runs after the configuration call returns, so the builder is reset when the
            ' call finishes.
            builder.Clear()
        End Sub

#End Region

#Region " Protected Methods "

        Protected Overrides Function HasResourcePriorityArrayTable(ByVal resource As AdvancedConfigurableResource) As Boolean
            ' TryCast passes Nothing to the helper for a resource that is not a BacnetResource.
            Return SetValueHelper.IsPriorityArrayEditAllowed(Application, TryCast(resource, BacnetResource))
        End Function

        Protected Overrides Sub ConfigureResourcePriorityArray(ByVal value As AdvancedConfigurableResource)
            ' DirectCast throws InvalidCastException if the resource is not a
            ' BacnetObjectResource; the form is modal and disposed when it closes.
            Using form As New BacnetPriorityArrayForm()
                form.Application = Application
                form.Resource = DirectCast(value, BacnetObjectResource)
                form.ShowDialog()
            End Using
        End Sub

        ''' <summary>
        ''' The object resources of a module block: the object of the command's group, or the
        ''' resources of the selection itself.
        ''' </summary>
        Protected Overrides Function GetObjectResources(ByVal obj As Object, ByVal action As ModuleResourceActionInfo) As ObjectResourcesInfo
            ' For each selected resource, the module's command group picks one sub-object
            ' resource. A resource of the wrong type yields Nothing through ?. and is skipped.
            ' Groups with no case, such as MultiSensorMotion and Wireless, use the selected
            ' resource itself.
            Dim result As New ObjectResourcesInfo()
            For Each resource As AdvancedConfigurableResource In GetResources(Of AdvancedConfigurableResource)(obj).Resources
                Dim objectResource As AdvancedConfigurableResource = Nothing
                Select Case action.Module
                    Case ModuleObjectCommandGroup.MultiSensorSpaceTemp
                        objectResource = TryCast(resource, BacnetMultiSensorResource)?.GetTemperatureObjectResource()
                    Case ModuleObjectCommandGroup.MultiSensorIlluminance
                        objectResource = TryCast(resource, BacnetMultiSensorResource)?.GetIlluminanceObjectResource()
                    Case ModuleObjectCommandGroup.MultiSensorRemoteSpaceTemp
                        objectResource = TryCast(resource, BacnetMultiSensorResource)?.GetRemoteTemperatureObjectResource()
                    Case ModuleObjectCommandGroup.SunblindOutputTranslation
                        objectResource = TryCast(resource, BacnetSunblindOutputResource)?.GetTranslationObjectResource()
                    Case ModuleObjectCommandGroup.SunblindOutputRotation
                        objectResource = TryCast(resource, BacnetSunblindOutputResource)?.GetRotationObjectResource()
                    Case ModuleObjectCommandGroup.LightOutput
                        objectResource = TryCast(resource, BacnetLightOutputResource)?.GetObjectResource()
                    Case ModuleObjectCommandGroup.LightAndSunblindInput
                        objectResource = TryCast(resource, BacnetLightAndSunblindModuleInputResource)?.GetObjectResource()
                    Case Else
                        objectResource = resource
                End Select
                If objectResource IsNot Nothing Then
                    result.Resources.Add(objectResource)
                End If
            Next
            Return result
        End Function

        Protected Overrides Function SupportObjectCommand(ByVal resource As AdvancedConfigurableResource, ByVal command As ObjectCommand) As Boolean
            ' Resources that are not BacnetObjectResource support no command at all.
            Dim objectResource As BacnetObjectResource = TryCast(resource, BacnetObjectResource)
            If objectResource Is Nothing Then
                Return False
            End If
            ' Each command maps to one permission check: Auto shares the override check, and
            ' EmergencyAuto shares the emergency-override check.
            Select Case command
                Case ObjectCommand.SetValue, ObjectCommand.SetConstant
                    Return SetValueHelper.IsSetAllowed(Application, objectResource)
                Case ObjectCommand.Override, ObjectCommand.CommandableOverride, ObjectCommand.Auto
                    Return SetValueHelper.IsOverrideAllowed(Application, objectResource)
                Case ObjectCommand.EmergencyOverride, ObjectCommand.EmergencyAuto
                    Return SetValueHelper.IsEmergencyOverrideAllowed(Application, objectResource)
                Case ObjectCommand.ConfigurePriorityArray
                    Return SetValueHelper.IsPriorityArrayEditAllowed(Application, objectResource)
                Case Else
                    Return False
            End Select
        End Function

        Protected Overrides Function IsBinaryObjectType(ByVal value As AdvancedConfigurableResource) As Boolean
            ' TypeOf also accepts subclasses, so any resource derived from
            ' BacnetBinaryValueResource counts as binary.
            Return TypeOf value Is BacnetBinaryValueResource
        End Function

        Protected Overrides Function IsMultiStateObjectType(ByVal value As AdvancedConfigurableResource) As Boolean
            Return TypeOf value Is BacnetMultiStateValueResource
        End Function

        Protected Overrides Function IsRightResourceType(ByVal index As ModuleObjectCommandGroup, ByVal obj As Object) As Boolean
            ' Maps a command group to the resource type it expects. The grouping must agree with
            ' GetGroupBlockType and GetObjectResources for the same group.
            Select Case index
                Case ModuleObjectCommandGroup.MultiSensorSpaceTemp, ModuleObjectCommandGroup.MultiSensorIlluminance, ModuleObjectCommandGroup.MultiSensorRemoteSpaceTemp, ModuleObjectCommandGroup.MultiSensorMotion
                    Return IsRightResourceType(Of BacnetMultiSensorResource)(obj)
                Case ModuleObjectCommandGroup.SunblindOutputTranslation, ModuleObjectCommandGroup.SunblindOutputRotation
                    Return IsRightResourceType(Of BacnetSunblindOutputResource)(obj)
                Case ModuleObjectCommandGroup.LightOutput
                    Return IsRightResourceType(Of BacnetLightOutputResource)(obj)
                Case ModuleObjectCommandGroup.LightAndSunblindInput
                    Return IsRightResourceType(Of BacnetLightAndSunblindModuleInputResource)(obj)
                Case ModuleObjectCommandGroup.Wireless
                    Return IsRightResourceType(Of BacnetWirelessInputResource)(obj)
                Case Else
                    Return False
            End Select
        End Function

        Protected Overrides Sub ExecuteCommandOnObjects(ByVal obj As Object, ByVal action As ObjectActionInfo)
            Dim info As ObjectResourcesInfo
            ' Module actions go through GetObjectResources to reach the sub-objects; other actions
            ' take the object resources of the selection directly.
            If TypeOf action Is ModuleResourceActionInfo Then
                info = GetObjectResources(obj, DirectCast(action, ModuleResourceActionInfo))
            Else
                info = GetResources(Of BacnetObjectResource)(obj)
            End If
            ' With nothing to act on, the command does nothing and shows no message.
            If info.Resources.Count = 0 Then
                Return
            End If
            ' DirectCast throws InvalidCastException if the action is not a CommandActionInfo.
            Select Case DirectCast(action, CommandActionInfo).Command
                Case ObjectCommand.SetValue, ObjectCommand.SetConstant
                    SetValueHelper.SetValues(Application, info)
                Case ObjectCommand.Override, ObjectCommand.CommandableOverride
                    SetValueHelper.OverrideValues(Application, info)
                Case ObjectCommand.Auto
                    SetValueHelper.AutoValues(Application, info)
                Case ObjectCommand.EmergencyOverride
                    SetValueHelper.EmergencyOverrideValues(Application, info)
                Case ObjectCommand.EmergencyAuto
                    SetValueHelper.EmergencyAutoValues(Application, info)
                Case ObjectCommand.ConfigurePriorityArray
                    ' The priority-array form edits only the first resource, even when several are
                    ' selected.
                    ConfigureResourcePriorityArray(info.Resources(0))
            End Select
        End Sub

        ''' <summary>
        ''' Adds no extra commands to any group, and the function below marks no group as static.
        ''' </summary>
        Protected Overrides Sub AddGroupCommands(ByVal group As ObjectActionInfo, ByVal index As ModuleObjectCommandGroup)
        End Sub

        Protected Overrides Function IsStaticGroupCommands(ByVal index As ModuleObjectCommandGroup) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Sends the frame as private transfer 6, its first byte the internal variable category
        ''' (&amp;H30), as BacnetPlatform reads them.
        ''' </summary>
        Protected Overrides Sub WriteInternalVariable(ByVal data As Byte())
            ' Overwrites the first byte of the caller's array in place, so data must hold at least
            ' one byte and the caller sees the change.
            data(0) = &H30
            Application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)().SendPrivateData(6, data)
        End Sub

        Protected Overrides Function GetGroupBlockType(ByVal value As ModuleObjectCommandGroup) As Type
            ' Unlisted groups give Nothing, meaning there is no block type for them.
            Select Case value
                Case ModuleObjectCommandGroup.MultiSensorSpaceTemp, ModuleObjectCommandGroup.MultiSensorIlluminance, ModuleObjectCommandGroup.MultiSensorRemoteSpaceTemp, ModuleObjectCommandGroup.MultiSensorMotion
                    Return GetType(BacnetMultiSensor)
                Case ModuleObjectCommandGroup.SunblindOutputTranslation, ModuleObjectCommandGroup.SunblindOutputRotation
                    Return GetType(BacnetSunblindOutput)
                Case ModuleObjectCommandGroup.LightOutput
                    Return GetType(BacnetLightOutput)
                Case ModuleObjectCommandGroup.LightAndSunblindInput
                    Return GetType(BacnetLightSunblindModuleInput)
                Case ModuleObjectCommandGroup.Wireless
                    Return GetType(BacnetWirelessModule)
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region " Private Methods "

        Private Sub RegisterResourceViewers()
            ' Seven viewers are registered, always in this order.
            RegisterResourceViewer(New ResourceViewers.Bacnet.HardwareIOsViewer)
            RegisterResourceViewer(New ResourceViewers.Bacnet.ObjectsViewer)
            RegisterResourceViewer(New ResourceViewers.Bacnet.PidViewer)
            RegisterResourceViewer(New ResourceViewers.Bacnet.InternalVariablesViewer)
            RegisterResourceViewer(New ResourceViewers.Bacnet.WirelessInputsViewer)
            RegisterResourceViewer(New ResourceViewers.Bacnet.VavViewer)
            RegisterResourceViewer(New ResourceViewers.Bacnet.SmartVueViewer)
        End Sub

        Private Sub ShowObjectTree(ByVal isSelected As Func(Of IDisplayableObject, Boolean))
            ' Both the tree manager and the displayer are disposed when the modal tree closes.
            Using manager As New BacnetResourceConfigurationTreeManager(Application)
                Using displayer As New BacnetObjectTreeDisplayer()
                    displayer.TreeManager = manager
                    Dim selection As New List(Of IDisplayableObject)
                    ' The selection is collected over the whole tree before the dialog is shown.
                    FindDisplayableObjects(manager.DisplayableObjects, isSelected, selection)
                    displayer.SelectedObjects = selection
                    displayer.ShowDialog()
                End Using
            End Using
        End Sub

        Private Shared Sub FindDisplayableObjects(ByVal objects As IEnumerable(Of IDisplayableObject), ByVal isSelected As Func(Of IDisplayableObject, Boolean), ByVal result As List(Of IDisplayableObject))
            ' Depth-first and pre-order: a node is tested before its children, and a match does
            ' not stop the search from going into its children.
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
