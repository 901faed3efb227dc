' Models a file object on a BACnet device as a serializable ASN.1 sequence, with each property
' held in a GenericBacnetProperty wrapper. InitializeProperties builds the wrappers after the base
' class has set up its own. The typed public properties just read and write each wrapper's Value.
' Attributes on the private fields link each one to a BACnet property identifier and an ASN.1 tag,
' and mark the optional and read-once fields. File contents are not kept here: ReadFile and
' WriteFile pass the request to the device's IBacnetService, naming the file only by this object's
' instance number.
Imports System.Runtime.Serialization

Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Services

<AsnSequence()> _
<Serializable()> _
Public Class DeviceFile
    Inherits StandardBacnetObject

    ''' <summary>
    ''' Passes the owning device and object identifier to the base constructor unchanged.
    ''' </summary>
    Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Deserialization constructor used with the Serializable attribute; nothing is read from info
    ''' here, so all restoring is left to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The base call comes first so inherited properties exist before these are added. Each wrapper
    ''' gets this object as owner and a name string equal to the field it is stored in, so keep the
    ''' two in step if a field is renamed.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Description is optional and can change over time
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")

        ' FileType is a standard for each instance of DeviceFile
        m_FileType = New GenericBacnetProperty(Of String)(Me, "m_FileType")

        ' FileSize can change - the value is refreshed when the property is read   
        m_FileSize = New GenericBacnetProperty(Of UInteger)(Me, "m_FileSize")

        ' ModificationDate can change - the value is refreshed when the property is read  
        m_ModificationDate = New GenericBacnetProperty(Of Date)(Me, "m_ModificationDate")

        ' Archive can change - the value is refreshed when the property is read
        ' The value of Archive is considered to change over time, whereas the standard says 
        ' it is unknown if it can change.
        m_Archive = New GenericBacnetProperty(Of Boolean)(Me, "m_Archive")

        ' ReadOnly has no comment of its own, but its field, like ProfileName's, carries the
        ' ReadOnce attribute.
        m_ReadOnly = New GenericBacnetProperty(Of Boolean)(Me, "m_ReadOnly")

        ' FileAccessMethod is a standard for each instance of DeviceFile
        m_FileAccessMethod = New GenericBacnetProperty(Of FileAccessMethod)(Me, "m_FileAccessMethod")

        ' RecordCount is valid only when FileAccessMethod is RECORD_ACCESS 
        m_RecordCount = New GenericBacnetProperty(Of UInteger)(Me, "m_RecordCount")

        ' ProfileName is initialized once from the device 
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub

    ''' <summary>
    ''' Passes the start position, count and access-mode flag unchanged to the device's
    ''' IBacnetService along with this object's instance number, and returns whatever byte array the
    ''' service gives back. No range or sign checks are made here, so a negative start or count
    ''' reaches the service as is.
    ''' </summary>
    Public Function ReadFile(ByVal startPosition As Integer, ByVal count As Integer, ByVal streamAccess As Boolean) _
        As Byte()
        ' The service is looked up on each call rather than cached, so whatever service the device
        ' holds at that moment is used.
        Dim service As IBacnetService = Device.GetService(Of IBacnetService)()
        Return service.ReadDeviceFile(ObjectIdentifier.InstanceId, startPosition, count, streamAccess)
    End Function

    ''' <summary>
    ''' Mirror of ReadFile: the position, flag and data go straight to the service, with no length
    ''' check and no update of FileSize or ModificationDate here.
    ''' </summary>
    Public Sub WriteFile(ByVal startPosition As Integer, ByVal streamAccess As Boolean, _
                         ByVal data As Byte())
        Dim service As IBacnetService = Device.GetService(Of IBacnetService)()
        service.WriteDeviceFile(ObjectIdentifier.InstanceId, startPosition, streamAccess, data)
    End Sub

    ''' <summary>
    ''' Description is the only field here given ReadOnlyPropertyAttribute(False). It is also
    ''' optional in the ASN.1 sequence, under tag 28.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.Description)> _
    <ReadOnlyPropertyAttribute(False)> _
    <AsnOptional()> _
    <AsnTagNumber(28)> _
    Private m_Description As GenericBacnetProperty(Of String)

    <PropertyIdentifierAttribute(PropertyIdentifier.FileType)> _
    <AsnTagNumber(43)> _
    Private m_FileType As GenericBacnetProperty(Of String)

    <PropertyIdentifierAttribute(PropertyIdentifier.FileSize)> _
    <AsnTagNumber(42)> _
    Private m_FileSize As GenericBacnetProperty(Of UInteger)

    <PropertyIdentifierAttribute(PropertyIdentifier.ModificationDate)> _
    <AsnTagNumber(71)> _
    Private m_ModificationDate As GenericBacnetProperty(Of Date)

    <PropertyIdentifierAttribute(PropertyIdentifier.Archive)> _
    <AsnTagNumber(13)> _
    Private m_Archive As GenericBacnetProperty(Of Boolean)

    ''' <summary>
    ''' ReadOnly and ProfileName are the only fields marked ReadOnce; the wrapper and the base class
    ''' decide what that mark does.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.ReadOnly)> _
    <AsnTagNumber(99)> _
    <ReadOnce()> _
    Private m_ReadOnly As GenericBacnetProperty(Of Boolean)

    <PropertyIdentifierAttribute(PropertyIdentifier.FileAccessMethod)> _
    <AsnTagNumber(41)> _
    Private m_FileAccessMethod As GenericBacnetProperty(Of FileAccessMethod)

    ''' <summary>
    ''' Optional in the sequence, matching the rule that RecordCount only applies to record access.
    ''' </summary>
    <PropertyIdentifierAttribute(PropertyIdentifier.RecordCount)> _
    <AsnOptional()> _
    <AsnTagNumber(141)> _
    Private m_RecordCount As GenericBacnetProperty(Of UInteger)

    <PropertyIdentifierAttribute(PropertyIdentifier.ProfileName)> _
    <AsnOptional()> _
    <AsnTagNumber(168)> _
    <ReadOnce()> _
    Private m_ProfileName As GenericBacnetProperty(Of String)


    ''' <summary>
    ''' These accessors return the wrapper objects themselves, not their values, so callers can
    ''' reach the wrapper as well as Value.
    ''' </summary>
    Public ReadOnly Property DescriptionProperty() As GenericBacnetProperty(Of String)
        Get
            Return Me.m_Description
        End Get
    End Property

    Public ReadOnly Property FileTypeProperty() As GenericBacnetProperty(Of String)
        Get
            Return Me.m_FileType
        End Get
    End Property

    Public ReadOnly Property FileSizeProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return Me.m_FileSize
        End Get
    End Property

    Public ReadOnly Property ModificationDateProperty() As GenericBacnetProperty(Of Date)
        Get
            Return Me.m_ModificationDate
        End Get
    End Property

    Public ReadOnly Property ArchiveProperty() As GenericBacnetProperty(Of Boolean)
        Get
            Return Me.m_Archive
        End Get
    End Property

    Public ReadOnly Property ReadOnlyProperty() As GenericBacnetProperty(Of Boolean)
        Get
            Return Me.m_ReadOnly
        End Get
    End Property

    Public ReadOnly Property FileAccessMethodProperty() As GenericBacnetProperty(Of FileAccessMethod)
        Get
            Return Me.m_FileAccessMethod
        End Get
    End Property

    Public ReadOnly Property RecordCountProperty() As GenericBacnetProperty(Of UInteger)
        Get
            Return Me.m_RecordCount
        End Get
    End Property

    Public ReadOnly Property ProfileNameProperty() As GenericBacnetProperty(Of String)
        Get
            Return Me.m_ProfileName
        End Get
    End Property

    ''' <summary>
    ''' Each typed accessor forwards to the wrapper's Value. It relies on InitializeProperties
    ''' having run, because the backing fields stay Nothing until then.
    ''' </summary>
    Public Property Description() As String
        Get
            Return Me.m_Description.Value
        End Get

        Set(ByVal value As String)
            Me.m_Description.Value = value
        End Set
    End Property

    Public Property FileType() As String
        Get
            Return Me.m_FileType.Value
        End Get

        Set(ByVal value As String)
            Me.m_FileType.Value = value
        End Set
    End Property

    Public Property FileSize() As UInteger
        Get
            Return Me.m_FileSize.Value
        End Get

        Set(ByVal value As UInteger)
            Me.m_FileSize.Value = value
        End Set
    End Property

    Public Property ModificationDate() As Date
        Get
            Return Me.m_ModificationDate.Value
        End Get

        Set(ByVal value As Date)
            Me.m_ModificationDate.Value = value
        End Set
    End Property

    Public Property Archive() As Boolean
        Get
            Return Me.m_Archive.Value
        End Get

        Set(ByVal value As Boolean)
            Me.m_Archive.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The name is bracketed because ReadOnly is a Visual Basic keyword.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return Me.m_ReadOnly.Value
        End Get

        Set(ByVal value As Boolean)
            Me.m_ReadOnly.Value = value
        End Set
    End Property

    ''' <summary>
    ''' This property has the same name as its enum type, which Visual Basic allows inside the
    ''' class.
    ''' </summary>
    Public Property FileAccessMethod() As FileAccessMethod
        Get
            Return Me.m_FileAccessMethod.Value
        End Get

        Set(ByVal value As FileAccessMethod)
            Me.m_FileAccessMethod.Value = value
        End Set
    End Property

    Public Property RecordCount() As UInteger
        Get
            Return Me.m_RecordCount.Value
        End Get

        Set(ByVal value As UInteger)
            Me.m_RecordCount.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The setter assigns Value directly, even though the field is marked ReadOnce, so any
    ''' read-once behaviour lives in the wrapper rather than here.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Return Me.m_ProfileName.Value
        End Get

        Set(ByVal value As String)
            Me.m_ProfileName.Value = value
        End Set
    End Property

End Class
