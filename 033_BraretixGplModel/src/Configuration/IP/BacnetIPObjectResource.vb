' Gives local BACnet objects on an IP device a common base: the object identifier is built from
' the resource Index (instance = Index + 1), and name, tag, type and instance entries are added to
' the property collection. An optional owned trend-log resource is kept in step with the object.
' Property-change, relation-added and index-changed notifications all feed into
' AddTrendLogResource, RemoveTrendLogResource and ChangeTrendLogResourceIndex, which renumber the
' trend log and point its source at this object's type and instance before saving it. Live data
' comes from device services: the present value through IBacnetService, and trend history through
' IGfxService or, for older devices, from numbered files decoded as ASN. The trend-log switch
' exists only after InitializeTrendingProperties has been called; until then
' HasGenerateTrendLogProperty is false and switch changes are never handled.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.IO
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Bacnet.Asn

Namespace Configuration.IP
    ''' <summary>
    ''' Binary serialization goes through the SerializationInfo constructor below, while XML reading
    ''' and writing go through the reader and writer types named in the attribute.
    ''' </summary>
    <Serializable()>
    <Common.PresentValueCompatible(True)>
    <ObjectXmlReader(GetType(BacnetIPObjectResourceXmlReader)), ObjectXmlWriter(GetType(BacnetIPObjectResourceXmlWriter))>
    Public MustInherit Class BacnetIPObjectResource
        Inherits IPResource
        Implements Common.IPresentValueHolder, IPointInfoProvider, ITrendLogResourceOwner, ITaggablePropertyContainer, IBacnetIPObjectResource, Bacnet.IBacnetObjectInfoProvider

        ''' <summary>
        ''' Set to True only while the ObjectName branch of OnResourcePropertyChanged runs, and
        ''' reset to False at its end. Because it is NonSerialized, it is False again after
        ''' deserialization.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

#Region "Properties"
        ''' <inheritdoc/>
        Public MustOverride ReadOnly Property ObjectType() As ObjectType Implements Common.IBacnetObjectResource.ObjectType, Bacnet.IBacnetObjectInfoProvider.ObjectType
        ''' <summary>
        ''' Gets the configurable object types.
        ''' </summary>
        ''' <value>
        ''' The configurable object types.
        ''' </value>
        Protected Overridable ReadOnly Property ConfigurableObjectTypes As ObjectType() Implements IBacnetIPObjectResource.ConfigurableObjectTypes
            Get
                ' By default only the object's own type is configurable; derived classes can
                ' override this to offer more types.
                Return New ObjectType() {ObjectType}
            End Get
        End Property
        ''' <summary>
        ''' Gets the BACnet object instance.
        ''' </summary>
        ''' <value>
        ''' The BACnet object instance.
        ''' </value>
        Public Overridable ReadOnly Property ObjectInstance As Integer Implements Common.IBacnetObjectResource.ObjectInstance, Bacnet.IBacnetObjectInfoProvider.ObjectInstance
            Get
                ' Instances are one-based and Index is zero-based, so Index 0 gives instance 1 and
                ' Index 6 gives instance 7. GetObjectIdentifier, the trend-log source wiring and
                ' the instance enum provider all read this value, so changing the formula moves
                ' every address derived from it.
                Return Index + 1
            End Get
        End Property

        ''' <summary>
        ''' The entry is registered in InitializeProperties as a reflection property over the member
        ''' Name, so reading or writing it goes through the resource's Name.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        Public Overridable ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property
        ''' <summary>
        ''' The instance is reflected from ObjectInstance and so is derived from Index. It is
        ''' read-only and excluded from serialization and XML, so it is never stored and is
        ''' recomputed whenever it is read.
        ''' </summary>
        <BindableProperty(False)>
        <DisplayName("Object instance")>
        <ReadOnlyProperty(True)>
        <Category("BACnet Properties")>
        <SerializableProperty(False)>
        <XmlVisibleAttribute(False)>
        Public ReadOnly Property BacnetObjectInstanceProperty As ReflectionMemberProperty(Of Integer)
            Get
                Return Properties("BacnetObjectInstanceProperty")
            End Get
        End Property

        ''' <summary>
        ''' The type is reflected from ObjectType. Like the instance, it is read-only and never
        ''' stored, because the concrete class fixes it.
        ''' </summary>
        <XmlVisibleAttribute(False)>
        <SerializableProperty(False)>
        <Category("BACnet Properties")>
        <DisplayName("Object type")>
        <ReadOnlyProperty(True)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectTypeProperty As ReflectionMemberProperty(Of Network.Data.Bacnet.ObjectType)
            Get
                Return Properties("BacnetObjectTypeProperty")
            End Get
        End Property
        ''' <summary>
        ''' Determines if the BacnetIpObjectResource has a GenerateTrendLogProperty.
        ''' </summary>        
        Public ReadOnly Property HasGenerateTrendLogProperty As Boolean
            Get
                ' True only after InitializeTrendingProperties has added the GenerateTrendLog
                ' entry. OnResourcePropertyChanged checks this before comparing the changed
                ' property with GenerateTrendLogProperty.
                Return Properties.Contains("GenerateTrendLog")
            End Get
        End Property
        ''' <summary>
        ''' Gets the trend log enabled.
        ''' </summary>
        ''' <value>
        ''' The trend log enabled.
        ''' </value>
        <Category("Trending")>
        <DisplayName("Generate trend logs")>
        <XmlElementPath("General")>
        <DefaultValue(False)>
        <ResourceDrivenUserTrigger(True)>
        Public Overridable ReadOnly Property GenerateTrendLogProperty As GenericProperty(Of Boolean) Implements ITrendLogResourceOwner.GenerateTrendLogProperty
            Get
                ' The collection key is "GenerateTrendLog", not the property's own name. Callers
                ' should check HasGenerateTrendLogProperty first, because the entry is absent
                ' unless InitializeTrendingProperties ran.
                Return Properties("GenerateTrendLog")
            End Get
        End Property

        ''' <summary>
        ''' Indicate if a trendlog must be generated.
        ''' </summary>
        Public ReadOnly Property TrendLogEnabled As Boolean Implements ITrendLogResourceOwner.TrendLogEnabled
            Get
                ' The Nothing check means resources without the trending entry report False
                ' instead of failing.
                Return (GenerateTrendLogProperty IsNot Nothing AndAlso
                        GenerateTrendLogProperty.Value = True)
            End Get
        End Property

        ''' <summary>
        ''' The ManageableCollection attribute names RequestTagsAddableContentTypes by string, so
        ''' that method decides which tag types the editor can add.
        ''' </summary>
        <Category("Metadata")>
        <DisplayName("")>
        <MergableProperty(False)>
        <ManageableCollectionAttribute(True, RequestAddableContentTypeMethodName:="RequestTagsAddableContentTypes")>
        Public Overridable ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent)) Implements ITaggablePropertyContainer.TagsProperty
            Get
                Return Properties("Tags")
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating if editing the property identifier is possible.
        ''' </summary>
        Protected Overridable ReadOnly Property TrendLogPropertyIdentifierEditable As Boolean
            Get
                ' When this returns False, AddTrendLogResource and ChangeTrendLogResourceIndex
                ' force the trend log's property identifier to PresentValue. NotifyRelationAdded
                ' also copies this flag into the trend log source so that its editor follows it.
                Return True
            End Get
        End Property
#End Region
        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetIPObjectResource"/> class.
        ''' </summary>
        ''' <param name="index">The index.</param>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub
        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetIPObjectResource"/> class.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initializes the properties collection.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' The base call must come first, because ObjectDescription has to be in the collection
            ' before IndexOf can find its position.
            MyBase.InitializeProperties()
            ' The name entry is inserted directly before the description entry, so it appears
            ' ahead of it in property order.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))(Me, "Tags", New ObjectPropertyContainerCollection(Of TagComponent)))

            ' The type and instance entries are reflection views of the ObjectType and
            ' ObjectInstance members, not stored values.
            Properties.Add(New ReflectionMemberProperty(Of Network.Data.Bacnet.ObjectType)(Me, "BacnetObjectTypeProperty", "ObjectType"))
            Properties.Add(New ReflectionMemberProperty(Of Integer)(Me, "BacnetObjectInstanceProperty", "ObjectInstance"))
            ' The enum provider makes the instance show as a single choice, built by
            ' GetObjectInstanceValue. OnIndexChanged attaches it again after renumbering.
            BacnetObjectInstanceProperty.AddAttribute(New CustomEnumProviderAttribute(New Func(Of ObjectProperty, List(Of PropertyEnumMember))(AddressOf GetObjectInstanceValue)))
            ' Resetting the name yields an empty string. OnResourcePropertyChanged then replaces
            ' an empty name with the default display name.
            Me.ObjectName.PropertyResetValue = String.Empty
        End Sub
        ''' <summary>
        ''' InitializeProperties does not call this, so only resources that call it get the
        ''' GenerateTrendLog entry and the trend-log handling that depends on it.
        ''' </summary>
        Public Sub InitializeTrendingProperties()
            Properties.Add(New GenericProperty(Of Boolean)(Me, "GenerateTrendLog"))
        End Sub

        ''' <inheritdoc/>
        ''' <summary>
        ''' Gets the object identifier.
        ''' </summary>
        Public Function GetObjectIdentifier() As ObjectIdentifier Implements Common.IBacnetObjectResource.GetObjectIdentifier, Bacnet.IBacnetObjectInfoProvider.GetObjectIdentifier
            ' The identifier is rebuilt on every call from the current type and Index. For
            ' example, Index 4 gives instance 5, so the result always reflects the latest
            ' numbering.
            Return New ObjectIdentifier(ObjectType, ObjectInstance)
        End Function
        ''' <summary>
        ''' Determines if the resource has a priority table
        ''' </summary>
        ''' <returns>True if the resource has a priority table</returns>
        Public Overridable Function HasPriorityTable() As Boolean Implements Common.IBacnetObjectResource.HasPriorityTable
            ' The base class has no priority table. Both HasPriorityTable members return this
            ' result.
            Return False
        End Function
        ''' <inheritdoc/>
        Private Function IPresentValueHolder_GetValue() As Object Implements Common.IPresentValueHolder.GetValue
            ' The present value is read from the live device on every call, requested as Single.
            ' The identifier is taken at call time, so a renumbered resource reads its new
            ' address.
            Dim service = DevicePlatform.Device.GetService(Of IBacnetService)()
            'Value property
            Return service.ReadObjectProperty(GetObjectIdentifier(), PropertyIdentifier.PresentValue, GetType(Single), -1, -1)
        End Function
        ''' <inheritdoc/>
        Private Function IPresentValueHolder_GetFormattedValue() As String Implements Common.IPresentValueHolder.GetFormattedValue
            ' The boxed result is converted with CSng, so the device read must produce something
            ' convertible to Single. ResourceFormat, when set, formats the value against the
            ' project.
            Dim value = CSng(IPresentValueHolder_GetValue())
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText(value, Project)
            End If
            Return CStr(value)
        End Function
        ''' <inheritdoc/>
        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements Common.IPresentValueHolder.GetFormat
            Return ResourceFormat
        End Function
        ''' <summary>
        ''' Returns device object instance, BACNet object instance and BACNet object type
        ''' </summary>
        ''' <returns>The point information.</returns>
        Public Function GetPointInformation() As PointInfo Implements IPointInfoProvider.GetPointInformation
            ' The resource type's display name loses its spaces, so "Binary Input" becomes
            ' "BinaryInput". The zero-based Index and the one-based instance from the identifier
            ' are passed side by side.
            Dim identifier = GetObjectIdentifier()
            Return New PointInfo(ResourceManager.GetResourceDisplayName(Me.GetType()).Replace(" ", ""), Name, identifier.ObjectType, Index, identifier.InstanceId)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' All handling, including the base call, is skipped during the intermediate step of a
            ' renumbering. This keeps half-renumbered states from renaming, creating or removing
            ' trend logs.
            If (ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep) Then
                ' Select Case True runs only the first case whose condition is true, tested from
                ' top to bottom.
                Select Case True
                    Case e.RootEvent.Property Is ObjectName
                        m_ManualChange = True
                        ' An emptied name is replaced by the default display name, so the rename
                        ' below uses that default as the new prefix.
                        If String.IsNullOrEmpty(ObjectName.Value) Then
                            ObjectName.Value = GetDefaultNameToDisplay()
                        End If
                        If ResourceManager IsNot Nothing Then
                            ' Only trend logs that this resource points to as source are searched,
                            ' and of those only SingleOwnership relations are renamed.
                            Dim traceLogs =
                                ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPTrendLogResource))
                            For Each relation In traceLogs
                                If (relation.Type = ResourceRelationshipType.SingleOwnership) Then
                                    Dim trendLog = DirectCast(relation.ToResource, BacnetIPTrendLogResource)
                                    Dim oldName = CStr(e.OldValue)
                                    ' The renamed trend log keeps its suffix and swaps only the
                                    ' old prefix. For example, old name "Pump1", new name "Boiler"
                                    ' and trend log "Pump1_TL" give "Boiler_TL". Trend logs whose
                                    ' names do not start with the old name are left alone.
                                    If (trendLog.ObjectName.Value.StartsWith(oldName)) Then
                                        trendLog.ObjectName.Value = ObjectName.Value & trendLog.ObjectName.Value.Substring(oldName.Length)
                                        ' Each renamed trend log is saved at once, inside the
                                        ' loop.
                                        trendLog.ObjectName.Save()
                                    End If
                                End If
                            Next
                        End If
                        m_ManualChange = False

                    ' Object.Equals handles Nothing on either side, so only a real change of the
                    ' flag adds or removes the trend log.
                    Case HasGenerateTrendLogProperty AndAlso
                         e.RootEvent.Property Is GenerateTrendLogProperty AndAlso
                         Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)
                        ' While Deserializing is set, loading a resource with the flag already on
                        ' neither creates nor removes a trend log.
                        If Not Deserializing Then
                            If GenerateTrendLogProperty.Value Then
                                AddTrendLogResource()
                            Else
                                RemoveTrendLogResource()
                            End If
                        End If
                    ' This case tests e.Property rather than e.RootEvent.Property, unlike the two
                    ' cases above.
                    Case e.Property Is ObjectDescription
                        OnDescriptionChanged()
                End Select

                ' The base handler runs after this class's own reaction, and only outside the
                ' intermediate renumbering step.
                MyBase.OnResourcePropertyChanged(e)
            End If
        End Sub

        ''' <inheritdoc/>
        Private Sub OnDescriptionChanged() Implements ITrendLogResourceOwner.OnDescriptionChanged
            BacnetIPTrendLogResource.UpdateTrendLogDescription(Me)
        End Sub
        ''' <inheritdoc/>
        ''' <summary>
        ''' Gets the trend log resource.
        ''' </summary>
        Public Function GetTrendLogResource() As BacnetIPTrendLogResource Implements ITrendLogResourceOwner.GetTrendLogResource
            Return BacnetIPTrendLogResource.GetResourceAssociatedTrendLog(Me)
        End Function

        ''' <summary>
        ''' Adds the trend log resource.
        ''' </summary>
        Public Overridable Sub AddTrendLogResource() Implements ITrendLogResourceOwner.AddTrendLogResource
            ' An existing associated trend log is reused and renumbered; otherwise a new one is
            ' attached. In both cases the source fields below are rewritten.
            Dim trendLog = BacnetIPTrendLogResource.GetResourceAssociatedTrendLog(Me)
            If trendLog IsNot Nothing Then
                ChangeTrendLogResourceIndex(trendLog)
            Else
                trendLog = BacnetIPTrendLogResource.AddTrendLogToResource(Me)
            End If
            ' The source is pointed at the local device and at this object's current type and
            ' instance, so the trend log records this object.
            trendLog.Source.Value.UseLocalDevice.Value = True
            trendLog.Source.Value.ObjectType.Value = ObjectType
            trendLog.Source.Value.ObjectInstance.Value = ObjectInstance
            If (Not TrendLogPropertyIdentifierEditable) Then
                trendLog.Source.Value.PropertyIdentifier.Value = PropertyIdentifier.PresentValue
            End If
            ' The description is refreshed before saving, so the saved trend log carries the
            ' owner's current description.
            BacnetIPTrendLogResource.UpdateTrendLogDescription(Me)
            trendLog.Save()
        End Sub
        ''' <summary>
        ''' Removes the trend log resource.
        ''' </summary>
        Public Overridable Sub RemoveTrendLogResource() Implements ITrendLogResourceOwner.RemoveTrendLogResource
            BacnetIPTrendLogResource.RemoveTrendLogFromResource(Me)
        End Sub
        ''' <summary>
        ''' Notify if relation is added.
        ''' </summary>
        ''' <param name="relation">Relation added if it's trendlog we will update it.</param>
        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            ' When this resource is the source of a new trend-log relation, the trend log is
            ' renumbered before the base class records the relation.
            If (Me Is relation.FromResource AndAlso
                TypeOf relation.ToResource Is BacnetIPTrendLogResource) Then
                ChangeTrendLogResourceIndex(CType(relation.ToResource, BacnetIPTrendLogResource))
            End If
            MyBase.NotifyRelationAdded(relation)
            ' This check does not require this resource to be the source. It applies to any added
            ' relation whose target is a trend log other than this resource.
            If (TypeOf relation.ToResource Is BacnetIPTrendLogResource AndAlso
                relation.ToResource IsNot Me) Then
                CType(relation.ToResource, BacnetIPTrendLogResource).Source.Value.PropertyIdentifierEditable = TrendLogPropertyIdentifierEditable
                ' The trend log source receives the editability flag and any extra identifier
                ' types that this class or a derived class allows.
                AddExtraTrendLogPropertyIdentifierTypes(CType(relation.ToResource, BacnetIPTrendLogResource))
            End If
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            ' The base call runs first so that Index already holds newIndex when the trend-log
            ' index and the instance are computed.
            MyBase.OnIndexChanged(oldIndex, newIndex)
            ' GetResourceAssociatedTrendLog may return Nothing, and ChangeTrendLogResourceIndex
            ' then does nothing.
            ChangeTrendLogResourceIndex(BacnetIPTrendLogResource.GetResourceAssociatedTrendLog(Me))

            ' The provider reads ObjectInstance when it is invoked, so after the index change it
            ' lists the new instance.
            BacnetObjectInstanceProperty.AddAttribute(New CustomEnumProviderAttribute(New Func(Of ObjectProperty, List(Of PropertyEnumMember))(AddressOf GetObjectInstanceValue)))
        End Sub
        ''' <summary>
        ''' Changes the trend log resource with the right index base on resource name.
        ''' </summary>
        ''' <param name="trendLog">The trend log resource.</param>
        Protected Sub ChangeTrendLogResourceIndex(trendLog As BacnetIPTrendLogResource)
            ' Nothing is done when there is no trend log or when it already has the generated
            ' index. In that case the source fields are neither rewritten nor saved.
            If trendLog IsNot Nothing Then
                Dim resourceIndex = BacnetIPTrendLogResource.GenerateTrendLogResourceIndex(Me)
                If (trendLog.Index <> resourceIndex) Then
                    ' The trend log moves to the index generated from this resource, and then its
                    ' source is re-pointed at this object's now-current instance.
                    ResourceManager.ChangeResourceIndex(trendLog, resourceIndex, False)
                    trendLog.Source.Value.UseLocalDevice.Value = True
                    trendLog.Source.Value.ObjectType.Value = ObjectType
                    trendLog.Source.Value.ObjectInstance.Value = ObjectInstance
                    If (Not TrendLogPropertyIdentifierEditable) Then
                        trendLog.Source.Value.PropertyIdentifier.Value = PropertyIdentifier.PresentValue
                    End If
                    trendLog.Save()
                End If
            End If
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Function GetTargetResourceForRelationCopy(sourceRelation As ResourceRelationship, targetOwnerResource As ResourceUsageInfo) As ConfigurableResource
            ' When relations are copied, a trend-log target maps to the target owner's own trend
            ' log. The result can be Nothing if that owner has none.
            If TypeOf sourceRelation.ToResource Is BacnetIPTrendLogResource AndAlso
                TypeOf targetOwnerResource Is ITrendLogResourceOwner Then
                Return CType(targetOwnerResource, ITrendLogResourceOwner).GetTrendLogResource()
            End If
            Return MyBase.GetTargetResourceForRelationCopy(sourceRelation, targetOwnerResource)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Function GetAutomaticNamingSearchType() As Type
            ' Automatic naming searches on the base type, so every derived object type shares one
            ' search type.
            Return GetType(BacnetIPObjectResource)
        End Function

        ''' <summary>
        ''' Gets the trend log records.
        ''' </summary>
        Public Overridable Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            ' Reading history needs an online device, so a missing platform or an offline device
            ' throws InvalidOperationException.
            If DevicePlatform Is Nothing OrElse
                Not DevicePlatform.DeviceIsOnline Then
                Throw New InvalidOperationException("Device is offline.")
            End If
            ' An unknown device version counts as new. Versions at or above the threshold use the
            ' service, and older ones fall back to reading files.
            If DevicePlatform.DeviceVersion Is Nothing OrElse
                DevicePlatform.DeviceVersion >= New Version("1.1.15160") Then
                Return GetPointHistoryFromService()
            Else
                Return GetPointHistoryFromFileSystem()
            End If
        End Function
        ''' <summary>
        ''' Gets the point history from the GFX service.
        ''' </summary>
        Private Function GetPointHistoryFromService() As List(Of ITrendLogRecord)
            ' A device without IGfxService yields an empty list, not an exception. The query spans
            ' Date.MinValue to Date.MaxValue with a record limit of Integer.MaxValue.
            Dim gfxService = DevicePlatform.Device.GetService(Of IGfxService)()
            Dim records As New List(Of ITrendLogRecord)
            If gfxService IsNot Nothing Then
                records.AddRange(gfxService.GetTrendLogRecords(GetObjectIdentifier(), Date.MinValue, Date.MaxValue, Integer.MaxValue, True, False).OfType(Of ITrendLogRecord)())
            End If
            Return records
        End Function

        ''' <summary>
        ''' Gets the point history from the file system.
        ''' </summary>
        Private Function GetPointHistoryFromFileSystem() As List(Of ITrendLogRecord)
            Dim encodedData = GetPointHistoryFromMultipleFiles()
            ' The bytes of every file are joined in order and decoded as one ASN sequence of
            ' LogRecord items.
            Dim data = CType(AsnDecoder.Decode(GetType(SequenceOfWrapper(Of LogRecord)), encodedData), SequenceOfWrapper(Of LogRecord))

            Dim records As New List(Of ITrendLogRecord)
            For Each item In data.Objects
                ' Each datum has one active choice. Only boolean, real, enumerated, unsigned and
                ' signed data make records; any other active kind is skipped without an error.
                Dim activeProperty = item.LogDatum.GetActiveProperty()
                Select Case True
                    Case activeProperty Is item.LogDatum.BooleanValueProperty
                        ' Each record keeps the decoded timestamp converted by ToSystemDate,
                        ' together with the raw typed value.
                        records.Add(New TrendLogRecord() With {.TimeStamp = item.Timestamp.ToSystemDate(), .Value = item.LogDatum.BooleanValue})
                    Case activeProperty Is item.LogDatum.RealValueProperty
                        records.Add(New TrendLogRecord() With {.TimeStamp = item.Timestamp.ToSystemDate(), .Value = item.LogDatum.RealValue})
                    Case activeProperty Is item.LogDatum.EnumValueProperty
                        records.Add(New TrendLogRecord() With {.TimeStamp = item.Timestamp.ToSystemDate(), .Value = item.LogDatum.EnumValue})
                    Case activeProperty Is item.LogDatum.UnsignedValueProperty
                        records.Add(New TrendLogRecord() With {.TimeStamp = item.Timestamp.ToSystemDate(), .Value = item.LogDatum.UnsignedValue})
                    Case activeProperty Is item.LogDatum.SignedValueProperty
                        records.Add(New TrendLogRecord() With {.TimeStamp = item.Timestamp.ToSystemDate(), .Value = item.LogDatum.SignedValue})
                End Select
            Next
            Return records
        End Function
        ''' <summary>
        ''' Point history of firmware before 1.1.15160. This version the GFX service is not available.
        ''' 
        ''' This method is used to get the trend log value on a device with firmware before 1.1.15160.
        ''' 
        ''' Get the history from multiple files inside the BacnetTrendLog file folder.
        ''' </summary>
        Private Function GetPointHistoryFromMultipleFiles() As Byte()
            ' Both DirectCasts throw InvalidCastException unless the platform is an IPPlatform and
            ' the "BacnetTrendLog" component is a DeviceFileComponent.
            Dim fileFolderComp = DirectCast(DirectCast(DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("BacnetTrendLog"), DeviceFileComponent)
            Dim parameters As New Dictionary(Of DeviceFileComponentFormatParameter, String)
            ' The folder name uses the trend log's own Index + 1, not this object's instance, so
            ' without an associated trend log there is no history. For example, trend log Index 6
            ' gives the ObjectInstance parameter "7".
            Dim trendLog = GetTrendLogResource()
            If trendLog Is Nothing Then
                Return New Byte() {}
            End If
            parameters.Add(DeviceFileComponentFormatParameter.ObjectInstance, CStr(trendLog.Index + 1))
            'Get the path for the file folder
            Dim folderPath = DeviceFileComponent.FormatParameters(fileFolderComp.FilePath, parameters)
            'Remove the xml at the end of the path
            folderPath = folderPath.Replace(".xml", String.Empty)
            'Get the list of files of the FileFolder (xml file)
            Dim stringXml As String = Nothing
            ' A missing folder gives an empty byte array, while other exceptions from the file
            ' service propagate.
            Try
                stringXml = DevicePlatform.Device.GetService(Of IFileService)().ListFolder(folderPath)
            Catch ex As FileNotFoundException
                Return New Byte() {}
            End Try

            Dim folderXml = New XmlDocument()
            ' LoadXml throws XmlException if the folder listing is not well-formed XML.
            folderXml.LoadXml(stringXml)

            'Get the file list
            Dim dic As New Dictionary(Of Integer, String)
            ' Only files whose base name parses as an integer are kept: "12.log" is keyed 12, and
            ' a name such as "index.xml" is ignored.
            For Each node As XmlNode In folderXml.SelectNodes("FileFolder/Files/File")
                Dim filename = XmlTools.GetAttributeValue("name", node, String.Empty)
                Dim number As Integer
                If Integer.TryParse(Path.GetFileNameWithoutExtension(filename), number) Then
                    Dim fullPath = Path.Combine(folderPath, filename)
                    ' Path.Combine may use backslashes, so they are turned into forward slashes
                    ' for the device path.
                    fullPath = fullPath.Replace("\", "/")
                    dic.Add(number, fullPath)
                End If
            Next
            'Files need to be read in numerical order.
            Dim data As New List(Of Byte)
            ' The files are sorted by their parsed number so that "2" comes before "10"; ordering
            ' by string would put "10" first. The order in which the bytes are joined decides the
            ' order of the decoded records.
            For Each fileEntry In dic.OrderBy(Function(f) f.Key)
                ' A file that disappears between listing and reading is skipped, and the remaining
                ' files are still joined.
                Try
                    data.AddRange(DevicePlatform.Device.GetService(Of IFileService)().ReadFile(fileEntry.Value))
                Catch ex As FileNotFoundException
                    'this log file does not exist.
                    Continue For
                End Try
            Next
            Return data.ToArray()
        End Function

#Region "Metadata"
        ''' <summary>
        ''' The Tags attribute finds this method by name, so renaming it breaks the tag editor.
        ''' LogicalTreeTag is the only type it allows.
        ''' </summary>
        Protected Function RequestTagsAddableContentTypes(prop As ObjectProperty) As List(Of Type)
            Return New List(Of Type) From {
                GetType(LogicalTreeTag)
            }
        End Function
#End Region

        ''' <summary>
        ''' Adds extra property identifier types.
        ''' </summary>
        ''' <param name="value">The trend log resource.</param>
        Protected Overridable Sub AddExtraTrendLogPropertyIdentifierTypes(value As BacnetIPTrendLogResource)
            ' The base class adds Enumerated to the trend log's extra property identifier types.
            ' Derived classes can override this to allow other types.
            value.Source.Value.ExtraPropertyIdentifierTypes.Add(AsnPrimitiveType.Enumerated)
        End Sub

        ''' <summary>
        ''' Gets the object instance value.
        ''' </summary>
        Private Function GetObjectInstanceValue() As List(Of PropertyEnumMember)
            ' The list has exactly one entry. For example, Index 2 gives value 3 with text "3".
            Return New List(Of PropertyEnumMember) From {
                    New PropertyEnumMember(ObjectInstance, ObjectInstance.ToString())
                    }
        End Function

#Region "Braretix.Gpl.Model.Configuration.Bacnet.IBacnetObjectInfoProvider implementation"
        Private Overloads Sub ConfigureDevice(targetPlatform As Platforms.Platform) Implements Bacnet.IBacnetObjectInfoProvider.ConfigureDevice
            MyBase.ConfigureDevice(targetPlatform)
        End Sub
        Private Function GetDevicePlatform() As Platforms.Platform Implements Bacnet.IBacnetObjectInfoProvider.GetDevicePlatform
            Return DevicePlatform
        End Function

        Private Function IsOperableConfiguration() As Boolean Implements Bacnet.IBacnetObjectInfoProvider.IsOperableConfiguration
            ' The object counts as operable exactly when the resource is configured.
            Return IsConfigured
        End Function

        Private ReadOnly Property IsRemote As Boolean Implements Bacnet.IBacnetObjectInfoProvider.IsRemote
            Get
                ' These objects always live on the local device, which is why the remote option of
                ' HasPriorityTable is ignored.
                Return False ' local devices only
            End Get
        End Property

        Private ReadOnly Property DeviceInstance As Integer Implements Bacnet.IBacnetObjectInfoProvider.DeviceInstance
            Get
                ' This is the device's own instance from the BACnet service, not this object's
                ' ObjectInstance.
                Return DevicePlatform.Device.GetService(Of IBacnetService)().DeviceInstance
            End Get
        End Property

        Private ReadOnly Property DisplayName As String Implements Bacnet.IBacnetObjectInfoProvider.DisplayName
            Get
                Return GetDefaultNameToDisplay()
            End Get
        End Property

        Private Function HasPriorityTable(remoteOption As Bacnet.BacnetObjectPriorityTableCheckMethod) As Boolean Implements Bacnet.IBacnetObjectInfoProvider.HasPriorityTable
            ' The check method is ignored because the object is always local. The result comes
            ' from the overridable HasPriorityTable.
            Return HasPriorityTable()
        End Function

        Private Function HasPropertyIdentifier(propertyId As PropertyIdentifier) As Boolean Implements Bacnet.IBacnetObjectInfoProvider.HasPropertyIdentifier
            Return GetStandardBacnetObjectProperty(propertyId) IsNot Nothing
        End Function

        Private Function GetStandardBacnetObjectProperty(propertyId As PropertyIdentifier) As BacnetProperty
            ' A temporary standard object of the associated type is built only to look up the
            ' property. There is no such type when GetAssociatedStandardObjectType returns
            ' Nothing, and the result is then Nothing.
            Dim objectId = GetObjectIdentifier()
            Dim standardType = objectId.GetAssociatedStandardObjectType()
            If standardType Is Nothing Then
                Return Nothing
            End If
            ' Activator passes Nothing and the identifier, so the standard type must have a
            ' constructor that accepts those two arguments.
            Dim stdObject = DirectCast(Activator.CreateInstance(standardType, Nothing, objectId), StandardBacnetObject)
            Return stdObject.Properties.GetPropertyFromIdentifier(propertyId)
        End Function
#End Region

    End Class

End Namespace
