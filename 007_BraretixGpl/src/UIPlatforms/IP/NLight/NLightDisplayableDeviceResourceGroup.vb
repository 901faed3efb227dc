#Region " Imports "

Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model.Configuration.IP.NLight.Import
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Configuration.Synchronization.IP.NLight



#End Region ' Imports 

Namespace UIPlatforms.IP.NLight

''' <summary>
''' Tree group that lists the project's nLight device resources. It has one
''' NLightDisplayableDeviceModelGroup child per model name, and devices without a model are placed
''' directly under it. It also supplies the sort order for its children.
''' </summary>
Public Class NLightDisplayableDeviceResourceGroup
    Inherits DisplayableObjectGroup
    Implements IDisposable, IDisplayableObjectSortComparisonProvider

#Region " Fields "

    ' Is in process of manually changing the device model ?
    Private m_ManualChange As Boolean

    ' Resource manager
    Private m_ResourceManager As ResourceManager

    'tricks: multi device models are currently globally dealled as one group based on the first sorted model.
    'This keeps a list of the current managed devices in order to avoid filtering for each updates.
    Private m_DevicesResources As New HashSet(Of NLightDeviceResource)

    'Recently changed resource model, requires reset of the handled device models from the updated resource.
    Private m_InUpdateModelChangedDevicesResources As New Dictionary(Of NLightDeviceResource, String)

#End Region 'Fields

#Region " Properties "

    ''' <summary>
    ''' Gets the resource manager.
    ''' </summary>
    Public ReadOnly Property ResourceManager As ResourceManager
        Get
            Return m_ResourceManager
        End Get
    End Property

#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="NLightDisplayableDeviceResourceGroup" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="displayName">Name of the displayed.</param>
    ''' <param name="resourceManager">The resource manager.</param>
    Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal resourceManager As ResourceManager)
        MyBase.New(parent, displayName)

        ' The manager's events hold these handlers, and with them this group, until Dispose
        ' removes them.
        AddHandler resourceManager.ResourceAdded, AddressOf OnResourceAdded
        AddHandler resourceManager.ResourceRemoved, AddressOf OnResourceRemoved

        Me.m_ResourceManager = resourceManager

        ' Actions
        Me.Actions.Add(New DisplayableObjectAction _
            ("Add", "Add", GplApplication.GetApplicationImage("Plus"), AddressOf OnAddAction) With {.Shortcut = Shortcut.Ins})
        Me.Actions.Add(New DisplayableObjectAction _
            ("ImportFromDevice", "Import From Device", GplApplication.GetApplicationImage("Open"), AddressOf OnImportAction) With {.BeginGroup = True})
        Me.Actions.Add(New DisplayableObjectAction _
            ("RefreshStatuses", "Refresh Statuses", GplApplication.GetResourceImage("RepeatHS"), AddressOf OnRefreshAction, AddressOf OnQueryRefreshAction) With {.BeginGroup = True})
        Me.Actions.Add(New DisplayableObjectAction _
            ("Clear", "Clear", GplApplication.GetApplicationImage("Delete"), AddressOf OnClearAction, AddressOf OnQueryClearAction) With {.BeginGroup = True})


        ' Devices already in the manager when the group is created are loaded here; later ones
        ' arrive through OnResourceAdded.
        For Each NlightDeviceResource As NLightDeviceResource In resourceManager.GetResources(Of NLightDeviceResource)(True)
            'First register the device to accurately set the list of sibling models.
            RegisterDeviceResource(NlightDeviceResource)

            'We register all the devices.
            AddDeviceToDisplayableObjects(NlightDeviceResource)
        Next

    End Sub

    ''' <summary>
    ''' Releases the event handlers and the registered device resources.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose

        RemoveHandler ResourceManager.ResourceAdded, AddressOf OnResourceAdded
        RemoveHandler ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        ' Dispose detaches the manager handlers and the per-device handlers of every registered
        ' device; the tree nodes are left in place.
        For Each NlightDeviceResource As NLightDeviceResource In m_DevicesResources
            RemoveHandler NlightDeviceResource.ResourcePropertyChanged, AddressOf OnDeviceResourcePropertyChanged
            RemoveHandler NlightDeviceResource.BatchUpdateFinished, AddressOf OnDeviceBatchUpdateFinished
        Next
        m_DevicesResources.Clear()

    End Sub

    ''' <summary>
    ''' Reacts if a new resource is added to the manager.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="ResourceEventArgs" /> instance containing the event data.</param>
    Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)

        Dim treeDisplayer As CommonObjectTreeDisplayer = DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer
        ' Resource events can arrive off the UI thread. The handler re-posts itself to the tree
        ' displayer's thread and returns, so tree nodes are only changed on that thread.
        If treeDisplayer IsNot Nothing AndAlso treeDisplayer.InvokeRequired Then
            treeDisplayer.BeginInvoke(New Action(Of Object, Object)(AddressOf OnResourceAdded), sender, e)
        Else
            ' The Contains check skips devices already registered, for example those loaded by the
            ' constructor.
            If TypeOf e.Resource Is NLightDeviceResource AndAlso Not m_DevicesResources.Contains(CType(e.Resource, NLightDeviceResource)) Then
                'First register the device to accurately set the list of sibling models.
                RegisterDeviceResource(CType(e.Resource, NLightDeviceResource))

                'We register all the devices.
                AddDeviceToDisplayableObjects(CType(e.Resource, NLightDeviceResource))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reacts if a resource has been removed from the manager.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="ResourceEventArgs" /> instance containing the event data.</param>
    Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)

        Dim treeDisplayer As CommonObjectTreeDisplayer = DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer
        ' The tree's extensions are set up (a removal may come then) before its window is shown.
        If treeDisplayer IsNot Nothing AndAlso treeDisplayer.InvokeRequired Then
            treeDisplayer.BeginInvoke(New Action(Of Object, Object)(AddressOf OnResourceRemoved), sender, e)
        Else
            ' Only removals with a Context of 0 change anything; any other removal leaves the node
            ' and the device's event subscriptions in place.
            If e.Context = 0 AndAlso TypeOf e.Resource Is NLightDeviceResource Then
                'We unregister all the current devices and their models.
                UnregisterDeviceResource(CType(e.Resource, NLightDeviceResource))

                'We update all the devices.
                RemoveDeviceFromDisplayableObjects(CType(e.Resource, NLightDeviceResource))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reacts if a device resource has been modified.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="ResourcePropertyChangedEventArgs" /> instance containing the event data.</param>
    Private Sub OnDeviceResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)

        Dim treeDisplayer As CommonObjectTreeDisplayer = DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer
        If treeDisplayer.InvokeRequired Then
            treeDisplayer.BeginInvoke(New Action(Of Object, Object)(AddressOf OnDeviceResourcePropertyChanged), sender, e)
        Else
            ' Only Model changes that really changed the value are handled, and none while a
            ' manual change is in progress.
            If Not Me.m_ManualChange AndAlso e.RootEvent.Property.Name = "Model" AndAlso e.RootEvent.ValueChanged AndAlso TypeOf e.Resource Is NLightDeviceResource Then
                ' A change between Nothing and an empty string needs no move, because both resolve
                ' to this group itself in FindModelDisplayableObject.
                If Not String.IsNullOrEmpty(e.RootEvent.OldValue) OrElse Not String.IsNullOrEmpty(e.RootEvent.NewValue) Then
                    If Not CType(e.Resource, NLightDeviceResource).InUpdate Then
                        OnDeviceModelChanged(e)
                    Else
                        ' While the device is in a batch update, the move is deferred to
                        ' BatchUpdateFinished. Only the first old model per device is kept, so A
                        ' to B to C inside one update gives a single move from A to C.
                        If Not m_InUpdateModelChangedDevicesResources.ContainsKey(CType(e.Resource, NLightDeviceResource)) Then m_InUpdateModelChangedDevicesResources.Add(CType(e.Resource, NLightDeviceResource), e.RootEvent.OldValue)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reacts if a device resource has been modified.
    ''' </summary>
    ''' <param name="e">The <see cref="ResourcePropertyChangedEventArgs" /> instance containing the event data.</param>
    Private Sub OnDeviceModelChanged(ByVal e As ResourcePropertyChangedEventArgs)
        Dim treeDisplayer As Control = DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer
        ' The move is posted even when already on the UI thread, so it runs after the current
        ' property-change handling has returned.
        treeDisplayer?.BeginInvoke( _
            New Action(Of Object)(Sub(args)
                                      ' The displayer can be disposed before the posted call runs,
                                      ' and the move is skipped then.
                                      If Not treeDisplayer.IsDisposed Then
                                          Me.MoveDeviceDisplayableObject(args.Resource, args.RootEvent.OldValue, args.RootEvent.NewValue)
                                      End If
                                  End Sub), e)
    End Sub

    ''' <summary>
    ''' Reacts upon Batch Update finished.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub OnDeviceBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
        Dim oldModel As String = Nothing
        If m_InUpdateModelChangedDevicesResources.TryGetValue(CType(sender, NLightDeviceResource), oldModel) Then
            ' The entry is removed before the move, so a later batch end for the same device does
            ' not repeat it.
            m_InUpdateModelChangedDevicesResources.Remove(CType(sender, NLightDeviceResource))
            Dim manualChange = Me.m_ManualChange
            ' Property-changed events raised while the node is being moved are ignored through
            ' m_ManualChange. The flag is reset only if this call set it, so an enclosing manual
            ' change keeps its flag.
            If Not manualChange Then Me.m_ManualChange = True
            Try
                ' The target is the model the device holds now, at the end of the batch, not a
                ' value reported during it.
                MoveDeviceDisplayableObject(CType(sender, NLightDeviceResource), oldModel, CType(sender, NLightDeviceResource).Model.Value)
            Finally
                If Not manualChange Then Me.m_ManualChange = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns true if the device resource is already registered.
    ''' </summary>
    ''' <param name="deviceResource">The device resource to check.</param>
    ''' <returns><c>True</c> if the device resource is registered.</returns>
    Private Function IsDeviceResourceRegistered(deviceResource As NLightDeviceResource) As Boolean
        Return m_DevicesResources.Contains(deviceResource)
    End Function

    ''' <summary>
    ''' Register a device resource.
    ''' </summary>
    ''' <param name="deviceResource">The device resource to register.</param>
    Private Sub RegisterDeviceResource(deviceResource As NLightDeviceResource)
        ' The guard keeps the handlers attached once per resource; a second AddHandler would make
        ' each property change be handled twice.
        If Not m_DevicesResources.Contains(deviceResource) Then
            m_DevicesResources.Add(deviceResource)
            AddHandler deviceResource.ResourcePropertyChanged, AddressOf OnDeviceResourcePropertyChanged
            AddHandler deviceResource.BatchUpdateFinished, AddressOf OnDeviceBatchUpdateFinished
        End If
    End Sub

    ''' <summary>
    ''' Unregister a device resource.
    ''' </summary>
    ''' <param name="deviceResource">The device resource to unregister.</param>
    Private Sub UnregisterDeviceResource(deviceResource As NLightDeviceResource)
        ' Unregistering a resource that is not registered does nothing.
        If m_DevicesResources.Contains(deviceResource) Then
            m_DevicesResources.Remove(deviceResource)
            RemoveHandler deviceResource.ResourcePropertyChanged, AddressOf OnDeviceResourcePropertyChanged
            RemoveHandler deviceResource.BatchUpdateFinished, AddressOf OnDeviceBatchUpdateFinished
        End If
    End Sub

    ''' <summary>
    ''' Returns the device model displayable object matching the model, nothing if not found.
    ''' </summary>
    ''' <param name="model">The device model displayable object to return.</param>
    ''' <returns>The device model displayable object or Nothing if not found.</returns>
    Private Function FindModelDisplayableObject(model As String) As DisplayableObjectGroup
        Dim group As DisplayableObjectGroup = Me
        ' An empty or missing model maps to this group, so such devices are listed directly here.
        ' Otherwise only a child group whose display name equals the model exactly (ordinal,
        ' case-sensitive) is returned, or Nothing.
        If Not String.IsNullOrEmpty(model) Then
            Return Enumerable.OfType(Of DisplayableObjectGroup)(Me.DisplayableObjects).FirstOrDefault(Function(displayedGroup As DisplayableObjectGroup) String.Equals(displayedGroup.DisplayName, model))
        End If
        Return group
    End Function

    ''' <summary>
    ''' Returns the device displayable object matching the availability info, nothing if not found.
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    ''' <returns>The device displayable object or Nothing if not found.</returns>
    Private Function FindDeviceDisplayableObject(deviceResource As NLightDeviceResource) As IPDisplayableResource
        Return FindDeviceDisplayableObject(deviceResource, deviceResource.Model.Value)
    End Function

    ''' <summary>
    ''' Returns the device displayable object matching the availability info, nothing if not found.
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    ''' <returns>The device displayable object or Nothing if not found.</returns>
    Private Function FindDeviceDisplayableObject(deviceResource As NLightDeviceResource, model As String) As IPDisplayableResource
        Dim ModelDisplayableObject As Braretix.Network.Win.ObjectTree.DisplayableObjectGroup = FindModelDisplayableObject(model)
        If ModelDisplayableObject Is Nothing Then Return Nothing
        ' Nodes are matched by resource reference and only under the given model's group; a node
        ' under another group is not found here.
        Return Enumerable.OfType(Of IPDisplayableResource)(ModelDisplayableObject.DisplayableObjects).FirstOrDefault(Function(obj As IPDisplayableResource) obj.Resource Is deviceResource)
    End Function

    ''' <summary>
    ''' Returns the model displayable object matching the device model
    ''' <para>Adds the model if it does not exist.</para>
    ''' </summary>
    ''' <param name="model">The device model.</param>
    ''' <returns>The model displayable object.</returns>
    Private Function AddModelToDisplayableObjects(model As String) As Braretix.Network.Win.ObjectTree.DisplayableObjectGroup
        Dim ModelDisplayableObject As Braretix.Network.Win.ObjectTree.DisplayableObjectGroup = FindModelDisplayableObject(model)
        ' For an empty model the lookup returns this group, so no sub-group with an empty name is
        ' ever created.
        If ModelDisplayableObject IsNot Nothing Then Return ModelDisplayableObject
        Dim displayedGroup = New NLightDisplayableDeviceModelGroup(Me, model)
        Me.DisplayableObjects.Add(displayedGroup)
        Return displayedGroup
    End Function

    ''' <summary>
    ''' Returns the device displayable object matching the model.
    ''' <para>Adds the device model and object if it does not exist.</para>
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    ''' <returns>The newly added device displayable object.</returns>
    Private Function AddDeviceToDisplayableObjects(deviceResource As NLightDeviceResource) As IPDisplayableResource
        Return AddDeviceToDisplayableObjects(deviceResource, deviceResource.Model.Value)
    End Function

    ''' <summary>
    ''' Returns the device displayable object matching the model.
    ''' <para>Adds the device model and object if it does not exist.</para>
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    ''' <returns>The newly added device displayable object.</returns>
    Private Function AddDeviceToDisplayableObjects(deviceResource As NLightDeviceResource, model As String) As IPDisplayableResource
        Dim ModelDisplayableObject As Braretix.Network.Win.ObjectTree.DisplayableObjectGroup = AddModelToDisplayableObjects(model)
        ' Matching is by reference to the resource, so calling this again for a device already
        ' shown reuses its node instead of adding a second one.
        Dim deviceDisplayable As IPDisplayableResource = Enumerable.OfType(Of IPDisplayableResource)(ModelDisplayableObject.DisplayableObjects).FirstOrDefault(Function(displayableResource As IPDisplayableResource) displayableResource.Resource Is deviceResource)
        If deviceDisplayable Is Nothing Then
            deviceDisplayable = New IPDisplayableResource(ModelDisplayableObject, deviceResource)
            ModelDisplayableObject.DisplayableObjects.Add(deviceDisplayable)
        End If
        Return deviceDisplayable
    End Function

    ''' <summary>
    ''' Removes the device displayable object matching the availability info, removes the model displayable too when empty.
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    Private Sub RemoveDeviceFromDisplayableObjects(deviceResource As NLightDeviceResource)
        RemoveDeviceFromDisplayableObjects(deviceResource, deviceResource.Model.Value)
    End Sub


    ''' <summary>
    ''' Removes the device displayable object matching the availability info, removes the model displayable too when empty.
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    Private Sub RemoveDeviceFromDisplayableObjects(deviceResource As NLightDeviceResource, model As String)
        Dim ModelDisplayableObject As Braretix.Network.Win.ObjectTree.DisplayableObjectGroup = FindModelDisplayableObject(model)
        If ModelDisplayableObject Is Nothing Then Exit Sub

        Dim deviceDisplayable As IPDisplayableResource = Enumerable.OfType(Of IPDisplayableResource)(ModelDisplayableObject.DisplayableObjects).FirstOrDefault(Function(displayableResource As IPDisplayableResource) displayableResource.Resource Is deviceResource)
        If deviceDisplayable IsNot Nothing Then
            deviceDisplayable.Parent.DisplayableObjects.Remove(deviceDisplayable)
            deviceDisplayable.Dispose()
        End If

        ' Only model sub-groups are dropped when they become empty; this group stays even with no
        ' devices.
        If ModelDisplayableObject IsNot Me AndAlso ModelDisplayableObject.DisplayableObjects.Count = 0 Then
            ModelDisplayableObject.Parent.DisplayableObjects.Remove(ModelDisplayableObject)
        End If
    End Sub

    ''' <summary>
    ''' Moves a displayable object to an other model group, creates the target group if missing and removes the previous model group when empty.
    ''' </summary>
    ''' <param name="deviceResource">The device resource.</param>
    ''' <param name="oldModel">The old device model.</param>
    ''' <param name="newModel">The new device model.</param>
    Private Sub MoveDeviceDisplayableObject(deviceResource As NLightDeviceResource, oldModel As String, newModel As String)
        Dim isSelected As Boolean = False
        Dim DisplayedDeviceResource = FindDeviceDisplayableObject(deviceResource, oldModel)
        ' The selection follows the device only when it was the single selected object.
        If DisplayedDeviceResource IsNot Nothing AndAlso Me.TreeManager.SelectedObjects.Count = 1 AndAlso Me.TreeManager.SelectedObjects.Contains(DisplayedDeviceResource) Then isSelected = True

        ' The new node is added and selected before the old one is removed, so the selection moves
        ' to a node already in the tree.
        Dim newDisplayedDeviceResource = AddDeviceToDisplayableObjects(deviceResource, newModel)
        If isSelected Then Me.TreeManager.RequestSelection(newDisplayedDeviceResource)

        If DisplayedDeviceResource IsNot Nothing AndAlso DisplayedDeviceResource IsNot newDisplayedDeviceResource Then
            DisplayedDeviceResource.Parent.DisplayableObjects.Remove(DisplayedDeviceResource)
            DisplayedDeviceResource.Dispose()
            Dim ModelDisplayableObject As Braretix.Network.Win.ObjectTree.DisplayableObjectGroup = DirectCast(DisplayedDeviceResource.Parent, Braretix.Network.Win.ObjectTree.DisplayableObjectGroup)
            ' This group itself is never removed; a model sub-group is removed once its last
            ' device node is gone.
            If ModelDisplayableObject IsNot Me AndAlso ModelDisplayableObject.DisplayableObjects.Count = 0 Then
                ModelDisplayableObject.Parent.DisplayableObjects.Remove(ModelDisplayableObject)
            End If
        End If
    End Sub

#Region " Actions "

    ''' <summary>
    ''' Called to check the validity of the Clear action.
    ''' </summary>
    ''' <param name="action">The action.</param>
    ''' <param name="obj">The parent displayable object.</param>
    ''' <returns><c>True</c> if the item can clear the referenced resources.</returns>
    Private Function OnQueryClearAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
        ' Clear is enabled only when at least one nLight device resource exists; Count.Equals(0) =
        ' False means a non-zero count.
        Return Me.ResourceManager.GetResources(Of NLightDeviceResource)(True).Count.Equals(0) = False
    End Function

    ''' <summary>
    ''' Called on Clear action.
    ''' </summary>
    ''' <param name="action">The action.</param>
    ''' <param name="obj">The parent displayable object.</param>
    Private Sub OnClearAction(action As DisplayableObjectAction, obj As IDisplayableObject)
        If MessageBox.Show("Are-you sure you want to delete the current nLight devices ?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                obj.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                NLightResourceHelper.DeleteNLightDeviceResources(Me.ResourceManager.Project)
                obj.TreeManager.RefreshSelection()
            Finally
                ' The batch update is closed in Finally even if the deletion throws, but only when
                ' it is still open.
                If obj.TreeManager.InBatchUpdate Then obj.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Called on Add action.
    ''' </summary>
    ''' <param name="action">The action.</param>
    ''' <param name="obj">The parent displayable object.</param>
    Private Sub OnAddAction(action As DisplayableObjectAction, obj As IDisplayableObject)
        Dim index = m_ResourceManager.GetFirstResourceIndex(GetType(NLightDeviceResource), True)
        Dim resourceInfo As Braretix.Gpl.Model.Configuration.ResourceUsageInfo = Me.ResourceManager.Project.DevicePlatform.CreateResource(GetType(NLightDeviceResource), index)
        ResourceManager.AddResourceInfo(resourceInfo)
        ' Selecting the new device depends on its node already being in the tree when this lookup
        ' runs. The match is by reference to the new resource info.
        Dim displayableResource As Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource = TreeManager.FindObject(Of Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource)(Me.DisplayableObjects, Function (x As Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource) x.Resource Is resourceInfo)
        Me.TreeManager.RequestSelection(displayableResource)
    End Sub

    ''' <summary>
    ''' Called on Import From Device action.
    ''' </summary>
    ''' <param name="action">The action.</param>
    ''' <param name="obj">The parent displayable object.</param>
    Private Sub OnImportAction(action As DisplayableObjectAction, obj As IDisplayableObject)
        If Not Me.ResourceManager.Project.DevicePlatform.DeviceIsOnline Then
            MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim availableDevices As New NLightDeviceInfoCollection()
        Try
            ' An exception from the read is reported and stops the import. The number of entries
            ' the collection holds afterwards decides whether the import goes on.
            availableDevices.ReadFromDevice(Me.ResourceManager.Project.DevicePlatform.Device)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If availableDevices.Count = 0 Then
            MessageBox.Show("No nLight devices available.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim importWorker As New NLightImportWorker(Me.ResourceManager.Project)
        ' The state handler is attached only while the selection dialog is open. It is detached in
        ' Finally even if the dialog throws.
        AddHandler importWorker.StateChanged, AddressOf OnImportWorkerStateChanged

        Try
            Using selectionForm As New NLightDeviceImportSelectionForm()
                selectionForm.MultipleSelect = True
                selectionForm.ImportWorker = importWorker
                selectionForm.Objects = availableDevices.Cast(Of Object).ToList()
                selectionForm.SelectionCallback = _
                    Sub(selectedObjects As List(Of Object))
                        ' Closing the dialog with nothing selected starts no import.
                        If selectedObjects.Count > 0 Then
                            importWorker.ImportAsync(New NLightDeviceImportRequest(Me.ResourceManager.Project, selectedObjects.Cast(Of NLightDeviceInfo), DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer))
                        End If
                    End Sub
                selectionForm.Owner = DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer
                selectionForm.ShowDialog(selectionForm.Owner)
            End Using
        Finally
            RemoveHandler importWorker.StateChanged, AddressOf OnImportWorkerStateChanged
        End Try

    End Sub

    ''' <summary>
    ''' Called when the import worker state changed.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">Instance containing the event data.</param>
    Private Sub OnImportWorkerStateChanged(ByVal sender As Object, ByVal e As NLightImportWorkerStateChangedEventArgs)

        Dim treeDisplayer As CommonObjectTreeDisplayer = DirectCast(DirectCast(Me.TreeManager, IPResourceConfigurationManager).Application.UIPlatform, IPUIPlatform).ResourcesTreeDisplayer
        If treeDisplayer.InvokeRequired Then
            treeDisplayer.BeginInvoke(New Action(Of Object, Object)(AddressOf OnImportWorkerStateChanged), sender, e)
            Exit Sub
        End If

        Select Case e.NewState
            Case NLightImportWorkerState.Working
                ' Working opens a batch update only if none is open, and Ready closes whichever
                ' one is open, so repeated state changes never nest batches.
                If Not Me.TreeManager.InBatchUpdate Then
                    Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                End If
            Case NLightImportWorkerState.Idle
                If Me.TreeManager.InBatchUpdate Then
                    Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Called to check the validity of the Refresh action.
    ''' </summary>
    ''' <param name="action">The action.</param>
    ''' <param name="obj">The parent displayable object.</param>
    ''' <returns><c>True</c> if the item can refresh the statuses of the referenced resources.</returns>
    Private Function OnQueryRefreshAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
        ' The refresh is enabled only when at least one nLight device resource exists.
        Return Me.ResourceManager.GetResources(Of NLightDeviceResource)(True).Count.Equals(0) = False
    End Function

    ''' <summary>
    ''' Called on Refresh action.
    ''' </summary>
    ''' <param name="action">The action.</param>
    ''' <param name="obj">The parent displayable object.</param>
    Private Sub OnRefreshAction(action As DisplayableObjectAction, obj As IDisplayableObject)
        If Not Me.ResourceManager.Project.DevicePlatform.DeviceIsOnline Then
            MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The wait cursor is restored in Finally even when the synchronization throws.
        Cursor.Current = Cursors.WaitCursor

        Try
            Dim sync As New NLightConfigurationSynchronizer(Me.ResourceManager.Project.DevicePlatform, Me.ResourceManager.Project)
            'Keeps the model, read status data only.
            sync.SynchronizeNLightDeviceResourceConfigurations(True)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Sorting "

    ''' <summary>
    ''' Gets the comparison used to sort the displayable objects.
    ''' </summary>
    Private ReadOnly Property SortComparison As System.Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
        Get
            ' A new delegate is returned on each read. It reads TreeManager state at compare time,
            ' not when the delegate is obtained.
            Return New System.Comparison(Of IDisplayableObject)(AddressOf CompareDisplayableObjects)
        End Get
    End Property

    ''' <summary>
    ''' Compares two displayable objects, keeps the order while in batch update.
    ''' </summary>
    ''' <param name="obj1">The first object.</param>
    ''' <param name="obj2">The second object.</param>
    ''' <returns>The comparison result.</returns>
    Private Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        Dim result As Integer
        ' During a batch update every pair compares equal, so no name ordering is applied until
        ' the batch ends.
        If Me.TreeManager.InBatchUpdate Then
            result = 0
        Else
            result = CompareDisplayableTreeNodeObjects(obj1, obj2)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Compares two displayable objects, groups first then by display name.
    ''' </summary>
    ''' <param name="obj1">The first object.</param>
    ''' <param name="obj2">The second object.</param>
    ''' <returns>The comparison result.</returns>
    Private Function CompareDisplayableTreeNodeObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        Dim result As Integer
        ' Groups sort before devices in either sort order. For a group against a device,
        ' Comparer.Default.Compare(True, False) is 1, which is negated to -1, so the group comes
        ' first.
        If (TypeOf obj1 Is DisplayableObjectGroup) <> (TypeOf obj2 Is DisplayableObjectGroup) Then
            result = -1 * Comparer.Default.Compare(TypeOf obj1 Is DisplayableObjectGroup, TypeOf obj2 Is DisplayableObjectGroup)
        Else
            ' Names compare through Comparer.Default, which is culture-sensitive and orders a
            ' Nothing name lowest.
            result = Comparer.Default.Compare(obj1.DisplayName, obj2.DisplayName)
            ' Descending order reverses only the name comparison, never the group-first rule
            ' above.
            If DirectCast(Me.TreeManager, DisplayableResourceManager).SortOrder = SortOrder.Descending Then
                result = result * -1
            End If
        End If
        Return result
    End Function

#End Region

#End Region 'Methods

End Class
End Namespace
