Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports System.Reflection

Namespace Configuration.IP2

    ''' <summary>
    ''' Network Value runtime helper class
    ''' </summary>
    Public Class IP2BacnetNetworkValueRuntimeHelper

        ''' <summary>
        ''' Gets the network value resource
        ''' </summary>
        ''' <value>IP2BacnetNetworkValueResource</value>
        Public ReadOnly Property Resource As IP2BacnetNetworkValueResource

        ''' <summary>
        ''' Creates a new IP2BacnetNetworkValueRuntimeHelper instance
        ''' </summary>
        ''' <param name="resourceIndex">IP2BacnetNetworkValueResource index the helper will manipulate</param>
        ''' <param name="project">Current project instance</param>
        Public Sub New(ByVal resourceIndex As Integer, ByVal project As Project)
            Me.Resource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(IP2BacnetNetworkValueResource), resourceIndex), IP2BacnetNetworkValueResource)
        End Sub

        ''' <summary>
        ''' Creates a new IP2BacnetNetworkValueRuntimeHelper instance
        ''' </summary>
        ''' <param name="resource">IP2BacnetNetworkValueResource</param>
        Public Sub New(ByVal resource As IP2BacnetNetworkValueResource)
            Me.Resource = resource
        End Sub

        ''' <summary>
        ''' Reads remote object data from device
        ''' </summary>
        ''' <returns>IP2RemoteObjectRuntimeInfo instance</returns>
        ''' <exception cref="System.InvalidOperationException">Thrown if ReadBacnetRemoteObject request is missing on BacnetNetworkValue component</exception>
        ''' <remarks>This perform a REST GET request to the device to retreive the BACnet network value data</remarks>
        Public Function ReadRemoteObjectFromDevice() As IP2RemoteObjectRuntimeInfo

            ' The request definition comes from the platform by component and request name. A
            ' missing definition throws before anything is sent.
            Dim getNetworkValueRequest As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromName(DirectCast(Me.Resource.Project.DevicePlatform, IP2Platform),
                                                                                                                         "BacnetNetworkValue", "ReadBacnetRemoteObject")

            If getNetworkValueRequest Is Nothing Then
                Throw New InvalidOperationException("Missing ReadBacnetRemoteObject request definition for BacnetNetworkValue component")
            End If

            Dim restRequest As Object = Network.Data.Rest.Requests.GenericRequestFactory.CreateRequest(getNetworkValueRequest.GetCreationInfo(Me.Resource))
            ' The device must implement INetworkObject and supply an IRestCommunicationService.
            Dim networkValueInfoData As IRestResponse = DirectCast(Me.Resource.Project.DevicePlatform.Device, INetworkObject).GetService(Of IRestCommunicationService)().SendRequest(restRequest)

            ' JObject.Parse throws if the response content is empty or is not a JSON object.
            Return New IP2RemoteObjectRuntimeInfo(Me.Resource, JObject.Parse(networkValueInfoData.Content))

        End Function
    End Class

    ''' <summary>
    ''' Runtime infomation about network value remote object
    ''' </summary>
    Public Class IP2RemoteObjectRuntimeInfo

        ''' <summary>
        ''' Gets the BACnet network value resource
        ''' </summary>
        ''' <value>IP2BacnetNetworkValueResource</value>
        Public ReadOnly Property Resource As IP2BacnetNetworkValueResource

        ''' <summary>
        ''' Gets the network value data token
        ''' </summary>
        ''' <value>JObject</value>
        Public ReadOnly Property Data As JObject

        ''' <summary>
        ''' Gets the remote propertues runtime info
        ''' </summary>
        ''' <value>IP2RemotePropertyRuntimeInfoCollection</value>
        Public ReadOnly Property Properties As New IP2RemotePropertyRuntimeInfoCollection()

        ''' <summary>
        ''' Creates a new instance of IP2RemoteObjectRuntimeInfo
        ''' </summary>
        ''' <param name="resource">IP2BacnetNetworkValueResource</param>
        ''' <param name="data">JObject containing data</param>
        Public Sub New(ByVal resource As IP2BacnetNetworkValueResource, ByVal data As JObject)

            Me.Resource = resource
            Me.Data = data

            Me.Initialize()
        End Sub

        ''' <summary>
        ''' Initialize the instance
        ''' </summary>
        Private Sub Initialize()

            ' Properties is created with the instance, so it is never Nothing. Clearing it first
            ' keeps Initialize from adding duplicates.
            Me.Properties.Clear()

            ' Parse properties
            Dim managedProperties As JObject = DirectCast(Me.Data.SelectToken("managed-properties"), JObject)

            ' Without a "managed-properties" object, Properties stays empty. A token that is
            ' present but not an object makes the cast throw.
            If managedProperties IsNot Nothing Then

                For Each prop As JProperty In managedProperties.Properties()

                    ' Each entry must be a JSON object. Properties are added in the order they
                    ' appear in the JSON.
                    Me.Properties.Add(New IP2RemotePropertyRuntimeInfo(Me, DirectCast(prop.Value, JObject)))
                Next

            End If

        End Sub

    End Class

    ''' <summary>
    ''' Runtime information about BACnet property
    ''' </summary>
    Public Class IP2RemotePropertyRuntimeInfo

        ''' <summary>
        ''' Gets the BACnet network value resource
        ''' </summary>
        ''' <value>IP2BacnetNetworkValueResource</value>
        Public ReadOnly Property Resource As IP2BacnetNetworkValueResource
            Get
                Return Me.Parent?.Resource
            End Get
        End Property

        ''' <summary>
        ''' Gets the parent remote object
        ''' </summary>
        ''' <value>IP2RemoteObjectRuntimeInfo</value>
        Public ReadOnly Property Parent As IP2RemoteObjectRuntimeInfo

        ''' <summary>
        ''' Gets the current property data token
        ''' </summary>
        ''' <value>JObject</value>
        Public ReadOnly Property Data As JObject

        ''' <summary>
        ''' Gets the BACnet property identifier
        ''' </summary>
        ''' <value>PropertyIdentifier</value>
        Public ReadOnly Property Id As PropertyIdentifier

        ''' <summary>
        ''' Gets the property name
        ''' </summary>
        ''' <value>String</value>
        Public ReadOnly Property Name As String

        ''' <summary>
        ''' Gets the raw network status
        ''' </summary>
        ''' <value>Object</value>
        Private ReadOnly Property RawNetworkStatus As Object

        ''' <summary>
        ''' Gets the network status or Nothing if property network status mechanism is not supported
        ''' </summary>
        ''' <value>BacnetIPNetworkValueStatus?</value>
        Public ReadOnly Property NetworkStatus As BacnetIPNetworkValueStatus?

        ''' <summary>
        ''' Gets the property value type
        ''' </summary>
        ''' <value>AsnPrimitiveType</value>
        Public ReadOnly Property ValueType As AsnPrimitiveType

        ''' <summary>
        ''' Gets the property raw value
        ''' </summary>
        ''' <value>Object</value>
        Private ReadOnly Property Value As Object

        ''' <summary>
        ''' Creates a new instance of IP2RemotePropertyRuntimeInfo
        ''' </summary>
        ''' <param name="parent">Parent object</param>
        ''' <param name="data">JObject containing data</param>
        Public Sub New(ByVal parent As IP2RemoteObjectRuntimeInfo, ByVal data As JObject)

            Me.Parent = parent
            Me.Data = data

            ' The integer "key" is cast without checking that the value is defined, so an unknown
            ' identifier keeps its number.
            Me.Id = CType(JsonTools.Read(Of Integer)(Me.Data, "key"), PropertyIdentifier)
            Me.Name = JsonTools.Read(Of String)(Me.Data, "name")
            Me.ValueType = Me.ReadValueType()

            ' Extract raw value text
            Me.Value = JsonTools.Read(Of Object)(Me.Parent.Data, $"$['{Me.Name}']", Nothing)

            ' Read as String, so RawNetworkStatus is always a String or Nothing.
            Me.RawNetworkStatus = JsonTools.Read(Of String)(Me.Data, "network-status", Nothing)
            ' With throwOnError False, a status that is not an enum member leaves NetworkStatus
            ' Nothing. GetFormattedNetworkStatus then shows the raw text.
            Me.NetworkStatus = Me.ConvertRawNetworkStatusToNativeEnum(False)

        End Sub

        ''' <summary>
        ''' Reads the value type
        ''' </summary>
        ''' <returns>AsnPrimitiveType or -1 if unknown</returns>
        Public Function ReadValueType() As AsnPrimitiveType

            Dim propertyId As PropertyIdentifier = CType(JsonTools.Read(Of Integer)(Me.Data, "key"), PropertyIdentifier)

            ' Gets value type infromation
            Dim field As FieldInfo = GetType(PropertyIdentifier).GetField(propertyId.ToString())

            If field IsNot Nothing Then

                Dim dataTypeInfo As AsnMapToPrimitiveAttribute = DirectCast(field.GetCustomAttributes(GetType(AsnMapToPrimitiveAttribute), False).FirstOrDefault(), AsnMapToPrimitiveAttribute)

                If dataTypeInfo IsNot Nothing Then

                    ' An attribute that maps to Unknown counts as no mapping.
                    If dataTypeInfo.PrimitiveType <> AsnPrimitiveType.Unknown Then
                        Return dataTypeInfo.PrimitiveType
                    End If
                End If

            End If

            ' We were using string value type because property does not exists on older firmware device.
            ' So in these case, guess the type based on dat.value
            Dim typeName As String = JsonTools.Read(Of String)(Me.Data, "type", String.Empty)
            Dim parsedType As AsnPrimitiveType = AsnPrimitiveType.Unknown

            ' Enum.TryParse is case-sensitive here and also accepts numeric text. Empty or missing
            ' "type" text yields Unknown.
            If [Enum].TryParse(Of AsnPrimitiveType)(typeName, parsedType) Then
                Return parsedType
            End If

            ' No AsnPrimitiveType mapping found
            Return AsnPrimitiveType.Unknown
        End Function

        ''' <summary>
        ''' Gets the property value as single
        ''' </summary>
        ''' <param name="throwOnError">Set to True to throw an exception on error; False otherwiser. Default is False</param>
        ''' <returns>Single</returns>
        Private Function ConvertValueToSingle(ByVal throwOnError As Boolean) As Single
            ' NaN marks "no number". GetFormattedValue tests for it to fall back to the raw text.
            ' When throwOnError is False, a failed conversion leaves NaN.
            Dim singleValue As Single = Single.NaN

            Try
                Select Case True

                    Case Me.Value Is Nothing
                        singleValue = Single.NaN
                    Case TypeOf Me.Value Is Boolean
                        singleValue = If(Not Me.Value, 0, 1)
                    Case TypeOf Me.Value Is String
                        Dim enumType As Type = Nothing

                        Select Case True

                            ' For ids in the enum map, the string is parsed as a member name and
                            ' its numeric value is returned. For example, a member valued 3 gives
                            ' 3.0. An unknown name throws and, unless throwOnError is set, leaves
                            ' NaN.
                            Case IP2BacnetNetworkValueResource.PropertyIdentifierEnumTypeMap.TryGetValue(Me.Id, enumType)
                                singleValue = CSng([Enum].Parse(enumType, Me.Value))

                            Case {"Inactive", "Active"}.Contains(CStr(Me.Value)) AndAlso Me.ValueType = AsnPrimitiveType.Boolean

                                ' In older firmware, channel status property was reported as a bool (firmware 5.1.4)
                                singleValue = If(Not Object.Equals(Me.Value, "Inactive"), 1, 0)

                            Case Else
                                ' Numeric strings are converted with the current culture, so the
                                ' decimal separator must match it. Text that cannot be converted
                                ' throws.
                                singleValue = Convert.ToSingle(Me.Value)
                        End Select

                    Case Else
                        singleValue = Convert.ToSingle(Me.Value)
                End Select

            Catch ex As Exception When Not throwOnError

            End Try

            Return singleValue
        End Function

        ''' <summary>
        ''' Converts raw network status value to native BacnetIPNetworkValueStatus enum
        ''' </summary>
        ''' <param name="throwOnError">Set to True to throw an exception on error; False otherwiser. Default is False</param>
        ''' <returns>BacnetIPNetworkValueStatus</returns>
        Private Function ConvertRawNetworkStatusToNativeEnum(ByVal throwOnError As Boolean) As BacnetIPNetworkValueStatus?
            Dim status As BacnetIPNetworkValueStatus? = Nothing

            Try
                Select Case True

                    Case Me.RawNetworkStatus Is Nothing
                        status = Nothing

                    Case TypeOf Me.RawNetworkStatus Is String
                        status = DirectCast([Enum].Parse(GetType(BacnetIPNetworkValueStatus), Me.RawNetworkStatus), BacnetIPNetworkValueStatus?)

                    Case Else
                        status = CType(Convert.ToInt32(Me.RawNetworkStatus), BacnetIPNetworkValueStatus)
                End Select

            Catch ex As Exception When Not throwOnError

            End Try

            Return status
        End Function

        ''' <summary>
        ''' Gets property value as single
        ''' </summary>
        ''' <returns>Property value as single</returns>
        Public Function GetValueAsSingle() As Single
            Return Me.GetValueAsSingle(False)
        End Function

        ''' <summary>
        ''' Gets property value as single
        ''' </summary>
        ''' <returns>Property value as single</returns>
        Public Function GetValueAsSingle(ByVal throwOnError As Boolean) As Single
            Return Me.ConvertValueToSingle(throwOnError)
        End Function

        ''' <summary>
        ''' Gets property formatted value
        ''' </summary>
        ''' <param name="format">Property format</param>
        ''' <returns>Property valiue as string</returns>
        Public Function GetFormattedValue(format As Shapes.Blocks.PortFormat) As String

            Dim singleValue As Single = Me.GetValueAsSingle()

            ' A NaN result shows a string value as it is, except the literal "NaN". A missing
            ' value, or a non-string that failed to convert, shows "null".
            If Single.IsNaN(singleValue) Then

                If TypeOf Me.Value Is String AndAlso Not Object.Equals(Me.Value, "NaN") Then
                    Return Me.Value
                Else
                    Return "null"
                End If

            Else

                Select Case True

                    ' A resource format takes priority, so enum and boolean strings are then shown
                    ' through that format as numbers.
                    Case Me.Resource.ResourceFormat IsNot Nothing
                        Return Me.Resource.ResourceFormat.GetFormattedText(singleValue, Me.Resource.Project, 4)

                    ' A string that is not numeric but converted anyway came from the enum map or
                    ' Active/Inactive. For example, "Active" with a Boolean type gives "Active
                    ' (1)".
                    Case TypeOf Me.Value Is String AndAlso Not Single.TryParse(Me.Value, Nothing)

                        If Me.ValueType = AsnPrimitiveType.Boolean OrElse IP2BacnetNetworkValueResource.PropertyIdentifierEnumTypeMap.ContainsKey(Me.Id) Then
                            Return $"{Me.Value} ({CInt(singleValue)})"
                        End If

                    Case TypeOf Me.Value Is Boolean
                        ' True gives "True (1)" and False gives "False (0)", matching the 1/0 from
                        ' the conversion.
                        Return If(CBool(Me.Value), "True (1)", "False (0)")

                End Select

                ' Reached by numeric values and by any case above that did not return.
                Return Shapes.Blocks.PortFormat.GetFormattedSingle(singleValue, 4)

            End If

        End Function

        ''' <summary>
        ''' Gets property formatted network status
        ''' </summary>
        ''' <returns>Property formatted network status</returns>
        Public Function GetFormattedNetworkStatus() As String

            ' NetworkStatus has no value either when the status is absent ("null") or when its
            ' text did not parse (returned unchanged).
            If Not Me.NetworkStatus.HasValue Then

                If TypeOf Me.RawNetworkStatus Is String Then
                    Return Me.RawNetworkStatus
                Else
                    Return "null"
                End If
            Else
                Return Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueStatus), Me.NetworkStatus.Value)
            End If

        End Function

    End Class


    ''' <summary>
    ''' Property runtime information collection
    ''' </summary>
    Public Class IP2RemotePropertyRuntimeInfoCollection
        Inherits List(Of IP2RemotePropertyRuntimeInfo)

        ''' <summary>
        ''' Gets property by name
        ''' </summary>
        ''' <value>IP2RemotePropertyRuntimeInfo</value>
        Default Public Overloads Property Item(ByVal name As String) As IP2RemotePropertyRuntimeInfo
            Get
                Dim prop As IP2RemotePropertyRuntimeInfo = Nothing

                If Not Me.TryGetProperty(name, prop) Then
                    Throw New ArgumentException(String.Format("Invalid property name ('{0}')", name), "name")
                End If

                Return prop
            End Get
            Set(value As IP2RemotePropertyRuntimeInfo)
                Dim prop As IP2RemotePropertyRuntimeInfo = Nothing

                If Not Me.TryGetProperty(name, prop) Then
                    Throw New ArgumentException(String.Format("Invalid property name ('{0}')", name), "name")
                End If

                ' The replacement keeps the item's position. Its Name and Id are not checked
                ' against the key used.
                Dim index As Integer = Me.IndexOf(prop)
                Me.RemoveAt(index)
                Me.Insert(index, value)
            End Set
        End Property

        ''' <summary>
        ''' Gets property by id
        ''' </summary>
        ''' <value>IP2RemotePropertyRuntimeInfo</value>
        Default Public Overloads Property Item(ByVal id As PropertyIdentifier) As IP2RemotePropertyRuntimeInfo
            Get
                Dim prop As IP2RemotePropertyRuntimeInfo = Nothing

                If Not Me.TryGetProperty(id, prop) Then
                    Throw New ArgumentException(String.Format("Invalid property identifier ({0})", id), "id")
                End If

                Return prop
            End Get
            Set(value As IP2RemotePropertyRuntimeInfo)
                Dim prop As IP2RemotePropertyRuntimeInfo = Nothing

                If Not Me.TryGetProperty(id, prop) Then
                    Throw New ArgumentException(String.Format("Invalid property identifier ({0})", id), "id")
                End If

                Dim index As Integer = Me.IndexOf(prop)
                Me.RemoveAt(index)
                Me.Insert(index, value)
            End Set
        End Property

        ''' <summary>
        ''' Try to retreive a property by its name
        ''' </summary>
        ''' <param name="name">Property name</param>
        ''' <param name="prop">IP2RemotePropertyRuntimeInfo instance holdeing property or Nothing if property was not found</param>
        ''' <returns>True if property was found; False otherwise</returns>
        Public Function TryGetProperty(ByVal name As String, ByRef prop As IP2RemotePropertyRuntimeInfo) As Boolean
            ' The name match ignores case. If two properties share a name, only the first can be
            ' reached by name.
            prop = Me.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))

            If prop Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Try to retreive a property by its identifier
        ''' </summary>
        ''' <param name="id">Property identifier</param>
        ''' <param name="prop">IP2RemotePropertyRuntimeInfo instance holdeing property or Nothing if property was not found</param>
        ''' <returns>True if property was found; False otherwise</returns>
        Public Function TryGetProperty(ByVal id As PropertyIdentifier, ByRef prop As IP2RemotePropertyRuntimeInfo) As Boolean
            ' With duplicate ids, the first match wins.
            prop = Me.FirstOrDefault(Function(p) p.Id = id)

            If prop Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

    End Class
End Namespace
