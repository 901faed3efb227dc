Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime

''' <summary>
''' Represents the IP controller user interface platform. The IP2 platform derives from it, and
''' the IP platform extensions (plug-ins) are built with it.
''' </summary>
<SupportsDevicePlatformType(GetType(IPPlatform))>
Public Class IPUIPlatform
    Inherits CommonObjectUIPlatform

#Region " Constructors "

    Public Sub New(ByVal application As GplApplication)
        MyBase.New(application)

    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Images of the IP resources, read from the application's resource images.
    ''' </summary>
    Public Shared Function GetResourcesIPImage(ByVal name As String) As Image
        Return GplApplication.GetResourceImage(name)
    End Function

    ''' <summary>
    ''' The type that stands for T on this device platform (an IP2 platform replaces IP types).
    ''' </summary>
    Public Function ResolveSurrogateType(Of T)() As Type
        Return Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, GetType(T))
    End Function

    Public Overrides Sub Initialize()
        MyBase.Initialize()
        RegisterInternalVariableLinkToMenuTool()
        RegisterSpecificResourceViewers()
    End Sub

    Public Overrides Sub DisplayDeviceInformation()
        Using dialog As New BacnetIPDeviceInformation()
            dialog.Platform = DirectCast(Me.Application.DevicePlatform, IPPlatform)
            dialog.ShowDialog()
        End Using
    End Sub

    Public Overrides Function GetDefaultToolboxXml() As String
        ' The IP platform ships no toolbox of its own: the default toolbox is used.
        Using resourceStream As IO.Stream = GetType(GplApplication).Assembly.GetManifestResourceStream(GetType(GplApplication).Namespace & ".NeuronChipDefaultToolbox.xml")
            Using reader As New IO.StreamReader(resourceStream)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Opens the resource tree with the specified resources selected.
    ''' </summary>
    Public Overrides Sub ShowResourceConfiguration(ByVal ParamArray selectedResources As AdvancedConfigurableResource())
        ShowObjectTree(Function(obj) TypeOf obj Is DisplayableResource AndAlso Array.IndexOf(selectedResources, DirectCast(obj, DisplayableResource).Resource) >= 0)
    End Sub

    ''' <summary>
    ''' Opens the resource tree with the group of the specified resource type selected.
    ''' </summary>
    Public Overrides Sub ShowResourceConfiguration(ByVal resourceGroupType As Type)
        ShowObjectTree(Function(obj) TypeOf obj Is DisplayableResourceGroup AndAlso DirectCast(obj, DisplayableResourceGroup).ResourceType Is resourceGroupType)
    End Sub

    ''' <summary>
    ''' The editor of the first platform extension that has one for the resource type.
    ''' </summary>
    Public Overrides Function GetLimitedResourceEditor(ByVal resourceType As Type) As ILimitedResourceEditor
        For Each extension As IPUIPlatformExtension In GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
            Dim editor As ILimitedResourceEditor = extension.GetLimitedResourceEditor(resourceType)
            If editor IsNot Nothing Then
                Return editor
            End If
        Next
        Return MyBase.GetLimitedResourceEditor(resourceType)
    End Function

    ''' <summary>
    ''' Opens the scheduler (RALNEZO.Scheduler, found at run time: it uses this assembly) on
    ''' the schedule or calendar resource.
    ''' </summary>
    Public Overridable Sub BuildScheduleOrCalendar(ByVal resource As AdvancedConfigurableResource)
        Dim builderType As Type = Type.GetType("Braretix.Scheduler.ScheduleCalendarObjectsManager, RALNEZO.Scheduler", True)
        Dim builder As Object = Activator.CreateInstance(builderType, Me.Application.DevicePlatform.Device)

        builder.SetScheduleCalendarResource(Me.Application.ProjectManager.Project.ResourceManager.GetResources(ResolveSurrogateType(Of BacnetIPScheduleResource)(), True))
        builder.SetScheduleCalendarResource(Me.Application.ProjectManager.Project.ResourceManager.GetResources(ResolveSurrogateType(Of BacnetIPCalendarResource)(), True))

        If TypeOf resource Is BacnetIPScheduleResource Then
            builder.ConfigureSchedule(resource.Index)
        Else
            builder.ConfigureCalendar(resource.Index)
        End If

        builder.Clear()
    End Sub

#End Region

#Region " Overridable parts of the platform "

    ''' <summary>
    ''' The tree manager of the resource tree; IP2 returns its own.
    ''' </summary>
    Protected Overridable Function CreateResourceConfigurationManager() As IPResourceConfigurationManager
        Return New IPResourceConfigurationManager(Me.Application)
    End Function

    Protected Overridable Function CreateObjectTreeDisplayer() As CommonObjectTreeDisplayer
        Return New IPObjectTreeDisplayer()
    End Function

    ''' <summary>
    ''' Path of the device's web page where its firmware is upgraded.
    ''' </summary>
    Protected Overridable Function FirmwareUpgradePath() As String
        Return String.Empty
    End Function

    Protected Overridable Sub RegisterSpecificResourceViewers()
        RegisterInternalVariablesViewer()
    End Sub

    ''' <summary>
    ''' The Resources Viewer's internal variables, whose "Configure..." opens the resource tree on the one chosen.
    ''' </summary>
    Protected Overridable Sub RegisterInternalVariablesViewer()
        Dim internalVariablesViewer As New BacnetIPDynamicResourceViewer()
        internalVariablesViewer.SetViewerName("Internal Variables")
        internalVariablesViewer.SupportedResourceTypes.Add(ResolveSurrogateType(Of InternalVariableResource)())
        internalVariablesViewer.AddContextMenuItem("SetValue", "Set Value...", 1, True, True, AddressOf OnInternalVariableSetValueOnViewer, AddressOf OnQueryInternalVariableSetValueOnViewer)
        internalVariablesViewer.ColumnsCreationMode = ResourceViewers.DynamicResourceViewGridColumnsCreationMode.Custom
        internalVariablesViewer.RefreshHandler = New DynamicResourceViewGridInternalVariableRefreshHandler()
        ' This resource, with index -1, only supplies the Persist property for the column definition.
        internalVariablesViewer.AddResourceViewGridColumnForProperties(New Braretix.Shared.Properties.ObjectProperty() {New InternalVariableResource(-1).Persist})
        internalVariablesViewer.AddNetworkAccessColumn("Value", "Value")
        internalVariablesViewer.ResourceGridColumns.Add(New ResourceViewers.FormatGridColumn("Format", internalVariablesViewer))
        RegisterResourceViewer(internalVariablesViewer)
    End Sub

    Protected Overridable Sub RegisterInternalVariableLinkToMenuTool()
        RegisterLinkToMenuTool("InternalVariable", "Internal Variable", True, 5, LinkToMenuDisplayMode.DisplayOnInput, Shape.GetBlockImage("VariableNumeric"), AddressOf Me.OnLinkToInternalVariable)
    End Sub

    Protected Overridable Sub OnLinkToInternalVariable(ByVal sender As Object, ByVal e As LinkToMenuToolClickedEventArgs)
        DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).LinkPortToBlock(e.SelectedPort, ResolveSurrogateType(Of InternalVariable)())
    End Sub

    Protected Overrides Sub CreateObjectActions()
        MyBase.CreateObjectActions()

        ' Reset Persistent Value is offered only for values marked Persist, and only while
        ' debugging is active.
        Dim action As New ShapeActionInfo("Reset Persistent Value", Nothing, AddressOf OnResetPersistentValue, String.Empty, 0, AddressOf OnQueryResetPersistentValue)
        RegisterObjectAction(GetType(IPersistentValue), action)
    End Sub

    Protected Overridable Function OnQueryResetPersistentValue(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
        Return DirectCast(obj, IPersistentValue).Persist AndAlso Application.DebugActive
    End Function

    Protected Overridable Sub OnResetPersistentValue(ByVal action As ObjectActionInfo, ByVal obj As Object)
        Dim persistentValue As IPersistentValue = DirectCast(obj, IPersistentValue)
        Application.DevicePlatform.Device.GetService(Of IGfxService)().ResetPersistentValue(persistentValue.PersistentValueIndex)
    End Sub

    ''' <summary>
    ''' Opens the resource tree on the resource of the block.
    ''' </summary>
    Protected Overridable Sub OnConfigureResource(ByVal action As ObjectActionInfo, ByVal obj As Object)
        Dim resource As AdvancedConfigurableResource = TryCast(GetResourceFromObject(obj), AdvancedConfigurableResource)
        If resource IsNot Nothing Then
            ShowResourceConfiguration(resource)
        End If
    End Sub

#End Region

#Region " Protected Methods "

    Protected Overrides Function HasResourcePriorityArrayTable(ByVal resource As AdvancedConfigurableResource) As Boolean
        Return False
    End Function

    Protected Overrides Sub ConfigureResourcePriorityArray(ByVal value As AdvancedConfigurableResource)
    End Sub

    ''' <summary>
    ''' An IP module block is its own object: the resources of the selection.
    ''' </summary>
    Protected Overrides Function GetObjectResources(ByVal obj As Object, ByVal action As ModuleResourceActionInfo) As ObjectResourcesInfo
        Return GetResources(Of BacnetIPObjectResource)(obj)
    End Function

    Protected Overrides Function SupportObjectCommand(ByVal resource As AdvancedConfigurableResource, ByVal command As ObjectCommand) As Boolean
        Return False
    End Function

    Protected Overrides Function IsBinaryObjectType(ByVal value As AdvancedConfigurableResource) As Boolean
        Return TypeOf value Is BacnetIPBinaryValueResource
    End Function

    Protected Overrides Function IsMultiStateObjectType(ByVal value As AdvancedConfigurableResource) As Boolean
        Return TypeOf value Is BacnetIPMultiStateValueResource
    End Function

    Protected Overrides Function IsRightResourceType(ByVal index As ModuleObjectCommandGroup, ByVal obj As Object) As Boolean
        Return False
    End Function

    Protected Overrides Sub ExecuteCommandOnObjects(ByVal obj As Object, ByVal action As ObjectActionInfo)
    End Sub

    Protected Overrides Sub AddGroupCommands(ByVal group As ObjectActionInfo, ByVal index As ModuleObjectCommandGroup)
    End Sub

    Protected Overrides Function IsStaticGroupCommands(ByVal index As ModuleObjectCommandGroup) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Sends the frame as private transfer 6, its first byte the internal variable category
    ''' (&amp;H30), as IPPlatform reads them.
    ''' </summary>
    Protected Overrides Sub WriteInternalVariable(ByVal data As Byte())
        data(0) = &H30
        Application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)().SendPrivateData(6, data)
    End Sub

    Protected Overrides Function GetGroupBlockType(ByVal value As ModuleObjectCommandGroup) As Type
        Return Nothing
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Shows the resource tree; while it is open it is the platform's ResourcesTreeDisplayer, so
    ''' the platform extensions reach it.
    ''' </summary>
    Private Sub ShowObjectTree(ByVal isSelected As Func(Of IDisplayableObject, Boolean))
        Using manager As IPResourceConfigurationManager = CreateResourceConfigurationManager()
            For Each extension As IPUIPlatformExtension In GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
                extension.CustomizeResourceTree(manager, Application.ProjectManager)
            Next
            Using displayer As CommonObjectTreeDisplayer = CreateObjectTreeDisplayer()
                displayer.TreeManager = manager
                Dim selection As New List(Of IDisplayableObject)
                FindDisplayableObjects(manager.DisplayableObjects, isSelected, selection)
                displayer.SelectedObjects = selection
                ResourcesTreeDisplayer = displayer
                Try
                    displayer.ShowDialog()
                Finally
                    ResourcesTreeDisplayer = Nothing
                End Try
            End Using
        End Using
    End Sub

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
