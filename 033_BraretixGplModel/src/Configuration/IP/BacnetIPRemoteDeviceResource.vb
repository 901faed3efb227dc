' Represents a remote BACnet/IP device in the project: it carries the device instance, an object
' name and a controller-specific flag, and relates to network value resources through resource
' relationships. Changes to its own index, device instance or object name are pushed onto those
' related value resources, either by re-indexing them or by copying the instance and name into
' them. Configuration validation rejects a device instance that another remote device already
' uses, and template loading fills the resource from a remote device template.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP
  <Serializable()>
  <Description("Remote Device")>
  <DefaultResourceMode(CType(117, ResourceMode))>
  <ResourceConfigurationInfo("BacnetRemoteDevice")>
  <ObjectXmlReader(GetType(IPResourceXmlReader))>
  <ObjectXmlWriter(GetType(IPResourceXmlWriter))>
  Public Class BacnetIPRemoteDeviceResource
    Inherits IPResource
    Implements ITemplatable, IControllerSpecificObjectPropertyProvider

    Public Const StartIndexOffset As Integer = 100000
    Public Const MaxRemoteObjects As Integer = 1000

    Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)
      ' The related value resources are re-indexed from the new owner index after the base
      ' handling has run.
      Me.UpdateResourcesIndex(newIndex)
    End Sub

    Private Sub UpdateResourcesIndex(ownerIndex As Integer)
      Dim relations As List(Of ResourceRelationship) = Me.ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPNetworkValueResource))
      For Each relation As ResourceRelationship In relations
        Me.UpdateAssociatedObjectResourceIndex(ownerIndex, DirectCast(relation.ToResource, BacnetIPNetworkValueResource))
      Next
    End Sub

    Private Sub UpdateAssociatedObjectResourceIndex(ownerIndex As Integer, resource As BacnetIPNetworkValueResource)
      ' The target index is the start index that the helper derives from the owner index plus the
      ' relative index it derives from the resource's current index. ChangeResourceIndex is called
      ' only when this differs from the current index, so an unchanged position causes no index
      ' change.
      Dim newIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(ownerIndex) + BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectRelativeIndex(resource.Index)
      If resource.Index <> newIndex Then
        Me.ResourceManager.ChangeResourceIndex(resource, newIndex, False)
      End If
    End Sub

#Region " Properties "

    <DisplayName("Object name")>
    <Category("General")>
    <SerializableProperty(False)>
    Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
        Return CType(Me.Properties("ObjectName"), ReflectionMemberProperty(Of String))
      End Get
    End Property

    <Category("Target Selection")>
    <DisplayName("Device instance")>
    <DefaultValue(0)>
    <XmlElementName("DeviceIdentifier")>
    <Range(0.0, 4194303.0)>
    <Reportable(True)>
    Public ReadOnly Property DeviceInstance As GenericProperty(Of Integer)
      Get
        Return CType(Me.Properties("DeviceInstance"), GenericProperty(Of Integer))
      End Get
    End Property

    <Category("General")>
    <DisplayName("Controller specific")>
    <DefaultValue(False)>
    <Reportable(True, "Controller Specific")>
    Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("ControllerSpecific"), GenericProperty(Of Boolean))
      End Get
    End Property

    Private ReadOnly Property ControllerSpecificResourceType As String Implements IControllerSpecificObjectPropertyProvider.ResourceType
      Get
        Return MyBase.GetDeviceResourceName()
      End Get
    End Property

    Private ReadOnly Property ControllerSpecificResourceNumber As Integer Implements IControllerSpecificObjectPropertyProvider.ResourceNumber
      Get
        ' One-based number for the controller-specific provider: index 0 is reported as 1.
        Return Me.Index + 1
      End Get
    End Property

#End Region

#Region " Construction / destruction "

    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      ' Inserting at the index of ObjectDescription places the name property directly ahead of it
      ' in the property order.
      Me.Properties.Insert(Me.Properties.IndexOf(Me.ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
      Me.Properties.Add(New GenericProperty(Of Boolean)(Me, "ControllerSpecific"))
      Me.Properties.Add(New GenericProperty(Of Integer)(Me, "DeviceInstance"))
      Me.ObjectName.PropertyResetValue = String.Empty
      Me.ObjectName.KeepDefaultOnClone = True
      ' The attribute captures the ControllerSpecific value at this moment, which is why
      ' HandleControllerSpecificChange adds a fresh one whenever the flag changes.
      Me.DeviceInstance.AddAttribute(New ControllerSpecificPropertyAttribute(Me.ControllerSpecific.Value))
      Me.Save()
    End Sub

#End Region

    Public Overrides Function GetImage() As Image
      MyBase.GetImage()
      Return ResourceUsageInfo.ConvertImageToResourceColorScheme(My.Resources.BlockImages.Device)
    End Function

    Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
      MyBase.ValidateConfiguration(platform)
      ' Base validation runs first; a duplicate device instance then aborts validation with
      ' InvalidConfigurationException.
      Me.ValidateDeviceInstance()
    End Sub

    Private Sub ValidateDeviceInstance()
      If Me.IsDeviceInstanceAlreadyInUse() Then
        Throw New InvalidConfigurationException(String.Format("The device instance '{0}' is already in use another remote device.", Me.DeviceInstance.Value))
      End If
    End Sub

    Public Function IsDeviceInstanceAlreadyInUse() As Boolean
      ' Other devices are filtered out by reference, so only this instance is excluded; the result
      ' is True when any of them has the same DeviceInstance value.
      Dim otherDevices As List(Of BacnetIPRemoteDeviceResource) = Me.ResourceManager.GetResources(Of BacnetIPRemoteDeviceResource)(True).FindAll(Function(res As BacnetIPRemoteDeviceResource) Not res Is Me)
      Return otherDevices.OrderBy(Function(res As BacnetIPRemoteDeviceResource) CStr(res.DeviceInstance.Value)).FirstOrDefault(Function(otherDevice As BacnetIPRemoteDeviceResource) otherDevice.DeviceInstance.Value = Me.DeviceInstance.Value) IsNot Nothing
    End Function

    Public Function GetRemoteObjects() As List(Of BacnetIPNetworkValueResource)
      Dim relations As List(Of ResourceRelationship) = Me.ResourceManager.GetAllRelations(Me)
      ' All relations are considered regardless of direction, unlike the change handlers below,
      ' which only follow relations where this device is the FromResource.
      Dim remoteRelations As IEnumerable(Of ResourceRelationship) = relations.Where(Function(anyRelation As ResourceRelationship) TypeOf anyRelation.ToResource Is BacnetIPNetworkValueResource)
      Return remoteRelations.Select(Function(relation As ResourceRelationship) DirectCast(relation.ToResource, BacnetIPNetworkValueResource)).ToList()
    End Function

    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)
      ' The dispatch uses the property of the root event, so each of the three properties triggers
      ' its own propagation.
      If e.RootEvent.Property Is Me.ControllerSpecific Then
        Me.HandleControllerSpecificChange()
      ElseIf e.RootEvent.Property Is Me.DeviceInstance Then
        Me.HandleDeviceInstanceChange()
      ElseIf e.RootEvent.Property Is Me.ObjectName Then
        Me.HandleObjectNameChange()
      End If
    End Sub

    Private Sub HandleControllerSpecificChange()
      Me.DeviceInstance.AddAttribute(New ControllerSpecificPropertyAttribute(Me.ControllerSpecific.Value))
    End Sub

    Private Sub HandleDeviceInstanceChange()
      ' ToList takes a snapshot of the matching relations before any target value is changed; each
      ' target's DeviceInstance is then set to this device's instance.
      For Each relation As ResourceRelationship In Me.GetAllRelations().Where(Function(rel As ResourceRelationship) rel.FromResource Is Me AndAlso TypeOf rel.ToResource Is BacnetIPNetworkValueResource).ToList()
        DirectCast(relation.ToResource, BacnetIPNetworkValueResource).Target.Value.DeviceInstance.Value = Me.DeviceInstance.Value
      Next
    End Sub

    Private Sub HandleObjectNameChange()
      For Each relation As ResourceRelationship In Me.GetAllRelations().Where(Function(rel As ResourceRelationship) rel.FromResource Is Me AndAlso TypeOf rel.ToResource Is BacnetIPNetworkValueResource).ToList()
        ' Keeps the DeviceDisplayName of each related value resource equal to this device's
        ' ObjectName.
        DirectCast(relation.ToResource, BacnetIPNetworkValueResource).DeviceDisplayName.Value = Me.ObjectName.Value
      Next
    End Sub

    Public Sub LoadTemplate(info As TemplateInfo) Implements ITemplatable.LoadTemplate
      ' DirectCast throws InvalidCastException unless the template info is a
      ' RemoteDeviceTemplateInfo; ForceDeviceConfiguration is set only after the template has been
      ' applied.
      BacnetIPRemoteDeviceResourceHelper.UpdateResourceFromTemplate(Me, DirectCast(info, RemoteDeviceTemplateInfo))
      Me.ForceDeviceConfiguration = True
    End Sub

    Public Function GetControllerSpecificProperties() As List(Of ObjectProperty) Implements IControllerSpecificObjectPropertyProvider.GetControllerSpecificProperties
      Return ObjectPropertyControllerSpecificHelper.GetContainerControllerSpecificProperties(Me, True)
    End Function

  End Class
End Namespace
