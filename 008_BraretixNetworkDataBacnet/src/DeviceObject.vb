' Models a BACnet device object as one wrapper per device property, each a GenericBacnetProperty
' field whose attributes record its property identifier and ASN tag number, plus flags such as
' optional, sequence-of, read-once, read-only or a network timeout. Nothing exists until
' InitializeProperties runs: that override first lets the base class build its own wrappers, then
' creates one wrapper per field, passing Me as owner and the field's name. Each property is
' exposed twice. A ...Property getter returns the wrapper itself, and a plain-named property reads
' or writes that wrapper's Value. Collection-valued properties get no setter, so callers change
' their contents instead of replacing them.
Imports Braretix.Network.Data.Bacnet.Asn
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
''' <summary>
''' The class is Serializable and also declares the protected (SerializationInfo, StreamingContext)
''' constructor further down, which is the pattern .NET formatters use when rebuilding an object;
''' AsnSequence marks the whole object as an ASN sequence of its tagged fields.
''' </summary>
<Serializable>
<AsnSequence>
Public Class DeviceObject
    Inherits StandardBacnetObject
#Region " Properties "
    '112
    <PropertyIdentifier(PropertyIdentifier.SystemStatus)>
    <NetworkTimeOut(2000)>
    <AsnTagNumber(112)>
    Private m_SystemStatus As GenericBacnetProperty(Of DeviceStatus)

    '121
    <PropertyIdentifier(PropertyIdentifier.VendorName)>
    <ReadOnlyProperty(True)>
    <ReadOnce()>
    <AsnTagNumber(121)>
    Private m_VendorName As GenericBacnetProperty(Of String)

    '120
    <PropertyIdentifier(PropertyIdentifier.VendorIdentifier)>
    <ReadOnlyProperty(True)>
    <ReadOnce()>
    <AsnTagNumber(120)>
    <AsnMapToPrimitive(AsnPrimitiveType.UnsignedInteger)>
    Private m_VendorIdentifier As GenericBacnetProperty(Of VendorIdentifier)

    '70
    <PropertyIdentifier(PropertyIdentifier.ModelName)>
    <ReadOnlyProperty(True)>
    <ReadOnce()>
    <AsnTagNumber(70)>
    Private m_ModelName As GenericBacnetProperty(Of String)

    '44
    <PropertyIdentifier(PropertyIdentifier.FirmwareRevision)>
    <AsnTagNumber(44)>
    Private m_FirmwareRevision As GenericBacnetProperty(Of String)

    '12
    <PropertyIdentifier(PropertyIdentifier.ApplicationSoftwareVersion)>
    <AsnTagNumber(12)>
    Private m_ApplicationSoftwareVersion As GenericBacnetProperty(Of String)

    '58 Optional
    <PropertyIdentifier(PropertyIdentifier.Location)>
    <AsnTagNumber(58)>
    <AsnOptional()>
    Private m_Location As GenericBacnetProperty(Of String)

    '28  Optional
    <PropertyIdentifier(PropertyIdentifier.Description)>
    <ReadOnlyProperty(False)>
    <AsnTagNumber(28)>
    <AsnOptional()>
    Private m_Description As GenericBacnetProperty(Of String)

    '98
    <PropertyIdentifier(PropertyIdentifier.ProtocolVersion)>
    <AsnTagNumber(98)>
    Private m_ProtocolVersion As GenericBacnetProperty(Of UInteger)

    '139
    <PropertyIdentifier(PropertyIdentifier.ProtocolRevision)>
    <AsnTagNumber(139)>
    Private m_ProtocolRevision As GenericBacnetProperty(Of UInteger)

    '97
    <PropertyIdentifier(PropertyIdentifier.ProtocolServicesSupported)>
    <ReadOnce()>
    <AsnTagNumber(97)>
    Private m_ProtocolServicesSupported As GenericBacnetProperty(Of BitString(Of ServiceType))

    '96
    <PropertyIdentifier(PropertyIdentifier.ProtocolObjectTypesSupported)>
    <ReadOnce()>
    <AsnTagNumber(96)>
    Private m_ProtocolObjectTypesSupported As GenericBacnetProperty(Of BitString(Of ObjectType))

    '76  Sequence of Object identifier
    <PropertyIdentifier(PropertyIdentifier.ObjectList)>
    <AsnTagNumber(76)>
    <AsnSequenceOf()>
    Private m_ObjectList As GenericBacnetProperty(Of ObjectPropertyCollection(Of ObjectIdentifier))

    '62
    <PropertyIdentifier(PropertyIdentifier.MaxApduLengthAccepted)>
    <ReadOnce()>
    <AsnTagNumber(62)>
    Private m_MaxAPDULengthSupported As GenericBacnetProperty(Of UInteger)

    '107
    <PropertyIdentifier(PropertyIdentifier.SegmentationSupported)>
    <ReadOnce()>
    <AsnTagNumber(107)>
    Private m_SegmentationSupported As GenericBacnetProperty(Of SegmentationType)

    '122 Optional
    <PropertyIdentifier(PropertyIdentifier.VtClassesSupported)>
    <ReadOnce()>
    <AsnTagNumber(122)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_VtClassesSupported As GenericBacnetProperty(Of ObjectPropertyCollection(Of VTClass))

    '5 not mandatory
    <PropertyIdentifier(PropertyIdentifier.ActiveVtSessions)>
    <AsnTagNumber(5)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_ActiveVtSessions As GenericBacnetProperty(Of ObjectPropertyCollection(Of VTSession))

    '57 Not Mandatory
    <PropertyIdentifier(PropertyIdentifier.LocalTime)>
    <AsnTagNumber(57)>
    <AsnOptional()>
    Private m_LocalTime As GenericBacnetProperty(Of TimeInfo)

    '56
    <PropertyIdentifier(PropertyIdentifier.LocalDate)>
    <AsnTagNumber(56)>
    <AsnOptional()>
    Private m_LocalDate As GenericBacnetProperty(Of DateInfo)

    '119  Not Mandatory
    <PropertyIdentifier(PropertyIdentifier.UtcOffset)>
    <AsnTagNumber(119)>
    <AsnOptional()>
    Private m_UtcOffset As GenericBacnetProperty(Of Integer)

    '24 Not Mandatory
    <PropertyIdentifier(PropertyIdentifier.DaylightSavingsStatus)>
    <AsnTagNumber(24)>
    <AsnOptional()>
    Private m_DaylightSavingsStatus As GenericBacnetProperty(Of Boolean)

    '10
    <PropertyIdentifier(PropertyIdentifier.ApduSegmentTimeout)>
    <AsnTagNumber(10)>
    Private m_ApduSegmentTimeout As GenericBacnetProperty(Of UInteger)

    '11
    <PropertyIdentifier(PropertyIdentifier.ApduTimeout)>
    <AsnTagNumber(11)>
    Private m_ApduTimeout As GenericBacnetProperty(Of UInteger)


    '73
    <PropertyIdentifier(PropertyIdentifier.NumberOfAPDURetries)>
    <AsnTagNumber(73)>
    Private m_NumberOfAPDURetries As GenericBacnetProperty(Of UInteger)

    '55 Not Mandatory
    <PropertyIdentifier(PropertyIdentifier.ListOfSessionKeys)>
    <AsnTagNumber(55)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_ListOfSessionKeys As GenericBacnetProperty(Of ObjectPropertyCollection(Of SessionKey))

    '116 Not Mandatory
    <PropertyIdentifier(PropertyIdentifier.TimeSynchronizationRecipients)>
    <AsnTagNumber(116)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_TimeSynchronizationRecipients As GenericBacnetProperty(Of ObjectPropertyCollection(Of Recipient))

    '64 Not Mandatory
    <PropertyIdentifier(PropertyIdentifier.MaxMaster)>
    <AsnTagNumber(64)>
    <AsnOptional()>
    Private m_MaxMaster As GenericBacnetProperty(Of UInteger)

    '63 Not mandatory
    <PropertyIdentifier(PropertyIdentifier.MaxInfoFrames)>
    <AsnTagNumber(63)>
    <AsnOptional()>
    Private m_MaxInfoFrames As GenericBacnetProperty(Of UInteger)

    '30
    <PropertyIdentifier(PropertyIdentifier.DeviceAddressBinding)>
    <AsnTagNumber(30)>
    <AsnSequenceOf()>
    Private m_DeviceAddressBinding As GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))

    '155
    <PropertyIdentifier(PropertyIdentifier.DatabaseRevision)>
    <AsnTagNumber(155)>
    Private m_DatabaseRevision As GenericBacnetProperty(Of UInteger)

    '154
    <PropertyIdentifier(PropertyIdentifier.ConfigurationFiles)>
    <AsnTagNumber(154)>
    <AsnSequenceOf()>
    Private m_ConfigurationFiles As GenericBacnetProperty(Of ObjectPropertyCollection(Of ObjectIdentifier))

    '157
    <PropertyIdentifier(PropertyIdentifier.LastRestoreTime)>
    <AsnTagNumber(157)>
    Private m_LastRestoreTime As GenericBacnetProperty(Of TimeStamp)

    '153
    <PropertyIdentifier(PropertyIdentifier.BackupFailureTimeout)>
    <AsnTagNumber(153)>
    Private m_BackupFailureTimeout As GenericBacnetProperty(Of UInt16)

    '152
    <PropertyIdentifier(PropertyIdentifier.ActiveCovSubscriptions)>
    <AsnTagNumber(152)>
    <AsnSequenceOf()>
    Private m_ActiveCovSubscriptions As GenericBacnetProperty(Of ObjectPropertyCollection(Of COVSubscription))

    '167
    <PropertyIdentifier(PropertyIdentifier.MaxSegmentsAccepted)>
    <AsnTagNumber(167)>
    Private m_MaxSegmentsAccepted As GenericBacnetProperty(Of UInteger)

    '172 Not mandatory
    <PropertyIdentifier(PropertyIdentifier.SlaveProxyEnable)>
    <AsnTagNumber(172)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_SlaveProxyEnable As GenericBacnetProperty(Of ObjectPropertyCollection(Of Boolean))

    '169 Not mandatory
    <PropertyIdentifier(PropertyIdentifier.AutoSlaveDiscovery)>
    <AsnTagNumber(169)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_AutoSlaveDiscovery As GenericBacnetProperty(Of ObjectPropertyCollection(Of Boolean))

    '171
    <PropertyIdentifier(PropertyIdentifier.SlaveAddressBinding)>
    <AsnTagNumber(171)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_SlaveAddressBinding As GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))

    '170
    <PropertyIdentifier(PropertyIdentifier.ManualSlaveAddressBinding)>
    <AsnTagNumber(170)>
    <AsnOptional()>
    <AsnSequenceOf()>
    Private m_ManualSlaveAddressBinding As GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))

    '168 Not mandatory
    <PropertyIdentifier(PropertyIdentifier.ProfileName)>
    <ReadOnce()>
    <AsnTagNumber(168)>
    <AsnOptional()>
    Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

    ''' <summary>
    ''' The ...Property getters return the wrapper instance held in the field, not its value. Before
    ''' InitializeProperties has run, every field is still Nothing, so each of these getters returns
    ''' Nothing rather than throwing.
    ''' </summary>
    Public ReadOnly Property SystemStatusProperty As GenericBacnetProperty(Of DeviceStatus)
        Get
            Return m_SystemStatus
        End Get
    End Property
    ''' <summary>
    ''' VendorName, VendorIdentifier and ModelName come from fields marked ReadOnlyProperty(True)
    ''' and ReadOnce; this getter hands back the wrapper without acting on either flag.
    ''' </summary>
    Public ReadOnly Property VendorNameProperty As GenericBacnetProperty(Of String)
        Get
            Return m_VendorName
        End Get
    End Property
    ''' <summary>
    ''' The field behind this wrapper carries AsnMapToPrimitive(UnsignedInteger), so although its
    ''' value type is VendorIdentifier, the attribute maps it to an unsigned-integer primitive under
    ''' tag 120.
    ''' </summary>
    Public ReadOnly Property VendorIdentifierProperty As GenericBacnetProperty(Of VendorIdentifier)
        Get
            Return m_VendorIdentifier
        End Get
    End Property
    Public ReadOnly Property ModelNameProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ModelName
        End Get
    End Property
    Public ReadOnly Property FirmwareRevisionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_FirmwareRevision
        End Get
    End Property
    Public ReadOnly Property ApplicationSoftwareVersionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ApplicationSoftwareVersion
        End Get
    End Property
    ''' <summary>
    ''' Location and Description are the first AsnOptional fields in the list; Description is the
    ''' only string field marked ReadOnlyProperty(False) explicitly rather than leaving the
    ''' attribute off.
    ''' </summary>
    Public ReadOnly Property LocationProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Location
        End Get
    End Property
    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property
    ''' <summary>
    ''' The return type is UInt32 while the field is declared UInteger; in Visual Basic these name
    ''' the same type, so the field is returned as is with no conversion, and the same holds for
    ''' Int32 against Integer on UtcOffset.
    ''' </summary>
    Public ReadOnly Property ProtocolVersionProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ProtocolVersion
        End Get
    End Property
    Public ReadOnly Property ProtocolRevisionProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ProtocolRevision
        End Get
    End Property
    ''' <summary>
    ''' The services and object-types wrappers hold bit strings indexed by ServiceType and
    ''' ObjectType, and both fields are ReadOnce.
    ''' </summary>
    Public ReadOnly Property ProtocolServicesSupportedProperty As GenericBacnetProperty(Of BitString(Of ServiceType))
        Get
            Return m_ProtocolServicesSupported
        End Get
    End Property
    Public ReadOnly Property ProtocolObjectTypesSupportedProperty As GenericBacnetProperty(Of BitString(Of ObjectType))
        Get
            Return m_ProtocolObjectTypesSupported
        End Get
    End Property
    ''' <summary>
    ''' ObjectList is an AsnSequenceOf field under tag 76, so its value is a collection of
    ''' ObjectIdentifier entries rather than a single identifier.
    ''' </summary>
    Public ReadOnly Property ObjectListProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of ObjectIdentifier))
        Get
            Return m_ObjectList
        End Get
    End Property
    ''' <summary>
    ''' The field behind this wrapper is tagged with PropertyIdentifier.MaxApduLengthAccepted, but
    ''' its name, and therefore the name string passed in InitializeProperties, is
    ''' m_MaxAPDULengthSupported. Code that looks a wrapper up by identifier and code that looks it
    ''' up by name will therefore use different words.
    ''' </summary>
    Public ReadOnly Property MaxAPDULengthSupportedProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MaxAPDULengthSupported
        End Get
    End Property
    ''' <summary>
    ''' SegmentationSupported is ReadOnce and holds a SegmentationType value rather than a number.
    ''' </summary>
    Public ReadOnly Property SegmentationSupportedProperty As GenericBacnetProperty(Of SegmentationType)
        Get
            Return m_SegmentationSupported
        End Get
    End Property
    ''' <summary>
    ''' VtClassesSupported and ActiveVtSessions are both optional sequence-of fields, and
    ''' VtClassesSupported is also ReadOnce.
    ''' </summary>
    Public ReadOnly Property VtClassesSupportedProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of VTClass))
        Get
            Return m_VtClassesSupported
        End Get
    End Property
    Public ReadOnly Property ActiveVtSessionsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of VTSession))
        Get
            Return m_ActiveVtSessions
        End Get
    End Property
    ''' <summary>
    ''' LocalTime and LocalDate are separate optional wrappers with their own tags, 57 and 56.
    ''' Setting one does not touch the other, so a caller that needs both must write both.
    ''' </summary>
    Public ReadOnly Property LocalTimeProperty As GenericBacnetProperty(Of TimeInfo)
        Get
            Return m_LocalTime
        End Get
    End Property
    Public ReadOnly Property LocalDateProperty As GenericBacnetProperty(Of DateInfo)
        Get
            Return m_LocalDate
        End Get
    End Property
    Public ReadOnly Property UtcOffsetProperty As GenericBacnetProperty(Of Int32)
        Get
            Return m_UtcOffset
        End Get
    End Property
    Public ReadOnly Property DaylightSavingsStatusProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_DaylightSavingsStatus
        End Get
    End Property
    ''' <summary>
    ''' The three APDU settings, segment timeout, timeout and retries, are plain UInt32 wrappers
    ''' with no optional flag.
    ''' </summary>
    Public ReadOnly Property ApduSegmentTimeoutProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ApduSegmentTimeout
        End Get
    End Property
    Public ReadOnly Property ApduTimeoutProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_ApduTimeout
        End Get
    End Property
    Public ReadOnly Property NumberOfAPDURetriesProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_NumberOfAPDURetries
        End Get
    End Property
    ''' <summary>
    ''' ListOfSessionKeys and TimeSynchronizationRecipients are optional sequence-of collections, of
    ''' SessionKey and Recipient respectively.
    ''' </summary>
    Public ReadOnly Property ListOfSessionKeysProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of SessionKey))
        Get
            Return m_ListOfSessionKeys
        End Get
    End Property
    Public ReadOnly Property TimeSynchronizationRecipientsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of Recipient))
        Get
            Return m_TimeSynchronizationRecipients
        End Get
    End Property
    ''' <summary>
    ''' MaxMaster and MaxInfoFrames are optional UInt32 wrappers, tags 64 and 63.
    ''' </summary>
    Public ReadOnly Property MaxMasterProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MaxMaster
        End Get
    End Property
    Public ReadOnly Property MaxInfoFramesProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MaxInfoFrames
        End Get
    End Property
    ''' <summary>
    ''' DeviceAddressBinding is a sequence-of collection that is not marked optional, unlike the
    ''' slave address bindings further down, which share its AddressBinding element type.
    ''' </summary>
    Public ReadOnly Property DeviceAddressBindingProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))
        Get
            Return m_DeviceAddressBinding
        End Get
    End Property
    Public ReadOnly Property DatabaseRevisionProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_DatabaseRevision
        End Get
    End Property
    Public ReadOnly Property ConfigurationFilesProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of ObjectIdentifier))
        Get
            Return m_ConfigurationFiles
        End Get
    End Property
    ''' <summary>
    ''' LastRestoreTime holds a TimeStamp value. BackupFailureTimeout, next, is the only wrapper
    ''' with a 16-bit value type.
    ''' </summary>
    Public ReadOnly Property LastRestoreTimeProperty As GenericBacnetProperty(Of TimeStamp)
        Get
            Return m_LastRestoreTime
        End Get
    End Property
    Public ReadOnly Property BackupFailureTimeoutProperty As GenericBacnetProperty(Of UInt16)
        Get
            Return m_BackupFailureTimeout
        End Get
    End Property
    ''' <summary>
    ''' ActiveCovSubscriptions is a non-optional sequence-of collection of COVSubscription entries.
    ''' </summary>
    Public ReadOnly Property ActiveCovSubscriptionsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of COVSubscription))
        Get
            Return m_ActiveCovSubscriptions
        End Get
    End Property
    Public ReadOnly Property MaxSegmentsAcceptedProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_MaxSegmentsAccepted
        End Get
    End Property
    ''' <summary>
    ''' The slave-related group, tags 169 to 172, is made up of sequence-of collections that all
    ''' carry AsnOptional; SlaveProxyEnable and AutoSlaveDiscovery hold Boolean elements.
    ''' </summary>
    Public ReadOnly Property SlaveProxyEnableProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of Boolean))
        Get
            Return m_SlaveProxyEnable
        End Get
    End Property
    Public ReadOnly Property AutoSlaveDiscoveryProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of Boolean))
        Get
            Return m_AutoSlaveDiscovery
        End Get
    End Property
    Public ReadOnly Property SlaveAddressBindingProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))
        Get
            Return m_SlaveAddressBinding
        End Get
    End Property
    Public ReadOnly Property ManualSlaveAddressBindingProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))
        Get
            Return m_ManualSlaveAddressBinding
        End Get
    End Property
    ''' <summary>
    ''' ProfileName is the last field; it is both ReadOnce and AsnOptional.
    ''' </summary>
    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property

    ''' <summary>
    ''' The plain-named properties read and write straight through to the wrapper's Value and add no
    ''' check or conversion of their own. Because they dereference the field, both Get and Set throw
    ''' NullReferenceException if InitializeProperties has not yet run.
    ''' </summary>
    Public Property SystemStatus As DeviceStatus
        Get
            Return m_SystemStatus.Value
        End Get
        Set(value As DeviceStatus)
            m_SystemStatus.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The setter writes Value directly, without consulting the field's ReadOnlyProperty or
    ''' ReadOnce attributes.
    ''' </summary>
    Public Property VendorName As String
        Get
            Return m_VendorName.Value
        End Get
        Set(value As String)
            m_VendorName.Value = value
        End Set
    End Property
    Public Property VendorIdentifier As VendorIdentifier
        Get
            Return m_VendorIdentifier.Value
        End Get
        Set(value As VendorIdentifier)
            m_VendorIdentifier.Value = value
        End Set
    End Property
    Public Property ModelName As String
        Get
            Return m_ModelName.Value
        End Get
        Set(value As String)
            m_ModelName.Value = value
        End Set
    End Property
    Public Property FirmwareRevision As String
        Get
            Return m_FirmwareRevision.Value
        End Get
        Set(value As String)
            m_FirmwareRevision.Value = value
        End Set
    End Property
    Public Property ApplicationSoftwareVersion As String
        Get
            Return m_ApplicationSoftwareVersion.Value
        End Get
        Set(value As String)
            m_ApplicationSoftwareVersion.Value = value
        End Set
    End Property
    Public Property Location As String
        Get
            Return m_Location.Value
        End Get
        Set(value As String)
            m_Location.Value = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return m_Description.Value
        End Get
        Set(value As String)
            m_Description.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Both layers share one wrapper instance. For example, setting ProtocolVersion to 1 stores 1
    ''' in m_ProtocolVersion.Value, so ProtocolVersionProperty.Value reads 1 afterwards, and the
    ''' reverse holds too.
    ''' </summary>
    Public Property ProtocolVersion As UInt32
        Get
            Return m_ProtocolVersion.Value
        End Get
        Set(value As UInt32)
            m_ProtocolVersion.Value = value
        End Set
    End Property
    Public Property ProtocolRevision As UInt32
        Get
            Return m_ProtocolRevision.Value
        End Get
        Set(value As UInt32)
            m_ProtocolRevision.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The value here is a BitString(Of ServiceType). The setter replaces what the wrapper holds
    ''' with the given value, and the getter returns whatever is currently held.
    ''' </summary>
    Public Property ProtocolServicesSupported As BitString(Of ServiceType)
        Get
            Return m_ProtocolServicesSupported.Value
        End Get
        Set(value As BitString(Of ServiceType))
            m_ProtocolServicesSupported.Value = value
        End Set
    End Property
    Public Property ProtocolObjectTypesSupported As BitString(Of ObjectType)
        Get
            Return m_ProtocolObjectTypesSupported.Value
        End Get
        Set(value As BitString(Of ObjectType))
            m_ProtocolObjectTypesSupported.Value = value
        End Set
    End Property
    ''' <summary>
    ''' ObjectList has a getter only, so the collection cannot be replaced through this property. To
    ''' change it, a caller edits the returned collection or assigns ObjectListProperty.Value, which
    ''' the wrapper allows, as the setters above show.
    ''' </summary>
    Public ReadOnly Property ObjectList As ObjectPropertyCollection(Of ObjectIdentifier)
        Get
            Return m_ObjectList.Value
        End Get
    End Property
    ''' <summary>
    ''' The plain name follows the field, MaxAPDULengthSupported, although the identifier attached
    ''' to it is MaxApduLengthAccepted.
    ''' </summary>
    Public Property MaxAPDULengthSupported As UInt32
        Get
            Return m_MaxAPDULengthSupported.Value
        End Get
        Set(value As UInt32)
            m_MaxAPDULengthSupported.Value = value
        End Set
    End Property
    Public Property SegmentationSupported As SegmentationType
        Get
            Return m_SegmentationSupported.Value
        End Get
        Set(value As SegmentationType)
            m_SegmentationSupported.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Like ObjectList, the VT collections are exposed read-only here; replacing them means going
    ''' through VtClassesSupportedProperty or ActiveVtSessionsProperty.
    ''' </summary>
    Public ReadOnly Property VtClassesSupported As ObjectPropertyCollection(Of VTClass)
        Get
            Return m_VtClassesSupported.Value
        End Get
    End Property
    Public ReadOnly Property ActiveVtSessions As ObjectPropertyCollection(Of VTSession)
        Get
            Return m_ActiveVtSessions.Value
        End Get
    End Property
    ''' <summary>
    ''' LocalTime reads and writes a TimeInfo, and LocalDate below handles a DateInfo.
    ''' </summary>
    Public Property LocalTime As TimeInfo
        Get
            Return m_LocalTime.Value
        End Get
        Set(value As TimeInfo)
            m_LocalTime.Value = value
        End Set
    End Property
    Public Property LocalDate As DateInfo
        Get
            Return m_LocalDate.Value
        End Get
        Set(value As DateInfo)
            m_LocalDate.Value = value
        End Set
    End Property
    ''' <summary>
    ''' UtcOffset is the only signed integer value in the class, so negative offsets can be stored,
    ''' unlike the UInt32 settings, which reject values below zero at conversion.
    ''' </summary>
    Public Property UtcOffset As Integer
        Get
            Return m_UtcOffset.Value
        End Get
        Set(value As Integer)
            m_UtcOffset.Value = value
        End Set
    End Property
    Public Property DaylightSavingsStatus As Boolean
        Get
            Return m_DaylightSavingsStatus.Value
        End Get
        Set(value As Boolean)
            m_DaylightSavingsStatus.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The timeout setters take UInt32, so a negative Integer passed in from a caller is rejected
    ''' at conversion with an OverflowException; it is never wrapped around to a large positive
    ''' value.
    ''' </summary>
    Public Property ApduSegmentTimeout As UInt32
        Get
            Return m_ApduSegmentTimeout.Value
        End Get
        Set(value As UInt32)
            m_ApduSegmentTimeout.Value = value
        End Set
    End Property
    Public Property ApduTimeout As UInt32
        Get
            Return m_ApduTimeout.Value
        End Get
        Set(value As UInt32)
            m_ApduTimeout.Value = value
        End Set
    End Property
    Public Property NumberOfAPDURetries As UInt32
        Get
            Return m_NumberOfAPDURetries.Value
        End Get
        Set(value As UInt32)
            m_NumberOfAPDURetries.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The session-key and recipient collections have getters only, following the same rule as the
    ''' other sequence-of properties.
    ''' </summary>
    Public ReadOnly Property ListOfSessionKeys As ObjectPropertyCollection(Of SessionKey)
        Get
            Return m_ListOfSessionKeys.Value
        End Get
    End Property
    Public ReadOnly Property TimeSynchronizationRecipients As ObjectPropertyCollection(Of Recipient)
        Get
            Return m_TimeSynchronizationRecipients.Value
        End Get
    End Property
    ''' <summary>
    ''' MaxMaster and MaxInfoFrames pass UInt32 values straight to their wrappers; the range of
    ''' either value is not limited here.
    ''' </summary>
    Public Property MaxMaster As UInt32
        Get
            Return m_MaxMaster.Value
        End Get
        Set(value As UInt32)
            m_MaxMaster.Value = value
        End Set
    End Property
    Public Property MaxInfoFrames As UInt32
        Get
            Return m_MaxInfoFrames.Value
        End Get
        Set(value As UInt32)
            m_MaxInfoFrames.Value = value
        End Set
    End Property
    ''' <summary>
    ''' DeviceAddressBinding exposes its AddressBinding collection without a setter.
    ''' </summary>
    Public ReadOnly Property DeviceAddressBinding As ObjectPropertyCollection(Of AddressBinding)
        Get
            Return m_DeviceAddressBinding.Value
        End Get
    End Property
    Public Property DatabaseRevision As UInt32
        Get
            Return m_DatabaseRevision.Value
        End Get
        Set(value As UInt32)
            m_DatabaseRevision.Value = value
        End Set
    End Property
    Public ReadOnly Property ConfigurationFiles As ObjectPropertyCollection(Of ObjectIdentifier)
        Get
            Return m_ConfigurationFiles.Value
        End Get
    End Property
    Public Property LastRestoreTime As TimeStamp
        Get
            Return m_LastRestoreTime.Value
        End Get
        Set(value As TimeStamp)
            m_LastRestoreTime.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The value is UInt16, so it holds 0 to 65535. If a caller assigns a wider number, for example
    ''' the Integer 70000, Visual Basic's conversion throws OverflowException before this setter
    ''' runs; the value is never truncated.
    ''' </summary>
    Public Property BackupFailureTimeout As UInt16
        Get
            Return m_BackupFailureTimeout.Value
        End Get
        Set(value As UInt16)
            m_BackupFailureTimeout.Value = value
        End Set
    End Property
    ''' <summary>
    ''' ActiveCovSubscriptions, like every collection-valued property in the class, is read-only at
    ''' this level.
    ''' </summary>
    Public ReadOnly Property ActiveCovSubscriptions As ObjectPropertyCollection(Of COVSubscription)
        Get
            Return m_ActiveCovSubscriptions.Value
        End Get
    End Property
    Public Property MaxSegmentsAccepted As UInt32
        Get
            Return m_MaxSegmentsAccepted.Value
        End Get
        Set(value As UInt32)
            m_MaxSegmentsAccepted.Value = value
        End Set
    End Property
    ''' <summary>
    ''' SlaveProxyEnable and AutoSlaveDiscovery each return a collection of Boolean rather than a
    ''' single flag, matching their sequence-of fields.
    ''' </summary>
    Public ReadOnly Property SlaveProxyEnable As ObjectPropertyCollection(Of Boolean)
        Get
            Return m_SlaveProxyEnable.Value
        End Get
    End Property
    Public ReadOnly Property AutoSlaveDiscovery As ObjectPropertyCollection(Of Boolean)
        Get
            Return m_AutoSlaveDiscovery.Value
        End Get
    End Property
    ''' <summary>
    ''' SlaveAddressBinding and ManualSlaveAddressBinding share the AddressBinding element type but
    ''' are separate wrappers, so adding to one leaves the other unchanged.
    ''' </summary>
    Public ReadOnly Property SlaveAddressBinding As ObjectPropertyCollection(Of AddressBinding)
        Get
            Return m_SlaveAddressBinding.Value
        End Get
    End Property
    Public ReadOnly Property ManualSlaveAddressBinding As ObjectPropertyCollection(Of AddressBinding)
        Get
            Return m_ManualSlaveAddressBinding.Value
        End Get
    End Property
    ''' <summary>
    ''' ProfileName is settable even though its field is ReadOnce; this layer leaves that flag
    ''' alone.
    ''' </summary>
    Public Property ProfileName As String
        Get
            Return m_ProfileName.Value
        End Get
        Set(value As String)
            m_ProfileName.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the owning device and this object's identifier to the base constructor. This
    ''' constructor does not call InitializeProperties itself, so the fields are filled only when
    ''' that method is run from elsewhere.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub
    ''' <summary>
    ''' The deserialization constructor forwards the SerializationInfo and StreamingContext
    ''' unchanged and adds no field handling, so rebuilding this object's wrappers depends on what
    ''' the base constructor does with them.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
    ''' <summary>
    ''' Builds every wrapper field. A field left out here stays Nothing, which makes its ...Property
    ''' getter return Nothing and its plain getter and setter throw.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        ' The base class's wrappers are built first, so anything the base sets up exists before
        ' the device-specific wrappers are added. Removing this call would leave the inherited
        ' properties uninitialised.
        MyBase.InitializeProperties()
        ' Each wrapper receives Me as owner and the field's own name through NameOf. For example,
        ' NameOf(m_SystemStatus) yields "m_SystemStatus", so renaming the field changes the string
        ' with it and the name cannot drift from the field.
        m_SystemStatus = New GenericBacnetProperty(Of DeviceStatus)(Me, NameOf(m_SystemStatus))
        m_VendorName = New GenericBacnetProperty(Of String)(Me, NameOf(m_VendorName))
        m_VendorIdentifier = New GenericBacnetProperty(Of VendorIdentifier)(Me, NameOf(m_VendorIdentifier))
        m_ModelName = New GenericBacnetProperty(Of String)(Me, NameOf(m_ModelName))
        m_FirmwareRevision = New GenericBacnetProperty(Of String)(Me, NameOf(m_FirmwareRevision))
        m_ApplicationSoftwareVersion = New GenericBacnetProperty(Of String)(Me, NameOf(m_ApplicationSoftwareVersion))
        m_Location = New GenericBacnetProperty(Of String)(Me, NameOf(m_Location))
        m_Description = New GenericBacnetProperty(Of String)(Me, NameOf(m_Description))
        ' The generic argument must match the field's declared type exactly; here UInteger matches
        ' the UInteger field, otherwise the assignment would not compile.
        m_ProtocolVersion = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_ProtocolVersion))
        m_ProtocolRevision = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_ProtocolRevision))
        m_ProtocolServicesSupported = New GenericBacnetProperty(Of BitString(Of ServiceType))(Me, NameOf(m_ProtocolServicesSupported))
        m_ProtocolObjectTypesSupported = New GenericBacnetProperty(Of BitString(Of ObjectType))(Me, NameOf(m_ProtocolObjectTypesSupported))
        ' Only the wrapper is created here. This line puts no collection into Value, so what
        ' ObjectList returns right after initialisation is whatever the wrapper's own constructor
        ' leaves there.
        m_ObjectList = New GenericBacnetProperty(Of ObjectPropertyCollection(Of ObjectIdentifier))(Me, NameOf(m_ObjectList))
        ' The name passed is "m_MaxAPDULengthSupported", following the field and not its
        ' MaxApduLengthAccepted identifier.
        m_MaxAPDULengthSupported = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_MaxAPDULengthSupported))
        m_SegmentationSupported = New GenericBacnetProperty(Of SegmentationType)(Me, NameOf(m_SegmentationSupported))
        m_VtClassesSupported = New GenericBacnetProperty(Of ObjectPropertyCollection(Of VTClass))(Me, NameOf(m_VtClassesSupported))
        m_ActiveVtSessions = New GenericBacnetProperty(Of ObjectPropertyCollection(Of VTSession))(Me, NameOf(m_ActiveVtSessions))
        m_LocalTime = New GenericBacnetProperty(Of TimeInfo)(Me, NameOf(m_LocalTime))
        m_LocalDate = New GenericBacnetProperty(Of DateInfo)(Me, NameOf(m_LocalDate))
        ' UtcOffset gets an Integer wrapper, the one signed numeric type among these fields.
        m_UtcOffset = New GenericBacnetProperty(Of Integer)(Me, NameOf(m_UtcOffset))
        m_DaylightSavingsStatus = New GenericBacnetProperty(Of Boolean)(Me, NameOf(m_DaylightSavingsStatus))
        m_ApduSegmentTimeout = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_ApduSegmentTimeout))
        m_ApduTimeout = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_ApduTimeout))
        m_NumberOfAPDURetries = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_NumberOfAPDURetries))
        m_ListOfSessionKeys = New GenericBacnetProperty(Of ObjectPropertyCollection(Of SessionKey))(Me, NameOf(m_ListOfSessionKeys))
        m_TimeSynchronizationRecipients = New GenericBacnetProperty(Of ObjectPropertyCollection(Of Recipient))(Me, NameOf(m_TimeSynchronizationRecipients))
        m_MaxMaster = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_MaxMaster))
        m_MaxInfoFrames = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_MaxInfoFrames))
        m_DeviceAddressBinding = New GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))(Me, NameOf(m_DeviceAddressBinding))
        m_DatabaseRevision = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_DatabaseRevision))
        m_ConfigurationFiles = New GenericBacnetProperty(Of ObjectPropertyCollection(Of ObjectIdentifier))(Me, NameOf(m_ConfigurationFiles))
        m_LastRestoreTime = New GenericBacnetProperty(Of TimeStamp)(Me, NameOf(m_LastRestoreTime))
        ' UInt16 here matches the BackupFailureTimeout field; it is the only 16-bit wrapper
        ' created.
        m_BackupFailureTimeout = New GenericBacnetProperty(Of UInt16)(Me, NameOf(m_BackupFailureTimeout))
        m_ActiveCovSubscriptions = New GenericBacnetProperty(Of ObjectPropertyCollection(Of COVSubscription))(Me, NameOf(m_ActiveCovSubscriptions))
        m_MaxSegmentsAccepted = New GenericBacnetProperty(Of UInteger)(Me, NameOf(m_MaxSegmentsAccepted))
        ' The Boolean-collection wrappers for SlaveProxyEnable and AutoSlaveDiscovery are created
        ' like the others. Their element type is the only thing that sets them apart.
        m_SlaveProxyEnable = New GenericBacnetProperty(Of ObjectPropertyCollection(Of Boolean))(Me, NameOf(m_SlaveProxyEnable))
        m_AutoSlaveDiscovery = New GenericBacnetProperty(Of ObjectPropertyCollection(Of Boolean))(Me, NameOf(m_AutoSlaveDiscovery))
        m_SlaveAddressBinding = New GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))(Me, NameOf(m_SlaveAddressBinding))
        m_ManualSlaveAddressBinding = New GenericBacnetProperty(Of ObjectPropertyCollection(Of AddressBinding))(Me, NameOf(m_ManualSlaveAddressBinding))
        ' Running this method again puts a fresh wrapper in every field. Any wrapper a caller
        ' obtained earlier through a ...Property getter is then no longer the one this object
        ' holds. Adding a new device property means adding an attributed field, a line here and
        ' both accessors.
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, NameOf(m_ProfileName))
    End Sub
End Class
