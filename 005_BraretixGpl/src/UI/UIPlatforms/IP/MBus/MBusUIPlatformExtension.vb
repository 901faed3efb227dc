' Adds M-Bus support to the IP platform's user interface. It registers a Configure action for
' M-Bus device shapes and, when the device platform supports M-Bus device templates, an "M-Bus
' Devices" group in the resource tree. Each device node gets template save and load actions, plus
' a "Points" sub-group with point discovery. Both discovery handlers follow the same order: check
' the device is online, read info from the device, let the user pick entries in a selection form,
' then copy each pick into the project inside a BeginUpdate/EndUpdate pair. Template loading for
' one node and for a multiple selection both go through LoadDeviceTemplate, which validates the
' template and asks for confirmation before overwriting devices that already have points.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.TemplateManagement
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime

Namespace UI.UIPlatforms.IP.MBus
  ''' <summary>
  ''' Extends the IP platform extension with M-Bus specific tree setup, dynamic UI handlers,
  ''' multi-selection actions and discovery commands.
  ''' </summary>
  Public Class MBusUIPlatformExtension
    Inherits IPUIPlatformExtension

    ''' <inheritdoc/>
    Public Sub New(ByVal platform As IPUIPlatform)
      MyBase.New(platform)

      'Commands
      platform.RegisterObjectAction(GetType(MBusDevice), New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureResource, String.Empty, 500))
    End Sub

    Public Overrides Sub CustomizeResourceTree(ByVal treeManager As IPResourceConfigurationManager, ByVal project As ProjectManager)
      ' When the requirement is not supported, nothing is registered: there is no device group, no
      ' Discover Devices action and no setup method for M-Bus device resources.
      If Me.Platform.Application.DevicePlatform.SupportsRequirement("Template:MBusDevice") Then
        ' Registers SetupMBusDeviceObject as the setup for MBusDeviceResource tree objects, which
        ' attaches the template actions and the Points group to each device node.
        treeManager.RegisterDisplayableObjectSetupMethod(GetType(MBusDeviceResource), AddressOf SetupMBusDeviceObject)
        Dim resourceGroup As New IPDisplayableResourceGroup(treeManager, "M-Bus Devices", GetType(MBusDeviceResource), project.Project.ResourceManager)
        Dim action As New DisplayableObjectAction("DiscoverDevices", "Discover Devices...", GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverDevices)
        resourceGroup.Actions.Add(action)
        treeManager.DisplayableObjects.Add(resourceGroup)
      End If

    End Sub

#Region "Cmd handlers"

    Private Sub OnConfigureResource(ByVal action As ObjectActionInfo, ByVal obj As Object)
      ' If the index property has no resource, CType yields Nothing and the else branch opens
      ' configuration by resource type. A non-null resource that is not an
      ' AdvancedConfigurableResource raises InvalidCastException here.
      Dim resource As AdvancedConfigurableResource = CType(DirectCast(obj, ILimitedResource).IndexProperty.Resource, AdvancedConfigurableResource)
      If resource IsNot Nothing Then
        Me.Platform.ShowResourceConfiguration(resource)
      Else
        Me.Platform.ShowResourceConfiguration(DirectCast(obj, ILimitedResource).ResourceType)
      End If
    End Sub

#End Region

    Protected Sub SetupMBusDeviceObject(ByVal displayableResource As DisplayableResource)
      'Delete command
      displayableResource.SupportsRemove = True

      'Save As Device Template command
      Dim templateAction As New DisplayableObjectAction("SaveAsDeviceTemplate", "Save As Device Template...", Braretix.Gpl.UI.GplApplication.GetApplicationImage("CodeLibrary"), AddressOf OnSaveAsDeviceTemplate)
      ' Starts a new visual group so both template commands sit together, apart from Delete.
      templateAction.BeginGroup = True
      displayableResource.Actions.Add(templateAction)
      'Load Device Template command
      templateAction = New DisplayableObjectAction("LoadDeviceTemplate", "Load Device Template...", GplApplication.GetApplicationImage("CodeLibrary"), AddressOf OnLoadDeviceTemplate)
      displayableResource.Actions.Add(templateAction)

      ' The Points group and its Discover Points action exist only for resources that allow
      ' sub-objects.
      If displayableResource.SupportsSubObjects Then
        'Resource point group
        Dim pointGroup = New DisplayablePropertyContainerCollectionGroup(Of MBusPoint)(displayableResource, "Points", DirectCast(displayableResource.Resource, MBusDeviceResource).Points.Value)
        ' New points are created from the type the platform's surrogate resolver maps the element
        ' type to, so a platform subtype of MBusPoint can be produced. Activator requires that
        ' resolved type to have a public parameterless constructor.
        pointGroup.ElementCreationCallback = Function(g) CType(Activator.CreateInstance(Me.Platform.Application.DevicePlatform.InheritedTypesSurrogateResolver.Resolve(g.ElementType)), MBusPoint)
        displayableResource.DisplayableObjects.Add(pointGroup)

        'Discover Points
        Dim action As New DisplayableObjectAction("DiscoverPoints", "Discover Points...", GplApplication.GetApplicationImage("Zoom"), AddressOf OnDiscoverPoints)
        pointGroup.Actions.Add(action)
      End If

    End Sub

    Public Overrides Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
      'Add dynamic UI behavior
      dynamicUIControl.UICustomizationHandlers.Add(New MBusDeviceDynamicUICustomizationHandler(dynamicUIControl))
    End Sub

    ''' <summary>
    ''' The action is placed right after the existing "Delete" entry. Its second lambda makes it
    ''' available only when every selected object is an M-Bus device resource.
    ''' </summary>
    Public Overrides Sub AddMultipleSelectionActions(ByVal actions As DisplayableObjectActionCollection)
      'Load Device Template
      actions.InsertAfter("Delete", New DisplayableObjectAction("LoadDeviceTemplateMBus", "Load Device Template...",
                                                                GplApplication.GetApplicationImage("CodeLibrary"),
                                                                AddressOf OnLoadDeviceTemplates,
                                                                Function(action, obj) IsOnlyMBusDeviceResourceSelected(DirectCast(obj, MultiplePropertyContainerDisplayableObjects))) With {.BeginGroup = True})
    End Sub

#Region "Cmd handlers"

    Private Sub OnSaveAsDeviceTemplate(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
      Dim displayableResource = DirectCast(obj, IPDisplayableResource)

      Dim manager As New MBusDeviceTemplateManager()
      ' The Using block disposes the form on every path, including when the dialog is cancelled.
      Using form = New SaveTemplateForm(manager) With {.CustomFormTitle = "Save As M-Bus Device Template"}
        form.TemplateName = displayableResource.Resource.Name
        form.ShowDialog(form.Owner)

        ' The resource is copied into the chosen template file only on OK; cancelling writes
        ' nothing.
        If form.DialogResult = DialogResult.OK Then
          MBusDeviceTemplateHelper.CopyResourceToTemplate(DirectCast(displayableResource.Resource, MBusDeviceResource), DirectCast(form.TemplateFile, MBusDeviceTemplateFile))
        End If
      End Using
    End Sub

    Private Sub OnLoadDeviceTemplate(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
      Dim displayableResource = DirectCast(obj, IPDisplayableResource)
      ' Wraps the single device in a one-element array so the same list-based loader serves single
      ' and multiple selection.
      Dim devices = {DirectCast(displayableResource.Resource, MBusDeviceResource)}
      LoadDeviceTemplate(devices.ToList())
    End Sub

    Private Sub OnLoadDeviceTemplates(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
      ' Cast throws if any selected object is not a DisplayableResource.
      ' IsOnlyMBusDeviceResourceSelected is the gate that keeps this handler limited to valid
      ' selections.
      Dim projectableResources = DirectCast(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects.Cast(Of DisplayableResource)().ToList()
      Dim projectResources As New List(Of MBusDeviceResource)()
      For Each projectResource In projectableResources
        projectResources.Add(DirectCast(projectResource.Resource, MBusDeviceResource))
      Next

      LoadDeviceTemplate(projectResources)
    End Sub

    Private Sub LoadDeviceTemplate(ByVal devices As List(Of MBusDeviceResource))
      Using form = New SelectTemplateForm(New MBusDeviceTemplateManager()) With {.CustomFormTitle = "Load M-Bus Device Template"}
        form.Owner = Me.Platform.ResourcesTreeDisplayer
        ' Runs when the user picks a template. Both the file and the loaded info are validated
        ' before any device is touched, so a validation exception leaves all devices unchanged.
        form.SelectionCallback = Sub(template As MBusDeviceTemplateFile)
                                   template.Validate()

                                   Dim templateInfo = DirectCast(template.Load(), MBusDeviceTemplateInfo)
                                   templateInfo.Validate()


                                   Dim performTemplateLoad As Boolean = True

                                   ' The prompt depends on how many devices already have points.
                                   ' With three devices selected and only one holding points, that
                                   ' device is named; with two or more holding points, a generic
                                   ' message is shown. Answering No skips all devices, not just
                                   ' those with points.
                                   Dim devicesWithPoints = devices.FindAll(Function(resource) resource.Points.Value.Count > 0)
                                   If devicesWithPoints.Count > 0 Then
                                     Dim sb As New Text.StringBuilder
                                     If devicesWithPoints.Count > 1 Then
                                       sb.AppendLine("At least one device selected already has points.")
                                     Else
                                       sb.AppendLine(String.Format("Device '{0}' already has points.", devicesWithPoints(0).Name))
                                     End If
                                     sb.AppendLine("Do you wan't to continue?")
                                     If MessageBox.Show(sb.ToString(), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                                       performTemplateLoad = False
                                     End If
                                   End If

                                   If performTemplateLoad Then
                                     ' OfType silently skips any device that does not implement
                                     ' ITemplatable; the others receive the same template info in
                                     ' list order.
                                     For Each templatableResource In devices.OfType(Of ITemplatable)()
                                       templatableResource.LoadTemplate(templateInfo)
                                     Next
                                   End If
                                 End Sub
        form.ShowDialog(form.Owner)
      End Using
    End Sub

    ''' <summary>
    ''' Returns True only if every selected object is a DisplayableResource wrapping an
    ''' MBusDeviceResource. An empty selection yields True.
    ''' </summary>
    Private Overloads Function IsOnlyMBusDeviceResourceSelected(ByVal obj As MultiplePropertyContainerDisplayableObjects)
      For Each displayableObj As DisplayableObject In obj.DisplayableObjects
        If Not TypeOf displayableObj Is DisplayableResource Then
          Return False
        End If

        If Not TypeOf DirectCast(displayableObj, DisplayableResource).Resource Is MBusDeviceResource Then
          Return False
        End If
      Next
      Return True
    End Function

    Protected Sub OnDiscoverDevices(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
      Dim project = Me.Platform.Application.ProjectManager.Project
      ' Discovery talks to the live device, so it stops with an error message before anything is
      ' created.
      If Not project.DevicePlatform.DeviceIsOnline Then
        MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
      End If

      'Discover devices
      Dim discoveredDeviceInfos = Global.Braretix.Gpl.Model.Platforms.Platform.CreateSurrogateInstance(Of MBusDeviceInfoCollection)(project.DevicePlatform)
      Try
        ' A read failure is reported and the handler returns before the selection form or any
        ' resource is created.
        discoveredDeviceInfos.ReadFromDevice(project.DevicePlatform.Device)

      Catch ex As Exception
        MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub  'Nothing more to do...
      End Try

      'Display device selection form
      Dim discoveryManager = Global.Braretix.Gpl.Model.Platforms.Platform.CreateSurrogateInstance(Of MBusDiscoveryManager)(project.DevicePlatform, project.DevicePlatform.Device)
      Using form As New MBusDeviceSelectionForm(discoveryManager)
        form.MultipleSelect = True
        form.SelectableDevices = discoveredDeviceInfos
        form.Project = project

        ' Cancelling or confirming with nothing selected leaves the project untouched.
        If form.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse form.SelectedObjects.Count = 0 Then
          Exit Sub
        End If

        Try
          Cursor.Current = Cursors.WaitCursor

          For Each deviceInfo As MBusDeviceInfo In form.SelectedObjects
            ' Gets the project resource that corresponds to the discovered device info; the
            ' following steps fill it from that info.
            Dim resource = MBusDeviceHelper.GetResourceFromInfo(project, deviceInfo)
            Try
              ' Each device is updated in its own BeginUpdate/EndUpdate batch. The Finally ensures
              ' EndUpdate runs even if copying or saving throws, though later devices are then not
              ' processed.
              resource.BeginUpdate()

              CopyInfoToResource(deviceInfo, resource)
              resource.Save()   'When copy to resource it makes the device uses its resource filter config

              ' Set after Save, so the flag is part of the same update batch but not of what Save
              ' wrote.
              resource.ForceDeviceConfiguration = True
            Finally
              resource.EndUpdate()
            End Try
          Next
        Finally
          Cursor.Current = Cursors.Default
        End Try
      End Using
    End Sub

    Private Sub OnDiscoverPoints(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
      'On récupère l'info sur tous les MBus points connectés sur ce device
      Dim resource = DirectCast(DirectCast(obj.Parent, IPDisplayableResource).Resource, MBusDeviceResource)
      Dim project = resource.Project
      If Not project.DevicePlatform.DeviceIsOnline Then
        MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
      End If

      Dim deviceInfo As MBusDeviceInfo
      Try
        Cursor.Current = Cursors.WaitCursor

        ' Builds the info from the resource's current settings, then fills it from the device. Any
        ' failure shows the message and aborts, and the Finally restores the cursor before the
        ' early exit.
        deviceInfo = GetInfoFromResource(resource)
        deviceInfo.ReadFromDevice(project.DevicePlatform.Device)
      Catch ex As Exception
        MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub  'Nothing more to do...
      Finally
        Cursor.Current = Cursors.Default
      End Try

      Dim discoveryManager = Global.Braretix.Gpl.Model.Platforms.Platform.CreateSurrogateInstance(Of MBusDiscoveryManager)(project.DevicePlatform, project.DevicePlatform.Device)
      Using form As New MBusPointSelectionForm(discoveryManager)
        form.MultipleSelect = True
        form.Resource = resource
        form.DeviceInfo = deviceInfo
        If form.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse form.SelectedObjects.Count = 0 Then
          Exit Sub
        End If

        Try
          Cursor.Current = Cursors.WaitCursor

          For Each info As MBusPointInfo In form.SelectedObjects
            Try
              ' Each selected point is looked up or created, filled from its info and added within
              ' its own update batch.
              resource.BeginUpdate()

              Dim point = MBusPointHelper.GetPointFromInfo(resource, info)
              MBusPointHelper.CopyInfoToPoint(info, point)
              MBusPointHelper.AddPoint(resource, point)
            Finally
              resource.EndUpdate()
            End Try
          Next
        Finally
          Cursor.Current = Cursors.Default
        End Try
      End Using
    End Sub

    ''' <summary>
    ''' Overridable hook used by OnDiscoverDevices so a subclass can change how discovered device
    ''' info maps onto a resource.
    ''' </summary>
    Protected Overridable Sub CopyInfoToResource(ByVal deviceInfo As MBusDeviceInfo, ByVal deviceResource As MBusDeviceResource)
      MBusDeviceHelper.CopyInfoToResource(deviceInfo, deviceResource)
    End Sub

    ''' <summary>
    ''' Overridable hook used by OnDiscoverPoints to build the device info that is then read from
    ''' the device.
    ''' </summary>
    Protected Overridable Function GetInfoFromResource(ByVal deviceResource As MBusDeviceResource) As MBusDeviceInfo
      Return MBusDeviceHelper.GetInfoFromResource(deviceResource)
    End Function

#End Region

  End Class

End Namespace
