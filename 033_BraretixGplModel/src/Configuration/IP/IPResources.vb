' Defines two BACnet IP resources: a device resource that holds time synchronization settings,
' recipient collections and tags, and a schedule resource driven by an XML configuration string.
' Each registers its properties in InitializeProperties, and the property accessors fetch them
' from the Properties collection by the same string keys. The device resource keeps its recipient
' collections wired: when a whole collection is replaced, event handlers move from the old to the
' new collection and each recipient's resource link follows. The schedule resource reparses its
' XML whenever it changes, to refresh its format and name. It stores that XML as a separate file
' when serialized, and during device configuration it emits itself as XML in a device file entry
' instead of the base entry.
Imports Braretix.Network.Data
Imports System.Xml
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Enumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.OperationResult
Imports Braretix.Gpl.Model.GAL.Common

#Region " Device Resource "

Namespace Configuration.IP
  ''' <summary> Bacnet IP Device Resource. </summary>
  <Serializable()>
  <Description("Device")>
  <DefaultResourceMode(CType(58, ResourceMode))>
  <ResourceConfigurationInfo("Device")>
  <[Shared].ObjectRead.Xml.ObjectXmlReader(GetType(BacnetIPDeviceResourceXmlReader))>
  <[Shared].ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPDeviceResourceXmlWriter))>
  Public Class BacnetIPDeviceResource
    Inherits IPResource
    Implements ITaggablePropertyContainer, IBacnetIPObjectResource

    ''' <summary>
    ''' Set to True while OnResourcePropertyChanged swaps recipient handlers, so ShouldHandleChange
    ''' ignores any change raised during that work; being NonSerialized, a deserialized instance
    ''' starts at False.
    ''' </summary>
    <NonSerialized()>
    Private m_ManualChange As Boolean

#Region " Resource Properties "
    ''' <summary>
    ''' Gets or sets a value indicating the time synchronization interval.
    ''' </summary>
    <Category("Time Synchronization")>
    <DisplayName("Synchronization interval")>
    <[Shared].Properties.XmlElementName("TimeSynchronizationInterval")>
    <DefaultValue(15)>
    <[Shared].Properties.NumericPrecision(0)>
    <[Shared].Properties.Range(0, 10080)>
    Public ReadOnly Property TimeSyncInterval() As PropertyWithUnits(Of Double)
      Get
        ' The key must match the name passed to Properties.Add in InitializeProperties; the
        ' looked-up property is converted to the declared return type.
        Return Properties("TimeSyncInterval")
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating if we should align the time synchronizations on the interval of the currently configured time synchronization time.
    ''' </summary>
    <Category("Time Synchronization")>
    <DisplayName("Align interval")>
    <[Shared].Properties.XmlElementName("AlignIntervals")>
    <DefaultValue(True)>
    Public ReadOnly Property TimeSyncAlignInterval() As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return Properties("TimeSyncAlignInterval")
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the interval offset.
    ''' </summary>
    <Category("Time Synchronization")>
    <DisplayName("Interval offset")>
    <[Shared].Properties.XmlElementName("IntervalOffset")>
    <DefaultValue(0)>
    <[Shared].Properties.NumericPrecision(0)>
    <[Shared].Properties.Range(0, 10080)>
    Public ReadOnly Property TimeSyncIntervalOffset() As PropertyWithUnits(Of Single)
      Get
        Return Properties("TimeSyncIntervalOffset")
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the time synchronization recipients.
    ''' </summary>
    <Category("Recipients")>
    <[Shared].Properties.Operational(False, [Shared].Properties.PropertyOperationState.All)>
    <[Shared].Properties.XmlElementName("TimeSynchronizationRecipients")>
    <Browsable(False)>
    Public ReadOnly Property TimeSyncRecipients() As [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient))
      Get
        ' The collection inside this property raises Inserted and Removed, which this resource
        ' handles; replacing the whole collection is handled in OnResourcePropertyChanged.
        Return Properties("TimeSyncRecipients")
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the UTC time synchronization recipients.
    ''' </summary>
    <Category("Recipients")>
    <[Shared].Properties.Operational(False, [Shared].Properties.PropertyOperationState.All)>
    <[Shared].Properties.XmlElementName("UtcTimeSynchronizationRecipients")>
    <Browsable(False)>
    Public ReadOnly Property UtcTimeSyncRecipients() As [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient))
      Get
        Return Properties("UtcTimeSyncRecipients")
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets the tags property.
    ''' </summary>
    <Category("Metadata")>
    <DisplayName("")>
    <MergableProperty(False)>
    <[Shared].Properties.ManageableCollection(True, RequestAddableContentTypeMethodName:="RequestTagsAddableContentTypes")>
    Public Overridable ReadOnly Property Tags() As [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of TagComponent)) Implements ITaggablePropertyContainer.TagsProperty
      Get
        ' The ManageableCollection attribute names RequestTagsAddableContentTypes, which limits
        ' what can be added here to LogicalTreeTag items.
        Return Properties("Tags")
      End Get
    End Property

#End Region

#Region " Resource "

    ''' <summary>
    ''' Gets a some basic information about this object, to identify it.  This is something as compact as possible.
    ''' </summary>
    Public Overrides ReadOnly Property SummarizedObjectIdentification() As String
      Get
        ' The device resource gives no compact identification, unlike the schedule resource's
        ' "SCH" form.
        Return String.Empty
      End Get
    End Property
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the BacnetIPDeviceResource class.
    ''' </summary>
    ''' <param name="index"> Specifies the resource index. </param>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the BacnetIPDeviceResource class. Used when deserializing this set of data.
    ''' </summary>
    ''' <param name="info"> The SerializationInfo describing the object. </param>
    ''' <param name="context"> The source of the stream being used. </param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region " Methods "
    ''' <summary>
    ''' Override to obtain the implementation of this functionnality.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()

      ' Base properties are registered first; the accessors used below only work once their keys
      ' have been added.
      MyBase.InitializeProperties()

      'add Bacnet Specific elements
      Properties.Add(New PropertyWithUnits(Of Double)(Me, "TimeSyncInterval", Units.EngineeringUnits.Minutes))
      Properties.Add(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "TimeSyncAlignInterval"))
      Properties.Add(New PropertyWithUnits(Of Single)(Me, "TimeSyncIntervalOffset", Units.EngineeringUnits.Minutes))
      Properties.Add(New [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient))(Me, "TimeSyncRecipients", New [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient)))
      Properties.Add(New [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient))(Me, "UtcTimeSyncRecipients", New [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient)))
      Properties.Add(New [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of TagComponent))(Me, "Tags", New [Shared].Properties.ObjectPropertyContainerCollection(Of TagComponent)))

      ' Freeze the units
      TimeSyncInterval.FreezeUnits = True

      ' Both time values are tied to minutes, the unit given when they were added above.
      TimeSyncIntervalOffset.FreezeUnits = True

      ' The accessors resolve only after the Add calls above, so this wiring must stay after them;
      ' the collections here are the fresh empty ones created in those calls.
      AttachRecipientCollectionHandlers(TimeSyncRecipients.Value)
      AttachRecipientCollectionHandlers(UtcTimeSyncRecipients.Value)

      ' Adds a Browsable(False) attribute to ObjectDescription.
      ObjectDescription.AddAttribute(New System.ComponentModel.BrowsableAttribute(False))

      ' Called once every property has been added, its units frozen and its handlers attached.
      Save()

    End Sub

    ''' <summary>
    ''' Returns False while m_ManualChange is set, or when old and new values are equal by
    ''' Object.Equals (two Nothing values count as equal); otherwise True.
    ''' </summary>
    Protected Function ShouldHandleChange(ByVal e As [Shared].Properties.PropertyValueChangedEventArgs) As Boolean
      'If we are manually changing a property or the new value is the same as the old, don't handle it.
      If m_ManualChange Then
        Return False
      Else
        If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
          Return False
        End If
      End If

      Return True
    End Function

    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)

      ' The flag set below is reset in Finally, even if detaching or attaching throws; otherwise
      ' every later change would be skipped.
      If ShouldHandleChange(e) Then
        Try
          m_ManualChange = True


          ' Only replacement of a whole recipient collection is handled here; single recipients
          ' added to or removed from a collection arrive through OnRecipientAdded and
          ' OnRecipientRemoved.
          If e.RootEvent.Property Is TimeSyncRecipients OrElse e.RootEvent.Property Is UtcTimeSyncRecipients Then
            If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
              ' The old collection is detached before the new one is attached, so the old
              ' recipients are unlinked with SetResource(Nothing) and stop notifying this
              ' resource; both helpers accept Nothing.
              DetachRecipientCollectionHandlers(DirectCast(e.RootEvent.OldValue, [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient)))
              AttachRecipientCollectionHandlers(DirectCast(e.RootEvent.NewValue, [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient)))
            End If

          End If

        Finally
          m_ManualChange = False
        End Try
      End If

      ' The base handler runs whether or not the change was handled above.
      MyBase.OnResourcePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' A Nothing collection is ignored. Besides subscribing to its events, every recipient already
    ''' in the collection is pointed back at this resource, so a collection that is already filled
    ''' gets linked too.
    ''' </summary>
    Private Sub AttachRecipientCollectionHandlers(ByVal collection As [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient))

      If collection IsNot Nothing Then
        AddHandler collection.Inserted, AddressOf OnRecipientAdded
        AddHandler collection.Removed, AddressOf OnRecipientRemoved

        For Each trigger In collection
          trigger.SetResource(Me)
        Next
      End If

    End Sub

    ''' <summary>
    ''' Mirror of AttachRecipientCollectionHandlers: it unsubscribes both events and clears the
    ''' resource link of every recipient in the collection.
    ''' </summary>
    Private Sub DetachRecipientCollectionHandlers(ByVal collection As [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPRecipient))

      If collection IsNot Nothing Then
        RemoveHandler collection.Inserted, AddressOf OnRecipientAdded
        RemoveHandler collection.Removed, AddressOf OnRecipientRemoved

        For Each trigger In collection
          trigger.SetResource(Nothing)
        Next
      End If

    End Sub

    ''' <summary>
    ''' The link is set only when the recipient is not already bound to this resource.
    ''' </summary>
    Private Sub OnRecipientAdded(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of BacnetIPRecipient))
      If Not e.Element.Resource Is Me Then e.Element.SetResource(Me)

      If String.IsNullOrEmpty(e.Element.Name.Value) Then
        'First time insertion.  Assign a default name
        If TypeOf sender Is IList Then
          ' The default name uses the sender's Count when the event is raised; for example, a
          ' Count of 2 gives "Recipient 2". A sender that is not an IList gets plain "Recipient".
          e.Element.Name.Value = "Recipient " & CType(sender, IList).Count
        Else
          e.Element.Name.Value = "Recipient"
        End If

        ' Saves the generated name, so the default is applied only on the first insertion and
        ' later insertions see a non-empty name.
        e.Element.Name.Save()
      End If
    End Sub

    Private Sub OnRecipientRemoved(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of BacnetIPRecipient))
      ' The link is cleared only while it still points at this resource, so a recipient already
      ' bound elsewhere keeps its new owner.
      If e.Element.Resource Is Me Then e.Element.SetResource(Nothing)
    End Sub

    Public Overrides Function GetImage() As Image
      ' The image is looked up under the key "Device" in the BlockImages resources.
      Dim image As Image = CType([Shared].Runtime.ResourceObjectStore.GetResourceObject("Device", "BlockImages", My.Resources.BlockImages.ResourceManager), Image)

      ' A missing image yields Nothing instead of being passed on for color conversion.
      If image Is Nothing Then
        Return Nothing
      Else
        Return ResourceUsageInfo.ConvertImageToResourceColorScheme(image, Me.GetType)
      End If
    End Function



    ''' <summary>
    ''' Referenced by name from the ManageableCollection attribute on Tags, so renaming this method
    ''' breaks that link.
    ''' </summary>
    Protected Function RequestTagsAddableContentTypes(prop As [Shared].Properties.ObjectProperty) As List(Of Type)
      Return New List(Of Type) From {GetType(LogicalTreeTag)}
    End Function

#End Region

#Region " IBacnetIPObjectResource implementation "

    Private ReadOnly Property ConfigurableObjectTypes() As ObjectType() Implements IBacnetIPObjectResource.ConfigurableObjectTypes
      Get
        ' A one-element array: Device is the only configurable object type.
        Return New ObjectType(0) {ObjectType.Device}
      End Get
    End Property

    Private ReadOnly Property ObjectType() As ObjectType Implements Configuration.Common.IBacnetObjectResource.ObjectType
      Get
        Return ObjectType.Device
      End Get
    End Property

    Private ReadOnly Property ObjectInstance() As Integer Implements Configuration.Common.IBacnetObjectResource.ObjectInstance
      Get
        ' The instance number is fixed, so GetObjectIdentifier always yields Device with instance
        ' 1.
        Return 1
      End Get
    End Property

    Private Function GetObjectIdentifier() As ObjectIdentifier Implements Configuration.Common.IBacnetObjectResource.GetObjectIdentifier
      Return New ObjectIdentifier(ObjectType, ObjectInstance)
    End Function

    ''' <summary>
    ''' The device object reports no priority table.
    ''' </summary>
    Public Function HasPriorityTable() As Boolean Implements Configuration.Common.IBacnetObjectResource.HasPriorityTable
      Return False
    End Function

#End Region

  End Class

End Namespace

#End Region

#Region " Schedule Resource "

Namespace Configuration.IP
  ''' <summary>
  ''' Bacnet IP Schedule Resource.
  ''' </summary>
  <Serializable()>
  <Description("Schedule")>
  <IncludeInStatistics(True)>
  <DefaultResourceMode(CType(117, ResourceMode))>
  <ResourceConfigurationInfo("Schedule")>
  <ResourceBlockInfo(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPSchedule))>
  <[Shared].ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPScheduleResourceXmlWriter))>
  Public Class BacnetIPScheduleResource
    Inherits BacnetIPObjectResource
    Implements IScheduleXmlConfigurationResource, IDeviceDataCrcProtection

#Region " Resource Properties "

    ''' <summary>
    ''' True only while InternalConfigureDevice runs; it switches CreateDeviceFileEntryForResource
    ''' to the XML-based entry. NonSerialized, so it starts False after deserialization.
    ''' </summary>
    <NonSerialized()>
    Private m_DisabledConfigureData As Boolean = False

    Public Overrides ReadOnly Property ObjectType() As ObjectType
      Get
        Return ObjectType.Schedule
      End Get
    End Property

    Public Overrides ReadOnly Property SummarizedObjectIdentification() As String
      Get
        ' Index is zero-based and the label one-based: index 0 gives "SCH1".
        Return "SCH" & Index + 1
      End Get
    End Property

    ''' <summary>
    ''' Holds the whole schedule definition as an XML string with a Schedule root element; a change
    ''' to it triggers the work in OnPropertyChanged.
    ''' </summary>
    <EditorTypeResolverAttribute(GetType(ScheduleXmlResourcePropertyEditorTypeResolver))>
    Public Overridable ReadOnly Property XmlConfiguration() As StringProperty Implements IScheduleXmlConfigurationResource.XmlConfiguration
      Get
        Return Properties("XmlConfiguration")
      End Get
    End Property

    Public ReadOnly Property DisabledConfigureData() As Boolean
      Get
        Return m_DisabledConfigureData
      End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the BacnetIPScheduleResource class.
    ''' </summary>
    ''' <param name="index">The unique (initial) index. It can be modified if another resource is added/removed to the project.</param>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BacnetIPScheduleResource" /> class.
    ''' </summary>
    ''' <param name="info">The SerializationInfo describing the object.</param>
    ''' <param name="context">The source of the stream being used.</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Override to obtain the implementation of this functionnality.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()

      MyBase.InitializeProperties()

      ' add XmlConfiguration to Bacnet Specific elements
      Properties.Add(New StringProperty(Me, "XmlConfiguration"))

    End Sub

    Protected Overrides Sub SerializeProperty(prop As [Shared].Properties.ObjectProperty, info As System.Runtime.Serialization.SerializationInfo)

      ' The XML is wrapped in an OuterableObject with a per-schedule relative path built from
      ' Index + 1; for example, index 2 maps to Config\IP\Schedules\Schedule3.xml.
      If prop Is XmlConfiguration Then
        ' Save the configuration separately
        info.AddValue(XmlConfiguration.Name, New [Shared].Serialization.Xml.OuterableObject(String.Format("Config\IP\Schedules\Schedule{0}.xml", Index + 1), CType(XmlConfiguration, ResourceProperty).GetSerializedValue(String.Empty)))
      Else
        MyBase.SerializeProperty(prop, info)
      End If

    End Sub

    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)

      ' Any CreateDeviceFileEntryForResource call reached during base configuration takes the XML
      ' branch; Finally restores the flag even when configuration throws.
      m_DisabledConfigureData = True

      Try
        MyBase.InternalConfigureDevice(platform)
      Finally
        m_DisabledConfigureData = False
      End Try

    End Sub

    ' We disable data configuration since schedule resource is a specific resource.
    Protected Overrides Function CreateDeviceFileEntryForResource() As IDeviceFileEntry

      Dim entry As IDeviceFileEntry

      If Not m_DisabledConfigureData Then
        ' Outside device configuration, the base entry is used unchanged.
        entry = MyBase.CreateDeviceFileEntryForResource()
      Else
        Dim filePath As String = GetDeviceFilePath()

        ' With no device file path, no entry is produced and Nothing is returned.
        If String.IsNullOrEmpty(filePath) Then
          entry = Nothing
        Else
          Dim content As IO.MemoryStream = New IO.MemoryStream()
          ' The content is this whole resource serialized by ObjectXmlHelper and encoded as UTF-8.
          Dim dataContent() As Byte = System.Text.Encoding.UTF8.GetBytes([Shared].Properties.ObjectXmlHelper.WriteToXml(Me))
          content.Write(dataContent, 0, dataContent.Length)
          ' Passed to DeviceFileEntry together with this resource as the entry's owner.
          Dim removeOnCleanup As Boolean = True
          entry = New DeviceFileEntry(filePath, content, removeOnCleanup, Me)
        End If

      End If

      Return entry


    End Function



    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)

      ' The base handler runs first; the steps below only run when the changed property is
      ' XmlConfiguration.
      MyBase.OnPropertyChanged(e)

      If XmlConfiguration IsNot Nothing AndAlso e.PropertyName.Equals(XmlConfiguration.Name) Then
        ' LoadFormat can throw InvalidConfigurationException, which stops the rename, the save and
        ' the project notification that follow.
        LoadFormat()
        UpdateResourceName()
        XmlConfiguration.Save()
        Project.NotifyProjectChanged()
      End If
    End Sub

    Private Sub UpdateResourceName()

      ' Only the name attribute of the root Schedule element is used; an empty or missing name
      ' leaves both names untouched. Malformed XML makes LoadXml throw, and nothing here catches
      ' it.
      If Not String.IsNullOrEmpty(XmlConfiguration.Value) Then
        Dim document As XmlDocument = New XmlDocument()
        document.LoadXml(XmlConfiguration.Value)

        Dim name As String = [Shared].Xml.XmlTools.GetAttributeValue("name", document.SelectSingleNode("/Schedule"))

        If Not String.IsNullOrEmpty(name) Then
          Me.Name = name
          ObjectName.Value = name
        End If
      End If

    End Sub

    Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
      ' After the base checks, validation consists of running the device transform: its result is
      ' discarded, and only an exception from it matters.
      MyBase.ValidateConfiguration(platform)
      ValidateSchedulerConfiguration()
    End Sub

    Private Sub ValidateSchedulerConfiguration()
      GetSchedulerDeviceConfiguration()
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no configuration, no DevicePlatform (the ?. operator
    ''' yields Nothing) or no transform service; otherwise it returns the transform of the schedule
    ''' XML, given the project's calendar resources.
    ''' </summary>
    Public Overridable Function GetSchedulerDeviceConfiguration() As String
      Dim scheduleConfiguration As String = Me.XmlConfiguration.Value

      If String.IsNullOrEmpty(scheduleConfiguration) Then
        Return String.Empty
      Else
        Dim schedulerXmlDatabaseTransformService As IScheduleXmlDatabaseTransformService

        schedulerXmlDatabaseTransformService = Me.DevicePlatform?.GetService(Of IScheduleXmlDatabaseTransformService)()

        If schedulerXmlDatabaseTransformService Is Nothing Then
          Return String.Empty
        Else
          Try
            Return schedulerXmlDatabaseTransformService.TransformScheduleXmlToDeviceXml(scheduleConfiguration, Me.ResourceManager.GetResources(GetType(BacnetIPCalendarResource), True))
          Catch ex As Exception
            ' A transform failure is rewrapped with the one-based schedule number, keeping the
            ' original exception as the inner one.
            Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the schedule {0} that prevent sending it to the controller.", Index + 1), ex)
          End Try

        End If

      End If

    End Function

    ''' <summary>
    ''' Gets the schedule value type associated to the schedule xml configuration
    ''' </summary>
    ''' <returns>the schedule value type</returns>
    Public Function GetScheduleValueType() As ScheduleValueType

      ' Unsupported stays the result for empty XML, parse errors or a missing ScheduleValueType
      ' element, since exceptions are swallowed below.
      Dim retVal As ScheduleValueType = ScheduleValueType.Unsupported

      If XmlConfiguration IsNot Nothing AndAlso Not String.IsNullOrEmpty(XmlConfiguration.Value) Then
        Dim codeValue As String

        Try
          Dim document As XmlDocument = New XmlDocument()
          document.LoadXml(XmlConfiguration.Value)
          ' Reads the value attribute of /Schedule/ScheduleValueType and maps that code to an enum
          ' member.
          codeValue = [Shared].Xml.XmlTools.GetAttributeValue("value", document.SelectSingleNode("/Schedule/ScheduleValueType"))
          retVal = GetScheduleValueType(codeValue)
        Catch ex As Exception
          ' Ignore exception
        End Try

      End If

      Return retVal

    End Function

    ''' <summary>
    ''' Reflects over the enum's public static fields, which are its members, and compares each
    ''' SupportsScheduleTypeCodeAttribute code with the value, ignoring case. The first match wins,
    ''' so a code shared by two members resolves to the one declared first; no match gives
    ''' Unsupported.
    ''' </summary>
    Private Function GetScheduleValueType(ByVal value As String) As ScheduleValueType

      For Each fieldInfo As Reflection.FieldInfo In GetType(ScheduleValueType).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
        Dim attributes() As SupportsScheduleTypeCodeAttribute = fieldInfo.GetCustomAttributes(GetType(SupportsScheduleTypeCodeAttribute), True)

        For Each attr As SupportsScheduleTypeCodeAttribute In attributes
          If String.Equals(attr.ScheduleTypeCode, value, StringComparison.InvariantCultureIgnoreCase) Then
            Return fieldInfo.GetValue(Nothing)
          End If
        Next
      Next

      Return ScheduleValueType.Unsupported

    End Function

    ''' <summary>
    ''' Returns the name attribute of /Schedule/Enum, or an empty string when the configuration is
    ''' missing, empty or cannot be parsed.
    ''' </summary>
    Public Function GetScheduleEnumerationName() As String
      Dim name As String = String.Empty

      If Not String.IsNullOrEmpty(XmlConfiguration?.Value) Then

        Try
          Dim document As XmlDocument = New XmlDocument()
          document.LoadXml(XmlConfiguration.Value)
          name = [Shared].Xml.XmlTools.GetAttributeValue("name", document.SelectSingleNode("/Schedule/Enum"))
        Catch ex As Exception
          ' Ignore exception
        End Try

      End If

      Return name
    End Function

    Private Sub LoadFormat()

      Dim schedulerXmlDatabaseTransformService As IScheduleXmlDatabaseTransformService = Nothing

      If DevicePlatform IsNot Nothing Then
        schedulerXmlDatabaseTransformService = DevicePlatform.GetService(Of IScheduleXmlDatabaseTransformService)()
      End If

      ' ResourceFormat is set only when both a transform service and a configuration exist;
      ' otherwise it keeps its previous value.
      If schedulerXmlDatabaseTransformService IsNot Nothing AndAlso Not String.IsNullOrEmpty(XmlConfiguration.Value) Then

        Try
          ResourceFormat = schedulerXmlDatabaseTransformService.GetFormat(XmlConfiguration.Value, Me.Project)
        Catch ex As Exception
          ' Import failures are rewrapped with the one-based schedule number.
          Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the schedule {0} that prevent importing its format.", (Index + 1)), ex)
        End Try

      End If
    End Sub

    Private Sub IDeviceDataCrcProtection_CrcTest(ByVal deviceCrc As UInt32, ByVal platform As Platform) Implements IDeviceDataCrcProtection.CrcTest
      ' Every path throws: with no configuration the operation is cancelled; otherwise the user is
      ' asked to send the schedule's configuration. The passed CRC is never compared.
      If XmlConfiguration Is Nothing OrElse String.IsNullOrEmpty(XmlConfiguration.Value) Then
        Throw New OperationCanceledException(String.Format("Schedule {0} data have not been sent to device.", Index + 1))
      Else
        Throw New InvalidConfigurationException(String.Format("Schedule {0} has not been sent to device. Choose the ‘Send schedule's configuration’ synchronization option to proceed.", Index + 1))
      End If
    End Sub

#End Region

#Region " IScheduleXmlConfigurationResource Implementation "

    Private ReadOnly Property IScheduleXmlConfigurationResource_Name() As String Implements IScheduleXmlConfigurationResource.Name
      Get
        ' Explicit interface member that forwards to the resource's own Name.
        Return Me.Name
      End Get
    End Property

    Private ReadOnly Property IScheduleXmlConfigurationResource_Index() As Integer Implements IScheduleXmlConfigurationResource.Index
      Get
        ' Forwards the zero-based resource Index unchanged, unlike the one-based numbers in
        ' messages and file names.
        Return Index
      End Get
    End Property

#End Region

  End Class

End Namespace

#End Region
