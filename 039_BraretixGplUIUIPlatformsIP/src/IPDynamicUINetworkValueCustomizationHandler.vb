' Adds "Select target..." and "Select object..." links to the device and object instance editors
' of a BACnet/IP network value resource that uses a remote device. A link opens a tree selector of
' discovered remote devices and their objects, and the chosen object is copied into the resource's
' target. While building editors, the handler subscribes to each resource's Operation and target
' ObjectType changes. It records those resources in m_RegisteredResources so each is subscribed
' once, and it unsubscribes them all on Dispose. When either value changes, the dynamic UI is
' rebuilt, and the public flags can turn that off.
#Region " Imports "

Imports System.Collections.Generic
Imports System.Linq

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.UI
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

#End Region 'Imports

Public Class IPDynamicUINetworkValueCustomizationHandler
    Inherits DynamicUICustomizationHandler
    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

    ''' <summary>
    ''' Holds the resources whose events this handler has subscribed to. CustomizePropertyEditor
    ''' runs for both instance editors and again on every rebuild, so the set keeps a resource from
    ''' being subscribed twice.
    ''' </summary>
    Private m_RegisteredResources As New HashSet(Of BacnetIPNetworkValueResource)

    ' One font shared by every link label.
    Private Shared ReadOnly s_LinkFont As New Drawing.Font("Tahoma", 8)

    Public Overrides Sub Dispose()
        If Not Me.IsDisposed Then
            ' Iterates over a copy because UnregisterResourceHandlers removes items from the set.
            ' Removing from a HashSet while enumerating it would throw.
            For Each resource In m_RegisteredResources.ToList()
                UnregisterResourceHandlers(resource)
            Next
        End If

        MyBase.Dispose()
    End Sub

#Region " ICustomizeProductModel "

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
        ' True only for the DeviceInstance or ObjectInstance property (compared by reference) of
        ' an object reference that sits somewhere under a network value resource.
        Return TypeOf prop.Owner Is BacnetIPObjectReference AndAlso prop.IsOwnedUnder(Of BacnetIPNetworkValueResource)() AndAlso
            (prop Is DirectCast(prop.Owner, BacnetIPObjectReference).DeviceInstance OrElse prop Is DirectCast(prop.Owner, BacnetIPObjectReference).ObjectInstance)
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
        If Me.NotifyPropertyEditorCustomizing(prop, editor) Then
            If TypeOf prop.Owner Is BacnetIPObjectReference Then
                Dim parentResource As BacnetIPNetworkValueResource
                Dim isAssociatedRemoteDevicePresent As Boolean

                ' Takes the nearest enclosing network value resource, which may be several levels
                ' above the object reference. That resource is registered before any check on
                ' local use.
                parentResource = DirectCast(prop.NearestOwner(Of BacnetIPNetworkValueResource)(), BacnetIPNetworkValueResource)
                Me.RegisterResourceHandlers(parentResource)

                ' A resource that uses the local device gets no link. Its handlers are still
                ' registered by the line above.
                If Not parentResource.IsUsingLocalDevice Then
                    isAssociatedRemoteDevicePresent = (parentResource.GetRemoteDeviceResource() IsNot Nothing)

                    Dim selectButton As LinkLabel = Nothing

                    ' At most one link is added per editor. With no remote device resource, the
                    ' DeviceInstance editor gets "Select target...". With one present, the
                    ' ObjectInstance editor gets "Select object..." instead. The other editor gets
                    ' nothing in each case.
                    If prop Is parentResource.Target.Value.DeviceInstance AndAlso Not isAssociatedRemoteDevicePresent Then
                        selectButton = IPDynamicUINetworkValueCustomizationHandler.CreateLinkLabel("Select target...")

                    ElseIf prop Is parentResource.Target.Value.ObjectInstance AndAlso isAssociatedRemoteDevicePresent Then
                        selectButton = IPDynamicUINetworkValueCustomizationHandler.CreateLinkLabel("Select object...")

                    End If

                    If selectButton IsNot Nothing Then
                        AddHandler selectButton.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                                           ' The presence flag is captured when the editor is
                                                           ' built. A later change is seen only after the UI is
                                                           ' rebuilt.
                                                           Me.SelectRemoteObject(parentResource, isAssociatedRemoteDevicePresent)
                                                       End Sub

                        editor.ExtraControls.Add(selectButton)
                    End If
                End If
            End If
        End If
    End Sub

    Private Shared Function CreateLinkLabel(linkText As String) As LinkLabel
        Return New LinkLabel() With {
            .AutoSize = True,
            .Cursor = Cursors.Hand,
            .Text = linkText,
            .Font = s_LinkFont,
            .LinkColor = Drawing.Color.CornflowerBlue,
            .Enabled = True
        }
    End Function

#End Region 'ICustomizeProductModel

#Region " Data Flow "

    ''' <summary>
    ''' Both handlers are attached together with the set entry. This keeps the set and the
    ''' subscriptions in step for UnregisterResourceHandlers.
    ''' </summary>
    Private Sub RegisterResourceHandlers(resource As BacnetIPNetworkValueResource)
        If Not m_RegisteredResources.Contains(resource) Then
            m_RegisteredResources.Add(resource)

            AddHandler resource.Operation.ValueChanged, AddressOf OnOperationChanged
            AddHandler resource.Target.Value.ObjectType.ValueChanged, AddressOf OnTargetObjectTypeChanged
        End If
    End Sub

    Private Sub UnregisterResourceHandlers(resource As BacnetIPNetworkValueResource)
        If m_RegisteredResources.Contains(resource) Then
            m_RegisteredResources.Remove(resource)

            RemoveHandler resource.Operation.ValueChanged, AddressOf OnOperationChanged
            RemoveHandler resource.Target.Value.ObjectType.ValueChanged, AddressOf OnTargetObjectTypeChanged
        End If
    End Sub

    Public Property RebuildUIOnOperationChange As Boolean = True

    Private Sub OnOperationChanged(sender As Object, e As PropertyValueChangedEventArgs)
        ' Reacts only when the root event's property is the Operation of a network value resource
        ' and its value actually changed. Then it requests an asynchronous rebuild of the dynamic
        ' UI.
        If Me.RebuildUIOnOperationChange AndAlso TypeOf e.RootEvent.Property.Owner Is BacnetIPNetworkValueResource AndAlso e.RootEvent.Property Is DirectCast(e.RootEvent.Property.Owner, BacnetIPNetworkValueResource).Operation AndAlso e.RootEvent.ValueChanged Then
            Me.DynamicUIControl.BuildUIAsync()
        End If
    End Sub

    Public Property RebuildUIOnTargetObjectTypeChange As Boolean = True

    Private Sub OnTargetObjectTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
        ' Same pattern as OnOperationChanged, but for the ObjectType of an object reference. It is
        ' gated by its own flag.
        If Me.RebuildUIOnTargetObjectTypeChange AndAlso TypeOf e.RootEvent.Property.Owner Is BacnetIPObjectReference AndAlso
            e.RootEvent.Property Is DirectCast(e.RootEvent.Property.Owner, BacnetIPObjectReference).ObjectType AndAlso
            e.RootEvent.ValueChanged Then

            Me.DynamicUIControl.BuildUIAsync()
        End If
    End Sub

#End Region 'Data Flow

#Region " Tree Selector "

    Private Sub SelectRemoteObject(resource As BacnetIPNetworkValueResource, isAssociatedToRemoteDevice As Boolean)
        Dim application = DirectCast(Me.DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application
        Dim project = application.ProjectManager.Project

        ' Discovery needs the device online. Otherwise the user is told so and nothing else
        ' happens.
        If Not project.DevicePlatform.DeviceIsOnline Then
            MessageBox.Show("This action can only be done when the device is online.",
                                ApplicationInformation.ApplicationName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            Return
        End If

        Using selector As BacnetIPRemoteDeviceObjectTreeSelector = New BacnetIPRemoteDeviceObjectTreeSelector()
            ' When a remote device resource exists, the selector is limited to that one device, so
            ' only its objects are offered.
            selector.SingleDeviceSelectionMode = isAssociatedToRemoteDevice
            Dim deviceDiscoMan = Platform.CreateSurrogateInstance(Of BacnetIPRemoteDeviceDiscoveryManager)(project.DevicePlatform, project.DevicePlatform.Device, application.MainForm)

            Dim treeManager = New BacnetIPDisplayableRemoteDeviceTreeManager(application, deviceDiscoMan)

            treeManager.AllowMultipleSelection = False
            ' Single selection means only the first selected item is used. It is cast to a remote
            ' object info and copied into the resource.
            treeManager.SelectionAddingCallback = Sub(selectedRemoteObjects As IEnumerable(Of Object))
                                                      Me.CopySelectedRemoteObjectToResource(DirectCast(selectedRemoteObjects.FirstOrDefault(), BacnetIPRemoteDeviceObjectInfo), resource)
                                                  End Sub
            treeManager.InitialDeviceInstanceSelection = resource.Target.Value.DeviceInstance.Value

            ' The device instance already in the target becomes both the initial selection and the
            ' only device shown.
            If isAssociatedToRemoteDevice Then
                'Set the initial device information to the root device selection
                treeManager.InitialDeviceInstanceSelection = resource.Target.Value.DeviceInstance.Value
                treeManager.SingleDeviceInstanceSelection = resource.Target.Value.DeviceInstance.Value
            End If

            DirectCast(selector, Network.Win.ObjectTree.ObjectTreeDisplayer).TreeManager = treeManager

            Try
                Cursor.Current = Cursors.WaitCursor
                If isAssociatedToRemoteDevice Then
                    ' Reads what was already discovered for just that one device instance. If that
                    ' reports zero, discovery is restarted with the range low and high limits both
                    ' set to that instance. For example, instance 1200 searches 1200 to 1200 only.
                    Dim ret As Integer = deviceDiscoMan.ReadDiscoveredDevices(New List(Of Integer) From {resource.Target.Value.DeviceInstance.Value})
                    If ret = 0 Then
                        'If we could not find the device, proceed with normal discovery
                        With deviceDiscoMan.DeviceDiscoveryParameters
                            .UseDeviceInstanceRange.Value = True
                            .DeviceInstanceRangeLowLimit.Value = resource.Target.Value.DeviceInstance.Value
                            .DeviceInstanceRangeHighLimit.Value = resource.Target.Value.DeviceInstance.Value
                        End With
                        deviceDiscoMan.StartDevicesDiscovery()
                    End If

                Else
                    deviceDiscoMan.ReadDiscoveredDevices()
                End If

            Finally
                ' The cursor is restored even if reading or discovery throws, before the dialog is
                ' shown.
                Cursor.Current = Cursors.Default
            End Try

            selector.ShowDialog(DirectCast(Me.DynamicUIControl, System.Windows.Forms.Control).FindForm())
        End Using
    End Sub

    ''' <summary>
    ''' Finds the device that owns the selected object. It then asks the helper which resource, if
    ''' any, already uses that device instance, object instance and object type.
    ''' </summary>
    Private Sub CopySelectedRemoteObjectToResource(selectedNetworkObjectInfo As BacnetIPRemoteDeviceObjectInfo, resource As BacnetIPNetworkValueResource)
        Dim selectedDeviceInfo = selectedNetworkObjectInfo.NearestOwner(Of BacnetIPRemoteDeviceInfo)()
        Dim usedByResource = BacnetIPRemoteDeviceResourceHelper.GetRemoteObject(resource.ResourceManager, selectedDeviceInfo.InstanceNumber.Value, selectedNetworkObjectInfo.ObjectInstance.Value, selectedNetworkObjectInfo.ObjectType.Value)
        ' Another resource already bound to the same remote object stops the copy with an
        ' ArgumentException that names it.
        If usedByResource IsNot Nothing AndAlso usedByResource IsNot resource Then
            Throw New ArgumentException($"{usedByResource.Name} is already configured in the project. Please select a different one.")
        End If

        ' When the match is this same resource, it already targets the selection, so nothing is
        ' written.
        If usedByResource IsNot resource Then
            ' The object name is replaced only while it still equals the default name, so a name
            ' the user typed is kept.
            If String.Equals(resource.GetDefaultNameToDisplay(), resource.ObjectName.Value) Then
                resource.ObjectName.Value = selectedNetworkObjectInfo.ObjectName.Value
            End If
            resource.Target.Value.DeviceInstance.Value = selectedDeviceInfo.InstanceNumber.Value
            resource.Target.Value.ObjectInstance.Value = selectedNetworkObjectInfo.ObjectInstance.Value
            ' The object type arrives as text and is parsed into the enum with letter case
            ' ignored.
            resource.Target.Value.ObjectType.Value =
                CType([Enum].Parse(GetType(Network.Data.Bacnet.ObjectType), selectedNetworkObjectInfo.ObjectType.Value, True), Network.Data.Bacnet.ObjectType)
        End If

    End Sub
#End Region

End Class 'IPDynamicUINetworkValueCustomizationHandler
