' Holds a reference, by index, from a SmartSense component to a BACnet schedule resource kept in a
' ResourceManager, and mirrors that resource's XML configuration into the ScheduleXml property.
' SetResourceManager moves the manager's add/remove handlers and the referenced resource's
' property-changed handler to the new manager, then updates the enum provider attribute and the
' XML. Changes to the index or to the management flag arrive through OnPropertyChanged, which the
' ManualChange flag guards against re-entry. Resource add, change and remove events refresh the
' XML only when the resource's Index equals the current schedule index.
Imports System.Runtime.Serialization
Imports System.ComponentModel

Imports Braretix.Shared.CS.Extensions
Imports Braretix.Gpl.Model.IP.Configuration.Custom
Imports Braretix.Shared.Properties.Xml

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.IP.Configuration
Imports Braretix.Gpl.Model.Configuration.Common

Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense

  <Serializable()> _
  Public Class SmartSenseScheduleHolder
    Inherits Braretix.Shared.Properties.Component
    Implements ISmartSenseReferenceHolder


#Region "Public Constants"

    ''' <summary>
    ''' Method name that the CustomEnumProvider attribute on ReferenceIndexProperty uses to list
    ''' choices; it must match OnQueryScheduleResource exactly, because the attribute refers to it
    ''' by string.
    ''' </summary>
    Private Const ScheduleResourceQueryMethod As String = "OnQueryScheduleResource"

    ''' <summary>
    ''' An empty value for schedule index.
    ''' </summary>
    Public Const UnspecifiedScheduleIndex As Integer = -1

#End Region 'Public Constants


#Region "Public Properties"

    ''' <summary>
    ''' Overridden only to attach different attributes: it blanks the display name and hides the
    ''' inherited name from XML and binding, while returning the base value unchanged.
    ''' </summary>
    <Category("Schedules")> _
    <DisplayName("")> _
    <Operational(False, PropertyOperationState.Access)> _
    <XmlVisible(False)> _
    <BindableProperty(False)> _
    Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Mandatory as soon as the holder belong to a custom zone point list.
    ''' </summary>
    <Browsable(False)> _
    <Category("Schedules")> _
    <DefaultValue(0)> _
    <XmlVisible(False)> _
    <ReadOnlyProperty(True)> _
    Public ReadOnly Property ScheduleValueType() As GenericProperty(Of ScheduleValueType)
      Get
        ' Backed by the "ScheduleValueType" entry registered in InitializeProperties; the key
        ' strings in the getters must match those registrations.
        Return Properties.Item("ScheduleValueType")
      End Get
    End Property

    ''' <summary>
    ''' Mandatory as soon as the holder belong to a custom zone point list.
    ''' </summary>
    <Browsable(False)> _
    <Category("Schedules")> _
    <DefaultValue("")> _
    <XmlVisible(False)> _
    <ReadOnlyProperty(True)> _
    Public ReadOnly Property ScheduleEnumerationName() As GenericProperty(Of String)
      Get
        Return Properties.Item("ScheduleEnumerationName")
      End Get
    End Property

    ''' <summary>
    ''' Index of the BACnet schedule resource in use, or <see cref="SmartSenseScheduleHolder.UnspecifiedScheduleIndex"/>
    ''' </summary>
    ''' <remarks>
    ''' BACnet schedule resources are defined outsite SmartSense Entities through resource manager.
    ''' More than one BACnet schedule resource may be available for a same SmartSense Entity.
    ''' </remarks>
    <Category("Schedules")> _
    <DisplayName("")> _
    <DefaultValue(UnspecifiedScheduleIndex)> _
    <CustomEnumProvider(ScheduleResourceQueryMethod, False, False)> _
    <BindableProperty(False)> _
    Public ReadOnly Property ReferenceIndexProperty() As GenericProperty(Of Integer) Implements ISmartSenseReferenceHolder.ReferenceIndexProperty
      Get
        ' Keyed "ScheduleIndex", not by the property's own name; UnspecifiedScheduleIndex (-1)
        ' means no schedule is selected and makes GetScheduleResource() return Nothing.
        Return Properties.Item("ScheduleIndex")
      End Get
    End Property

    ''' <summary>
    ''' Indicates if the BACnet schedule management is enabled or not.
    ''' </summary>
    <Browsable(False)> _
    <DefaultValue(True)> _
    <Cancellable(False)> _
    Public ReadOnly Property ReferenceManagementEnabledProperty() As GenericProperty(Of Boolean) Implements ISmartSenseReferenceHolder.ReferenceManagementEnabledProperty
      Get
        ' Keyed "ScheduleManagementEnabled"; when False, GetScheduleResource() returns Nothing, so
        ' the XML refreshes to empty, and the index enum provider is turned inactive.
        Return Properties.Item("ScheduleManagementEnabled")
      End Get
    End Property

    ''' <summary>
    ''' If the BACnet schedule management is enabled, this property indicates the schedule XML configuration
    ''' used in the Architecture Library tree view.
    ''' </summary>
    <Browsable(False)> _
    <DefaultValue("")> _
    <SerializableProperty(False)> _
    <Cancellable(False)> _
    <SearchableProperty(False)> _
    Public ReadOnly Property ScheduleXml() As GenericProperty(Of String)
      Get
        ' Derived value written only through SetScheduleXml from RefreshScheduleXml: either the
        ' referenced resource's XmlConfiguration or an empty string. It is not serialized, so a
        ' deserialized holder needs a resource manager link before it is filled again.
        Return Properties.Item("ScheduleXml")
      End Get
    End Property

#End Region 'Public Properties


#Region "Private Variables"

    ''' <summary>
    ''' Re-entrancy guard used during OnPropertyChanged dispatch; it is not serialized, so it starts
    ''' False after deserialization.
    ''' </summary>
    <NonSerialized()> _
    Private m_ManualChange As Boolean

    ''' <summary>
    ''' Not serialized: after deserialization the holder has no manager until SetResourceManager is
    ''' called, and every schedule lookup returns Nothing until then.
    ''' </summary>
    <NonSerialized()> _
    Private m_ResourceManager As ResourceManager

#End Region 'Private Variables


#Region "Protected Properties"

    ''' <summary>
    ''' Flag to detect manual change, or multiple called events.
    ''' </summary>
    Protected Property ManualChange() As Boolean
      Get
        Return Me.m_ManualChange
      End Get
      Set(ByVal value As Boolean)
        Me.m_ManualChange = value
      End Set
    End Property

    Private ReadOnly Property ResourceManager() As ResourceManager
      Get
        Return Me.m_ResourceManager
      End Get
    End Property

    ''' <summary>
    ''' This property fork the request of CRC data computation status request to the SmartSense configuration owner.
    ''' </summary>
    Public ReadOnly Property IsComputingConfigurationCrcData() As Boolean
      Get
        ' Walks up the ownership chain to the nearest ISmartSenseConfigurationCrcDataProvider;
        ' with no such owner, the holder reports that it is not computing CRC data.
        Dim owner As ISmartSenseConfigurationCrcDataProvider = Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()
        If owner Is Nothing Then
          Return False
        End If

        Return owner.IsComputingConfigurationCrcData

      End Get
    End Property

#End Region 'Protected Properties


#Region "Constructors"

    ''' <summary>
    ''' Build an empty SmartSenseScheduleHolder
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal scheduleValueType As ScheduleValueType, ByVal scheduleEnumerationName As String)
      MyBase.New(name)
      ' Only the two type-describing values are set here, through FastSetValue; the schedule index
      ' and the management flag are not touched.
      Me.ScheduleValueType.FastSetValue(scheduleValueType)
      Me.ScheduleEnumerationName.FastSetValue(scheduleEnumerationName)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; it restores no resource manager or event handlers, so
    ''' SetResourceManager must be called afterwards.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region ' Constructors


#Region "Initialisation"

    ''' <summary>
    ''' Registers the five property entries by key; the public getters look these same keys up, so
    ''' renaming one side breaks the other.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Me.AddProperty(New GenericProperty(Of ScheduleValueType)(Me, "ScheduleValueType"))
      Me.AddProperty(New GenericProperty(Of String)(Me, "ScheduleEnumerationName"))
      Me.AddProperty(New GenericProperty(Of Integer)(Me, "ScheduleIndex"))
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "ScheduleManagementEnabled"))
      Me.AddProperty(New GenericProperty(Of String)(Me, "ScheduleXml"))
    End Sub

#End Region 'Initialisation


#Region "Public Methods"

    ''' <summary>
    ''' Link the holder to the resource manager.
    ''' </summary>
    ''' <param name="resourceManager">The resource manager.</param>
    Public Sub SetResourceManager(ByVal resourceManager As ResourceManager)
      ' Reference comparison makes setting the same manager again a no-op, so handlers are never
      ' attached twice.
      If Me.m_ResourceManager IsNot resourceManager Then
        Dim oldValue As ResourceManager = Me.m_ResourceManager
        Me.m_ResourceManager = resourceManager

        ' The field is updated before the notification so that code called from
        ' OnResourceManagerChanged, such as RefreshScheduleXml, sees the new manager.
        Me.OnResourceManagerChanged(oldValue, resourceManager)
      End If
    End Sub

    ''' <summary>
    ''' React on the ResourceManager changes by attaching the resource manager events handlers.
    ''' </summary>
    Protected Overridable Sub OnResourceManagerChanged(ByVal oldResourceManager As ResourceManager, ByVal newResourceManager As ResourceManager)
      ' Both lookups pass a manager explicitly because Me.ResourceManager already holds the new
      ' one. This overload skips the enabled and -1 checks, and either result is Nothing when the
      ' manager is Nothing or has no schedule at that index.
      Dim oldResource As BacnetIPScheduleResource = Me.GetScheduleResource(oldResourceManager, Me.ReferenceIndexProperty.Value)
      Dim newResource As BacnetIPScheduleResource = Me.GetScheduleResource(newResourceManager, Me.ReferenceIndexProperty.Value)

      ' Unsubscribing from the old manager and its resource stops a replaced manager from still
      ' calling back into this holder.
      If oldResourceManager IsNot Nothing Then
        RemoveHandler oldResourceManager.ResourceAdded, AddressOf Me.OnResourceAdded
        RemoveHandler oldResourceManager.ResourceRemoved, AddressOf Me.OnResourceRemoved

        If oldResource IsNot Nothing Then
          RemoveHandler oldResource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChanged
        End If
      End If

      If newResourceManager IsNot Nothing Then
        AddHandler newResourceManager.ResourceAdded, AddressOf Me.OnResourceAdded
        AddHandler newResourceManager.ResourceRemoved, AddressOf Me.OnResourceRemoved

        If newResource IsNot Nothing Then
          AddHandler newResource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChanged
        End If
      End If

      ' Re-evaluated after the switch because the enum provider is active only when management is
      ' enabled and a manager is linked. The XML is then re-read from the new resource, or
      ' cleared.
      Me.UpdateScheduleIndexCustomEnumProviderAttribute()
      Me.RefreshScheduleXml()
    End Sub

    Protected Overridable Function GetUserEntityName() As String
      Dim owner As ISmartSenseEntity = Me.NearestOwner(Of ISmartSenseEntity)()
      If owner IsNot Nothing Then
        Return owner.Name
      End If

      Return String.Empty

    End Function

    ''' <summary>
    ''' Implements the interface's untyped accessor through the public typed lookup, so the same
    ''' manager, flag and -1 checks apply.
    ''' </summary>
    Private Function GetReference() As Object Implements ISmartSenseReferenceHolder.GetReference
      Return Me.GetScheduleResource()
    End Function

    ''' <summary>
    ''' Returns the referenced schedule only when a manager is linked, management is enabled and the
    ''' index is set. For example, index -1 returns Nothing even if the manager holds schedules.
    ''' </summary>
    Public Function GetScheduleResource() As BacnetIPScheduleResource
      If Me.ResourceManager Is Nothing Then
        Return Nothing
      End If

      If Not Me.ReferenceManagementEnabledProperty.Value Then
        Return Nothing
      End If

      ' Index property undefined
      If Me.ReferenceIndexProperty.Value = UnspecifiedScheduleIndex Then
        Return Nothing
      End If

      ' At this point, we retrieve the schedule resource from the resource manager
      Return Me.GetScheduleResource(Me.ReferenceIndexProperty.Value)
    End Function

    ''' <summary>
    ''' Index-only overload: it uses the linked manager but, unlike the parameterless one, skips the
    ''' enabled flag and -1 checks. OnScheduleIndexChanged relies on this to find the old and new
    ''' resources.
    ''' </summary>
    Private Function GetScheduleResource(ByVal index As Integer) As BacnetIPScheduleResource
      If Me.ResourceManager Is Nothing Then
        Return Nothing
      End If

      Return GetScheduleResource(Me.ResourceManager, index)

    End Function

    Private Function GetScheduleResource(ByVal resourceManager As ResourceManager, ByVal index As Integer) As BacnetIPScheduleResource
      If resourceManager Is Nothing Then
        Return Nothing
      End If

      ' DirectCast throws InvalidCastException if the manager returns an object of another type; a
      ' Nothing result passes through as Nothing.
      Return DirectCast(resourceManager.GetResourceInfo(GetType(BacnetIPScheduleResource), index, True), BacnetIPScheduleResource)
    End Function

    ''' <summary>
    ''' Enum provider named by ScheduleResourceQueryMethod. It offers each schedule in the linked
    ''' manager as a choice whose value is its Index converted to Double (index 3 becomes 3.0) and
    ''' whose label is its Name. With no manager, the list is empty.
    ''' </summary>
    Protected Function OnQueryScheduleResource(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
      Dim res As New List(Of PropertyEnumMember)

      If Me.ResourceManager IsNot Nothing Then

        ' Lookup for existing BACnet schedule resource
        For Each indexResource As BacnetIPScheduleResource In Me.ResourceManager.GetResources(GetType(BacnetIPScheduleResource), True)
          res.Add(New PropertyEnumMember(CDbl(indexResource.Index), indexResource.Name))
        Next

      End If

      Return res
    End Function

#End Region 'Public Methods


#Region "Protected Methods"

    ''' <summary>
    ''' Decides whether OnPropertyChanged dispatches to the schedule handlers; any one of the three
    ''' guards is enough to suppress dispatch.
    ''' </summary>
    Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
      '' Manual change happends when the zone type is updated, so that all replacements have been already applied
      If Me.ManualChange Then
        Return False
      End If

      ' When the root event's old and new values are equal, there is nothing to re-wire or
      ' refresh.
      If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
        Return False
      End If

      '' No need to refresh the schedule content within the deserialization process
      If Me.InDeserializationProcess Then
        Return False
      End If

      Return True

    End Function

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
      If Me.ShouldHandleChange(e) Then

        ' ManualChange stays raised for the whole dispatch and is cleared in Finally even if a
        ' handler throws. A property set made inside a handler, such as ScheduleXml, therefore is
        ' not dispatched again. The base notification runs in every case.
        Me.ManualChange = True
        Try

          ' Select Case True with Is tests picks the branch by property instance identity; changes
          ' to other properties match no case and cause no action.
          Select Case True

            Case e.Property Is Me.ReferenceIndexProperty
              Me.OnScheduleIndexChanged(e)

            Case e.Property Is Me.ReferenceManagementEnabledProperty
              Me.OnScheduleManagementEnabledChanged(e)

          End Select
        Finally
          Me.ManualChange = False
        End Try
      End If

      MyBase.OnPropertyChanged(e)

    End Sub

    Private Sub OnScheduleIndexChanged(ByVal e As PropertyValueChangedEventArgs)
      ' The old and new values come from the event and go through the index-only overload, so -1
      ' or an unknown index yields Nothing and leaves the handlers as they are.
      Dim oldResource As BacnetIPScheduleResource = Me.GetScheduleResource(CInt(e.OldValue))
      Dim newResource As BacnetIPScheduleResource = Me.GetScheduleResource(CInt(e.NewValue))

      If oldResource IsNot Nothing Then
        RemoveHandler oldResource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChanged
      End If

      If newResource IsNot Nothing Then
        AddHandler newResource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChanged
      End If

      Me.RefreshScheduleXml()

    End Sub

    Private Sub OnScheduleManagementEnabledChanged(e As PropertyValueChangedEventArgs)
      ' Toggling the flag changes both whether index choices are offered and whether
      ' GetScheduleResource returns anything, so both are updated.
      Me.UpdateScheduleIndexCustomEnumProviderAttribute()
      Me.RefreshScheduleXml()

    End Sub

    Protected Overridable Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs)
      Dim resource As BacnetIPScheduleResource = TryCast(e.Resource, BacnetIPScheduleResource)
      If resource IsNot Nothing Then
        ' Only a schedule whose Index matches the current reference gets the property-changed
        ' handler and a refresh. For example, with ScheduleIndex 2, adding schedule 5 changes
        ' nothing.
        If resource.Index = Me.ReferenceIndexProperty.Value Then
          AddHandler resource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChanged
          Me.RefreshScheduleXml()
        End If
      End If
    End Sub

    Protected Overridable Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
      Dim resource As BacnetIPScheduleResource = TryCast(e.Resource, BacnetIPScheduleResource)
      If resource IsNot Nothing Then
        ' Keeps ScheduleXml in step when properties of the referenced schedule, such as its
        ' XmlConfiguration, change.
        If resource.Index = Me.ReferenceIndexProperty.Value Then
          Me.RefreshScheduleXml()
        End If
      End If
    End Sub

    Protected Overridable Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
      Dim resource As BacnetIPScheduleResource = TryCast(e.Resource, BacnetIPScheduleResource)
      If resource IsNot Nothing Then
        ' Detaches from the removed referenced schedule but keeps the index. The refresh clears
        ' ScheduleXml if the manager no longer returns a schedule at that index.
        If resource.Index = Me.ReferenceIndexProperty.Value Then
          RemoveHandler resource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChanged
          Me.RefreshScheduleXml()
        End If
      End If
    End Sub

    Private Sub RefreshScheduleXml()
      Dim scheduleResource As BacnetIPScheduleResource = Me.GetScheduleResource()
      ' The null-conditional chain yields Nothing when there is no resource or no
      ' XmlConfiguration, and that case is stored as an empty string rather than Nothing.
      Dim configuration As String = scheduleResource?.XmlConfiguration?.Value
      If configuration IsNot Nothing Then
        Me.SetScheduleXml(configuration)
      Else
        Me.SetScheduleXml(String.Empty)
      End If

    End Sub

    Private Sub SetScheduleXml(ByVal scheduleXml As String)
      ' Setting Value passes through OnPropertyChanged; ScheduleXml matches no dispatched case, so
      ' only the base notification runs.
      Me.ScheduleXml.Value = scheduleXml
    End Sub

    Private Sub UpdateScheduleIndexCustomEnumProviderAttribute()
      ' The enum provider is active only when management is enabled and a manager is linked; each
      ' update passes a new attribute instance to AddAttribute.
      Dim isActive As Boolean = Me.ReferenceManagementEnabledProperty.Value AndAlso Me.ResourceManager IsNot Nothing
      Me.ReferenceIndexProperty.AddAttribute(New CustomEnumProviderAttribute(ScheduleResourceQueryMethod, False, isActive))
    End Sub

#End Region 'Protected Methods


  End Class

End Namespace
