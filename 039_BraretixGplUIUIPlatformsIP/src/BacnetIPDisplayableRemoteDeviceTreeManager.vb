' Builds and maintains a selection tree of remote BACnet/IP devices and their objects, driven by
' events from a discovery manager. The constructor creates one root group node and subscribes to
' the manager's events, and Dispose removes those subscriptions. StartDiscovery empties the root
' group's device collection and starts discovery, and each discovered device's info is added to
' that collection. Expand and Refresh mark a device as expanding and ask the manager to read its
' objects; when a read finishes, the handler moves to the main form's thread and rebuilds that
' device's object-type and object children inside a batch update. The current selection is kept
' separately as raw info objects, checked by ValidateSelectedObjects and handed to
' SelectionAddingCallback.
Imports Braretix.Gpl.Model.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports NLog
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Public Class BacnetIPDisplayableRemoteDeviceTreeManager
  Inherits DisplayableObjectTreeManager
  Implements IDisplayControlProvider

#Region "Private Constants"
  Private Const DefaultDisplayName As String = "Remote BACnet Device Object Selection"
  Private Const RootNodeDisplayName As String = "BACnet Devices"
#End Region

  ''' <summary>
  ''' Default for both instance selection properties; the discovery handler treats any negative
  ''' value as "no specific device".
  ''' </summary>
  Public Const InvalidDeviceInstanceNumber As Integer = -1

#Region "Private Fields"

  Private m_Application As GplApplication
  Private m_DisplayName As String
  Private m_DiscoveryManager As BacnetIPRemoteDeviceDiscoveryManager
  Private m_RemoteDevicesRoot As BacnetIPDisplayableRemoteDeviceGroup

  ''' <summary>
  ''' Holds info objects rather than tree nodes. SetSelectedObjects replaces its contents, and
  ''' validation and adding read it.
  ''' </summary>
  Private m_SelectedRemoteDeviceObjects As New List(Of Object)


#End Region

#Region "Debug"
  Private Property Logger As NLog.Logger = NLog.LogManager.GetLogger("RemoteDeviceTreeManager")
#End Region


#Region "Public Properties"

  Public ReadOnly Property SelectedRemoteDeviceObjects As ReadOnlyCollection(Of Object)
    Get
      ' The read-only wrapper is a view over the live list, so it reflects later calls to
      ' SetSelectedObjects.
      Return New ReadOnlyCollection(Of Object)(m_SelectedRemoteDeviceObjects)
    End Get
  End Property

  Public Property SelectionAddingCallback As Action(Of IEnumerable(Of Object))
  ''' <summary>
  ''' When set, this callback replaces the default validation rules entirely, including the
  ''' empty-selection check.
  ''' </summary>
  Public Property CustomValidationCallback As Action(Of IEnumerable(Of Object))

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return m_DisplayName
    End Get
  End Property

  Public ReadOnly Property DiscoveryManager As BacnetIPRemoteDeviceDiscoveryManager
    Get
      Return m_DiscoveryManager
    End Get
  End Property

  Public Property InitialDeviceInstanceSelection As Integer = InvalidDeviceInstanceNumber

  ''' <summary>
  ''' Example: with 1200, only device 1200 is added when discovered and 1201 is skipped; with -1
  ''' both are added.
  ''' </summary>
  Public Property SingleDeviceInstanceSelection As Integer = InvalidDeviceInstanceNumber

#End Region

#Region "Public Events"

  Public Event DiscoveryStateChanged(sender As Object, e As DiscoveryStateChangedEventArgs)
  Public Event SelectionChanged(sender As Object, e As EventArgs)
  Public Event RequestCurrentSelectionAdding(sender As Object, e As EventArgs)
  Public Event ErrorOccurred(sender As Object, e As DiscoveryErrorEventArgs)

#End Region

#Region "Constructors/Destructor"

  Public Sub New(application As GplApplication, discoveryManager As BacnetIPRemoteDeviceDiscoveryManager)
    Me.New(application, discoveryManager, DefaultDisplayName)
  End Sub

  Public Sub New(application As GplApplication, discoveryManager As BacnetIPRemoteDeviceDiscoveryManager, displayName As String)
    ' The root node is created before anything else and is placed in both DisplayableObjects and
    ' SelectedObjects, so the tree starts with the root selected.
    m_RemoteDevicesRoot = New BacnetIPDisplayableRemoteDeviceGroup(Me, New BacnetIPRemoteDeviceGroupInfo(RootNodeDisplayName))
    DisplayableObjects.Add(m_RemoteDevicesRoot)

    SelectedObjects.Add(m_RemoteDevicesRoot)

    m_Application = application
    m_DiscoveryManager = discoveryManager
    m_DisplayName = displayName

    ' Each subscription here must have a matching RemoveHandler in Dispose.
    AddHandler m_DiscoveryManager.DiscoveryProcessDeviceDiscovered, AddressOf OnDiscoveryProcessDeviceDiscovered
    AddHandler m_DiscoveryManager.DiscoveryProcessProgressChanged, AddressOf OnDiscoveryProgressStateChanged
    AddHandler m_DiscoveryManager.DiscoveryProcessFinished, AddressOf OnDiscoveryProcessFinished
    AddHandler m_DiscoveryManager.ErrorDetected, AddressOf OnDiscoveryManagerErrorDetected
    AddHandler m_DiscoveryManager.DeviceObjectsReadQueued, AddressOf OnDeviceObjectsReadQueued
    AddHandler m_DiscoveryManager.DeviceObjectsReadFinished, AddressOf OnDeviceObjectsReadFinished
    AddHandler m_DiscoveryManager.DevicesObjectsBatchReadFinished, AddressOf OnDevicesObjectsBatchReadFinished
  End Sub

  ''' <summary>
  ''' Unsubscribes the same seven handlers before base disposal, so the discovery manager stops
  ''' calling into a disposed tree.
  ''' </summary>
  Public Overrides Sub Dispose()
    RemoveHandler m_DiscoveryManager.DiscoveryProcessDeviceDiscovered, AddressOf OnDiscoveryProcessDeviceDiscovered
    RemoveHandler m_DiscoveryManager.DiscoveryProcessProgressChanged, AddressOf OnDiscoveryProgressStateChanged
    RemoveHandler m_DiscoveryManager.DiscoveryProcessFinished, AddressOf OnDiscoveryProcessFinished
    RemoveHandler m_DiscoveryManager.ErrorDetected, AddressOf OnDiscoveryManagerErrorDetected
    RemoveHandler m_DiscoveryManager.DeviceObjectsReadQueued, AddressOf OnDeviceObjectsReadQueued
    RemoveHandler m_DiscoveryManager.DeviceObjectsReadFinished, AddressOf OnDeviceObjectsReadFinished
    RemoveHandler m_DiscoveryManager.DevicesObjectsBatchReadFinished, AddressOf OnDevicesObjectsBatchReadFinished

    MyBase.Dispose()
  End Sub

#End Region

#Region "Multiple Selection Actions"

  ''' <summary>
  ''' Only remote device nodes are kept from the selection. With no devices, the result has no
  ''' actions.
  ''' </summary>
  Public Overrides Function CreateMultipleSelectionObject(selectedObjects As List(Of IDisplayableObject)) As MultipleDisplayableObject
    Dim retVal As MultiplePropertyContainerDisplayableObjects

    retVal = New MultiplePropertyContainerDisplayableObjects(Me)

    Dim devices = selectedObjects.OfType(Of BacnetIPDisplayableRemoteDevice).ToList
    If devices.Count > 0 Then
      retVal.DisplayableObjects.AddRange(devices)

      ' Expand action only possible if at least one selected remote device is in the discovered
      ' state (not expanded)
      If devices.Any(Function(dev) dev.DisplayableObjects.Count = 0) Then
        retVal.Actions.Add(New DisplayableObjectAction(
                           "ExpandMultiple",
                           "Expand",
                           GplApplication.GetApplicationImage("Plus"),
                           AddressOf OnRefreshRemoteDevices))
      End If

      retVal.Actions.Add(New DisplayableObjectAction(
                         "RefreshMultiple",
                         "Refresh",
                         GplApplication.GetApplicationImage("Synchronize"),
                         AddressOf OnRefreshRemoteDevices))
    End If

    Return retVal
  End Function

  ''' <summary>
  ''' Both multi-selection actions are routed here and told apart by their key.
  ''' </summary>
  Protected Overridable Sub OnRefreshRemoteDevices(action As DisplayableObjectAction, obj As MultiplePropertyContainerDisplayableObjects)

    Dim devices = obj.DisplayableObjects.OfType(Of BacnetIPDisplayableRemoteDevice).ToList
    Select Case action.Key
      Case "ExpandMultiple"
        ExpandRemoteDevices(devices)
      Case "RefreshMultiple"
        RefreshRemoteDevices(devices)
    End Select
  End Sub

#End Region

#Region "Private Methods"

  Private Sub OnDiscoveryProcessDeviceDiscovered(sender As Object, e As DeviceDiscoveredEventArgs)

    ' Devices are matched by instance number value, so a device reported again during discovery is
    ' not added twice.
    Dim foundRemoteDevice = FindObject(Of BacnetIPDisplayableRemoteDevice)(Function(obj) CType(obj.Container, BacnetIPRemoteDeviceInfo).InstanceNumber.Value = e.DeviceInfo.InstanceNumber.Value)
    If foundRemoteDevice Is Nothing Then
      Logger.Debug($"New remote device {e.DeviceInfo.Name.Value} discovered.")

      ' Add the newly discovered device to the tree only if it has the selected
      ' instance number if the user selected one or if no specific device was selected.
      If SingleDeviceInstanceSelection < 0 OrElse e.DeviceInfo.InstanceNumber.Value = SingleDeviceInstanceSelection Then
        Logger.Debug($"Newly discovered remote device {e.DeviceInfo.Name.Value} added to the tree.")

        ' Only the root group's info collection is changed here.
        DirectCast(m_RemoteDevicesRoot.Container, BacnetIPRemoteDeviceGroupInfo).RemoteDevices.Value.Add(e.DeviceInfo)
      End If
    End If
  End Sub

  Private Sub OnDiscoveryProcessFinished(sender As Object, e As EventArgs)

    Logger.Debug($"OnDiscoveryProcessFinished (raised)")

    RaiseEvent DiscoveryStateChanged(Me, New DiscoveryStateChangedEventArgs With {.Description = String.Empty, .Percentage = 100})
  End Sub

  Private Sub OnDiscoveryManagerErrorDetected(sender As Object, e As DiscoveryErrorEventArgs)

    Logger.Debug($"OnDiscoveryManagerErrorDetected (raised)")

    RaiseEvent ErrorOccurred(Me, e)
  End Sub

  Private Sub OnDeviceObjectsReadQueued(sender As Object, e As DeviceDiscoveredEventArgs)

    Logger.Debug($"Reading device {e.DeviceInfo.Name.Value} objects queued.")

  End Sub

  Private Sub OnDeviceObjectsReadFinished(sender As Object, e As DeviceDiscoveredEventArgs)

    Logger.Debug($"OnDeviceObjectsReadFinished '{e.DeviceInfo.Name.Value}'.")

    ' Use MainForm invoke required in order to make sure our treemanager has no threading issues before updating tree:
    If m_Application.MainForm.InvokeRequired Then
      ' Queues the same method on the UI thread, where the lambda casts the arguments back. The
      ' Return ensures the tree is rebuilt only on that thread.
      m_Application.MainForm.BeginInvoke(Sub(s2, e2) OnDeviceObjectsReadFinished(s2, CType(e2, DeviceDiscoveredEventArgs)), sender, e)
      Return
    End If

    ' Matches by reference to the info object, unlike the instance-number match used during
    ' discovery. A device removed from the tree in the meantime is not found and its result is
    ' ignored.
    Dim foundRemoteDevice = FindObject(Of BacnetIPDisplayableRemoteDevice)(Function(obj) obj.Container Is e.DeviceInfo)
    If foundRemoteDevice Is Nothing Then
      Logger.Debug($"Device '{e.DeviceInfo.Name.Value}' not found in list of discovered devices.")
      Return
    End If

    Logger.Debug($"Device '{e.DeviceInfo.Name.Value}' objects read finished, rebuilding tree...")

    Try
      ' The Finally block ends the batch update even if the rebuild throws.
      NotifyBatchUpdateStarted(EventArgs.Empty)

      ' Add selected objects to parent container:
      For Each readObject In e.DeviceInfo.BacnetObjects.Value
        ' Objects whose type is not a valid remote type are skipped and get no node.
        If (BacnetIPNetworkValueResource.IsValidRemoteObjectType(readObject.ObjectType.Value)) Then
          ' The enum member description is used as the name of the grouping node. Types that share
          ' a description therefore share one node.
          Dim objectTypeName As String = EnumTools.GetEnumMemberDescription(readObject.ObjectType.Value.GetType(), readObject.ObjectType.Value)

          Dim parentObjectType = foundRemoteDevice.DisplayableObjects.OfType(Of BacnetIPDisplayableRemoteDeviceObjectType).FirstOrDefault(Function(obj) String.Equals(obj.DisplayName, objectTypeName))
          If parentObjectType Is Nothing Then
            parentObjectType = New BacnetIPDisplayableRemoteDeviceObjectType(foundRemoteDevice, objectTypeName)
            foundRemoteDevice.DisplayableObjects.Add(parentObjectType)
          End If

          ' An object with the same instance number is replaced by a node built from the freshly
          ' read data, so Refresh updates existing entries. Objects absent from the new read
          ' result are left in place.
          Dim existingObject = parentObjectType.DisplayableObjects.OfType(Of BacnetIPDisplayableRemoteDeviceObject).FirstOrDefault(Function(obj) CType(obj.Container, BacnetIPRemoteDeviceObjectInfo).ObjectInstance.Value = readObject.ObjectInstance.Value)
          If existingObject IsNot Nothing Then
            parentObjectType.DisplayableObjects.Remove(existingObject)
          End If

          existingObject = New BacnetIPDisplayableRemoteDeviceObject(parentObjectType, readObject)
          parentObjectType.DisplayableObjects.Add(existingObject)
        End If
      Next

      ' Clears the flag that ReadDiscoveredDevice set before requesting the read.
      foundRemoteDevice.Expanding = False

      ' Ask for UI update of the remote device:
      NotifyObjectChanged(foundRemoteDevice)
    Finally
      NotifyBatchUpdateFinished(EventArgs.Empty)
    End Try

    Logger.Debug($"Device '{e.DeviceInfo.Name.Value}' objects read finished, rebuilding tree done.")

  End Sub

  Private Sub OnDiscoveryProgressStateChanged(sender As Object, e As DiscoveryProgressStateChangedEventArgs)

    Logger.Debug($"OnDiscoveryProgressStateChanged State='{e.State}' Percentage='{e.Percentage}'.")

    ' Forwards the manager's state text and percentage unchanged.
    RaiseEvent DiscoveryStateChanged(Me, New DiscoveryStateChangedEventArgs With {.Description = e.State, .Percentage = e.Percentage})

  End Sub

  Private Sub OnDevicesObjectsBatchReadFinished(sender As Object, e As EventArgs)

    Logger.Debug($"OnDevicesObjectsBatchReadFinished")

    RaiseEvent DiscoveryStateChanged(Me, New DiscoveryStateChangedEventArgs With {.Description = String.Empty, .Percentage = 100})
  End Sub

#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Clears the tree first, so results from a previous discovery do not remain.
  ''' </summary>
  Public Sub StartDiscovery()

    ClearTree()
    m_DiscoveryManager.StartDevicesDiscovery()
  End Sub

  Public Sub StopDiscovery()
    m_DiscoveryManager.StopDevicesDiscovery()
    ' Also cancels any object reads still pending, not just discovery.
    m_DiscoveryManager.CancelReadingDevicesObjects()
  End Sub

  ''' <summary>
  ''' Skips devices that already have children, so only devices never read are requested.
  ''' </summary>
  Public Sub ExpandRemoteDevices(displayableRemoteDevices As IEnumerable(Of BacnetIPDisplayableRemoteDevice))

    For Each displayableRemoteDevice In displayableRemoteDevices
      If displayableRemoteDevice.DisplayableObjects.Count = 0 Then
        Expand(displayableRemoteDevice)
      End If

    Next
  End Sub

  Public Sub Expand(displayableRemoteDevice As BacnetIPDisplayableRemoteDevice)

    ReadDiscoveredDevice(displayableRemoteDevice, False)
  End Sub

  ''' <summary>
  ''' Unlike ExpandRemoteDevices, this reads every device, whether or not it has children.
  ''' </summary>
  Public Sub RefreshRemoteDevices(displayableRemoteDevices As IEnumerable(Of BacnetIPDisplayableRemoteDevice))

    For Each displayableRemoteDevice In displayableRemoteDevices
      Refresh(displayableRemoteDevice)
    Next
  End Sub

  Public Sub Refresh(displayableRemoteDevice As BacnetIPDisplayableRemoteDevice)

    ReadDiscoveredDevice(displayableRemoteDevice, True)
  End Sub

  ''' <summary>
  ''' Expand passes forceUpdate False and Refresh passes True. The flag goes to the discovery
  ''' manager unchanged.
  ''' </summary>
  Private Sub ReadDiscoveredDevice(displayableRemoteDevice As BacnetIPDisplayableRemoteDevice, forceUpdate As Boolean)


    ' No read is requested while a batch update is running.
    If InBatchUpdate Then
      Logger.Trace($"ReadDiscoveredDevice {displayableRemoteDevice.DisplayName} not done, devices discovery is in progress")
      Return
    End If

    Logger.Trace($"ReadDiscoveredDevice {displayableRemoteDevice.DisplayName}")

    ' The expanding state is shown before the request is sent. OnDeviceObjectsReadFinished resets
    ' it when the objects arrive.
    displayableRemoteDevice.Expanding = True
    NotifyObjectChanged(displayableRemoteDevice)

    ' The manager takes a list, so the single device is wrapped in a one-element list.
    Dim deviceToRead As New List(Of BacnetIPRemoteDeviceInfo)({displayableRemoteDevice.Container})

    m_DiscoveryManager.ReadDevicesObjects(deviceToRead, forceUpdate)

  End Sub

  ''' <summary>
  ''' Cancels the pending read for this device only, then asks the UI to redraw it.
  ''' </summary>
  Public Sub CancelExpand(displayableRemoteDevice As BacnetIPDisplayableRemoteDevice)

    m_DiscoveryManager.CancelReadingDeviceObjects(displayableRemoteDevice.Container)

    NotifyObjectChanged(displayableRemoteDevice)
  End Sub

#Region "Custom DoubleClick DefaultAction and default Selection"


  ''' <summary>
  ''' A validation failure throws before the adding request, so RequestCurrentSelectionAdding is
  ''' raised only for a valid selection. The exception is swallowed so that the base default action
  ''' still runs.
  ''' </summary>
  Protected Overrides Sub OnDefaultActionInvoking(e As DisplayableObjectEventArgs)
    Try
      ValidateSelectedObjects()
      RequestSelectionAdding()
    Catch ex As Exception

    End Try

    MyBase.OnDefaultActionInvoking(e)
  End Sub

  ''' <summary>
  ''' After the base initialization, expansion of the root node is requested so discovered devices
  ''' are visible.
  ''' </summary>
  Public Overrides Sub InitChanges(recursive As Boolean)
    MyBase.InitChanges(recursive)

    ' Sets requested expansion on remote device root node.
    NotifyExpansionRequested(m_RemoteDevicesRoot)
  End Sub
#End Region

  ''' <summary>
  ''' Left empty, so the base cancel behaviour is not run.
  ''' </summary>
  Public Overrides Sub CancelChanges(recursive As Boolean)
  End Sub

  ''' <summary>
  ''' Empties the root group's device collection inside a batch update. The Finally block ends the
  ''' batch only if it is still active.
  ''' </summary>
  Private Sub ClearTree()

    Try
      NotifyBatchUpdateStarted(EventArgs.Empty)

      DirectCast(m_RemoteDevicesRoot.Container, BacnetIPRemoteDeviceGroupInfo).RemoteDevices.Value.Clear()
    Finally
      If InBatchUpdate Then
        NotifyBatchUpdateFinished(EventArgs.Empty)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' A new control is created for each call, with the remote device info customization handler
  ''' registered on it.
  ''' </summary>
  Private Function GetDisplayControl(obj As IDisplayableObject) As Control Implements IDisplayControlProvider.GetDisplayControl
    Dim propertyContainerDisplayObject = New PropertyContainerDynamicUI
    RegisterDynamicUICustomizationHandlers(propertyContainerDisplayObject)

    Return propertyContainerDisplayObject
  End Function

  Private Sub RegisterDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)
    dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUIRemoteDeviceInfoCustomizationHandler(dynamicUIControl))
  End Sub

  ''' <summary>
  ''' A Nothing argument selects the root group's info object. Example: passing two device infos
  ''' adds both, and each one with a tree node and no children yet is then read. Infos without a
  ''' node are ignored. SelectionChanged is raised in every case.
  ''' </summary>
  Public Sub SetSelectedObjects(objects As IEnumerable(Of Object))

    ' Count on the enumerable enumerates it once here, and AddRange enumerates it again.
    Logger.Trace($"SetSelectedObjects: {If(objects Is Nothing, 0, objects.Count)} objects")

    m_SelectedRemoteDeviceObjects.Clear()

    m_SelectedRemoteDeviceObjects.AddRange(If(objects, {m_RemoteDevicesRoot.Container}))

    Dim selectedRemdevs = m_SelectedRemoteDeviceObjects.OfType(Of BacnetIPRemoteDeviceInfo).ToList

    If selectedRemdevs.Count > 0 Then
      Dim foundRemdev As BacnetIPDisplayableRemoteDevice, objectsToRead As New List(Of BacnetIPDisplayableRemoteDevice)

      For Each info As BacnetIPRemoteDeviceInfo In selectedRemdevs

        foundRemdev = FindObject(Of BacnetIPDisplayableRemoteDevice)(Function(obj) obj.Container Is info)
        If foundRemdev IsNot Nothing Then
          objectsToRead.Add(foundRemdev)
        End If
      Next

      ExpandRemoteDevices(objectsToRead)
    End If

    RaiseEvent SelectionChanged(Me, New EventArgs)
  End Sub

  ''' <summary>
  ''' Default rules: the selection must not be empty and may contain only remote device object
  ''' infos. Example: after SetSelectedObjects(Nothing) the list holds the root group info, so the
  ''' second exception is thrown.
  ''' </summary>
  Public Sub ValidateSelectedObjects()

    If CustomValidationCallback IsNot Nothing Then
      CustomValidationCallback.Invoke(m_SelectedRemoteDeviceObjects)
      Return
    End If

    If m_SelectedRemoteDeviceObjects.Count = 0 Then
      Throw New Exception("At least one remote device object must be selected!")
    End If

    If m_SelectedRemoteDeviceObjects.Any(Function(obj) TypeOf obj IsNot BacnetIPRemoteDeviceObjectInfo) Then
      Throw New Exception("Selection must only contain remote device objects!")
    End If
  End Sub

  ''' <summary>
  ''' With no callback set, nothing happens.
  ''' </summary>
  Public Sub AddSelectedObjects()

    If SelectionAddingCallback IsNot Nothing Then
      SelectionAddingCallback.Invoke(m_SelectedRemoteDeviceObjects)
    End If
  End Sub

  ''' <summary>
  ''' Only raises the event. Validation and adding are done by the caller or by its handlers.
  ''' </summary>
  Public Sub RequestSelectionAdding()

    RaiseEvent RequestCurrentSelectionAdding(Me, New EventArgs)
  End Sub

#End Region

End Class
