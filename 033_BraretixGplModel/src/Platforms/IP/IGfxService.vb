' Describes device resources, resource values and trend log records exchanged with an IP device's
' graphics engine. ResourceInfo carries one resource as the device lists it and resolves its model
' type lazily through GetObjectType. That answer is cached until ResourceType is assigned again,
' while ExtraResourceInfo supplies the type up front. ResourceValueSpecification names a value by
' zero-based resource and module index plus a memory element, and ResourceValue pairs it with the
' raw text read back. TrendLogRecord is filled by Json.NET, and its deserialization callback
' converts the raw timestamp and status flag fields that Json.NET leaves in extension data.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Network.Data.Bacnet
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Platforms.IP
    ''' <summary>
    ''' Resource description whose model type is known when it is created, so GetObjectType returns
    ''' it without consulting a device template.
    ''' </summary>
    Public Class ExtraResourceInfo
        Inherits ResourceInfo

        Public Sub New(resourceType As Type, destinationCrc As UInteger)
            ' ResourceType must be assigned before ResourceObjectType, because the ResourceType
            ' setter clears the cached type.
            Me.ResourceType = resourceType.Name
            ResourceObjectType = resourceType
            Crc = destinationCrc
        End Sub
    End Class

    Public Class ResourceInfo
        Private m_ResourceType As String
        Private m_ResourceNumber As Integer
        Private m_BacnetObjectName As String
        Private m_BacnetObjectType As String
        Private m_Crc As UInteger
        ''' <summary>
        ''' Cached result of GetObjectType; Nothing means either not yet resolved or resolved with
        ''' no match.
        ''' </summary>
        Private m_ResourceObjectType As Type

        Protected Property ResourceObjectType As Type
            Get
                Return m_ResourceObjectType
            End Get
            Set(value As Type)
                m_ResourceObjectType = value
            End Set
        End Property

        Public Property ResourceType As String
            Get
                Return m_ResourceType
            End Get
            Set(value As String)
                m_ResourceType = value
                ' Changing the type name invalidates the cached type, so the next GetObjectType
                ' call resolves it again.
                m_ResourceObjectType = Nothing
            End Set
        End Property

        Public Property ResourceNumber As Integer
            Get
                Return m_ResourceNumber
            End Get
            Set(value As Int32)
                m_ResourceNumber = value
            End Set
        End Property

        ''' <summary>
        ''' RestSharp deserialization reads this value from a field named ObjectName.
        ''' </summary>
        <Global.RestSharp.Deserializers.DeserializeAs(Name:="ObjectName")>
        Public Property BacnetObjectName As String
            Get
                Return m_BacnetObjectName
            End Get
            Set(value As String)
                m_BacnetObjectName = value
            End Set
        End Property

        Public Property BacnetObjectType As String
            Get
                Return m_BacnetObjectType
            End Get
            Set(value As String)
                m_BacnetObjectType = value
            End Set
        End Property

        Public Property Crc As UInteger
            Get
                Return m_Crc
            End Get
            Set(value As UInteger)
                m_Crc = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Resolves the model type for this resource and caches it. A cached type wins. Otherwise a
        ''' type name of AnalogValue, in any case, with a number above 10000 maps to the PID analog
        ''' value resource. Any other name is matched against the DeviceResourceName of the platform
        ''' template's device file components.
        ''' </summary>
        Public Function GetObjectType(platform As IPPlatform) As Type
            If Me.m_ResourceObjectType IsNot Nothing Then
                Return m_ResourceObjectType
            End If

            ' For example, AnalogValue 10001 becomes a PID analog value, while AnalogValue 10000
            ' falls through to the template lookup.
            If String.Equals(ResourceType, "AnalogValue", StringComparison.InvariantCultureIgnoreCase) AndAlso ResourceNumber > 10000 Then
                m_ResourceObjectType = GetType(BacnetIPPidAnalogValueResource)
                Return m_ResourceObjectType
            End If

            ' The first component whose name matches, ignoring case, decides the type; later
            ' matches are ignored.
            For Each component As Common.DeviceTemplates.DeviceFileComponent In platform.DeviceTemplate.Components.OfType(Of Common.DeviceTemplates.DeviceFileComponent)()
                If String.Equals(component.DeviceResourceName, ResourceType, StringComparison.InvariantCultureIgnoreCase) Then
                    m_ResourceObjectType = component.GetAssociatedResourceType(platform)

                    Exit For
                End If
            Next

            ' With no matching component this is Nothing, and since nothing was cached the next
            ' call searches the template again.
            Return m_ResourceObjectType
        End Function
    End Class

    Public Class ResourceValue
        Public Sub New(valueSpecification As ResourceValueSpecification, value As String)
            m_Specification = valueSpecification
            m_Value = value
        End Sub

        Private m_Specification As ResourceValueSpecification
        Private m_Value As String

        Public ReadOnly Property Specification As ResourceValueSpecification
            Get
                Return Me.m_Specification
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return Me.m_Value
            End Get
        End Property

        ''' <summary>
        ''' Formats the raw text only when it parses as a Single under the invariant culture with
        ''' any number style. Otherwise the text is returned unchanged, so On passes through as is.
        ''' A value such as 12.5 goes through the port format, or through the shared Single
        ''' formatter when no format is given.
        ''' </summary>
        Public Function GetFormattedValue(format As PortFormat, project As Project) As String
            Dim numericValue As Single
            If Not Single.TryParse(Me.Value, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, numericValue) Then
                Return Me.Value
            Else
                If format IsNot Nothing Then
                    Return format.GetFormattedText(numericValue, project, 4)
                Else
                    Return PortFormat.GetFormattedSingle(numericValue, 4)
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' Identifies one readable value by zero-based resource index, module index and memory element.
    ''' RestGfxService.ReadMultipleResourceValues adds one to both indices when sending and
    ''' subtracts one from those it receives.
    ''' </summary>
    Public Class ResourceValueSpecification
        Public Sub New(resourceIndex As Integer, valueType As IPMemoryElement)
            m_ResourceIndex = resourceIndex
            ' Without a module index, module 0 is used, which is sent to the device as module 1.
            m_ModuleIndex = 0
            m_ValueType = valueType
        End Sub

        Public Sub New(resourceIndex As Integer, moduleIndex As Integer, valueType As IPMemoryElement)
            m_ResourceIndex = resourceIndex
            m_ModuleIndex = moduleIndex
            m_ValueType = valueType
        End Sub

        Private m_ResourceIndex As Integer
        Private m_ModuleIndex As Integer
        Private m_ValueType As Compilation.IP.IPMemoryElement

        Public ReadOnly Property ResourceIndex As Integer
            Get
                Return Me.m_ResourceIndex
            End Get
        End Property

        Public ReadOnly Property ModuleIndex As Integer
            Get
                Return Me.m_ModuleIndex
            End Get
        End Property

        Public ReadOnly Property ValueType As IPMemoryElement
            Get
                Return Me.m_ValueType
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only members marked JsonProperty take part in serialization, so unmarked fields are not
    ''' filled directly from JSON.
    ''' </summary>
    <JsonObject(MemberSerialization.OptIn)>
    Public Class TrendLogRecord
        Implements ITrendLogRecord

        Private m_SequenceNumber As Integer

        <JsonProperty()>
        Public Property SequenceNumber As Integer
            Get
                Return Me.m_SequenceNumber
            End Get
            Set(value As Integer)
                Me.m_SequenceNumber = value
            End Set
        End Property

        Private m_RecordType As Network.Data.Bacnet.TrendLogRecordType

        ''' <summary>
        ''' The JSON field for this property is named type.
        ''' </summary>
        <JsonProperty(PropertyName:="type")>
        Public Property RecordType As TrendLogRecordType
            Get
                Return Me.m_RecordType
            End Get
            Set(value As TrendLogRecordType)
                Me.m_RecordType = value
            End Set
        End Property

        Private m_StatusFlags As New List(Of Network.Data.Bacnet.StatusFlags)

        ''' <summary>
        ''' The name ignoreStatusFlags keeps the incoming statusFlags field from binding here, so
        ''' that field lands in extension data for OnDeserialized to parse.
        ''' </summary>
        <JsonProperty("ignoreStatusFlags")>
        Public ReadOnly Property StatusFlags As List(Of Network.Data.Bacnet.StatusFlags)
            Get
                Return m_StatusFlags
            End Get
        End Property

        Private m_TimeStamp As Date

        ''' <summary>
        ''' Likewise, the raw timeStamp field is routed to extension data and converted in
        ''' OnDeserialized rather than bound to this property.
        ''' </summary>
        <JsonProperty("ignoreTimeStamp")>
        Public Property TimeStamp As Date Implements ITrendLogRecord.TimeStamp
            Get
                Return Me.m_TimeStamp
            End Get
            Set(value As Date)
                Me.m_TimeStamp = value
            End Set
        End Property

        Private m_Value As Single

        <JsonProperty()>
        Public Property Value As Single Implements ITrendLogRecord.Value
            Get
                Return Me.m_Value
            End Get
            Set(value As Single)
                Me.m_Value = value
            End Set
        End Property

        ''' <summary>
        ''' Collects every JSON field not mapped to a property, including timeStamp and statusFlags;
        ''' it is only kept until OnDeserialized finishes.
        ''' </summary>
        <JsonExtensionData()>
        Private m_ExtraJsonData As IDictionary(Of String, JToken)

        ''' <summary>
        ''' Runs after Json.NET has filled the record. The extension data must contain timeStamp,
        ''' otherwise the lookup throws; statusFlags is optional.
        ''' </summary>
        <Runtime.Serialization.OnDeserialized()>
        Private Sub OnDeserialized(ByVal context As Runtime.Serialization.StreamingContext)
            Dim timeStampMs As Long = m_ExtraJsonData.Item("timeStamp").ToObject(Of Long)()
            ' The timestamp is milliseconds since the Unix epoch in UTC and is stored as local
            ' time; for instance 90000 becomes 90 seconds past the epoch, then shifted to the
            ' machine's time zone.
            Dim recordTime = New Date(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
            recordTime = recordTime.AddMilliseconds(timeStampMs)
            recordTime = recordTime.ToLocalTime()
            m_TimeStamp = recordTime


            ' statusFlags is a comma-separated list of booleans. An entry equal to true at
            ' position i, ignoring case and surrounding spaces, adds the flag whose numeric value
            ' is i.
            If m_ExtraJsonData.ContainsKey("statusFlags") AndAlso Not String.IsNullOrEmpty(m_ExtraJsonData.Item("statusFlags").ToString()) Then
                Dim flags As String = m_ExtraJsonData.Item("statusFlags").ToString()
                ' Empty entries are removed before positions are counted. So false,true,false,true
                ' yields flags 1 and 3, while true,,true yields 0 and 1.
                Dim splittedFlags As String() = flags.Split({","c}, StringSplitOptions.RemoveEmptyEntries)

                For i As Integer = 0 To splittedFlags.Length - 1
                    If splittedFlags(i).ToLower().Trim() = "true" Then
                        Me.m_StatusFlags.Add(CType(i, Network.Data.Bacnet.StatusFlags))
                    End If
                Next
            End If

            ' Drops the raw tokens once converted, so the record no longer holds them.
            m_ExtraJsonData = Nothing
        End Sub
    End Class
End Namespace
