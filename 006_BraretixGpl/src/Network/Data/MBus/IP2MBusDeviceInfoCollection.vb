' Reads an IP-2 module's M-Bus device cache over REST and turns the returned JSON into device-info
' objects. ReadFromDevice sends a GET request, parses the body into a JContainer and passes it to
' ObjectJsonHelper, with the class's ObjectJsonReader attribute naming
' IP2MBusDeviceInfoCollectionJsonReader. That reader walks the root's child properties, reads each
' into a new IP2MBusDeviceInfo and replaces any entry with the same manufacturer id and secondary
' address. The device-info and point-info readers parse one JSON field per method and gather every
' validation message in a per-reader StringBuilder. They then throw a single ArgumentException
' after all fields are tried, so one failure report lists every bad field.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Network.Data.IP
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports System.Net
Namespace Network.Data.MBus
''' <summary>
''' Holds the read result of the IP-2 module MBus device cache.
''' </summary>
''' <remarks>
''' The API for getting the cache does not return the cache itself but
''' a status code with a Json document containing information.
''' </remarks>
<PlatformInheritedSurrogate>
<ObjectJsonReader(GetType(IP2MBusDeviceInfoCollectionJsonReader))>
Public Class IP2MBusDeviceInfoCollection
    Inherits MBusDeviceInfoCollection

#Region "Constants"

    ''' <summary>
    ''' Relative REST path whose GET response body is the JSON cache document parsed below.
    ''' </summary>
    Private Const DiscoverAllDevicesRestPath As String = "services/mbus/module/devices"

#End Region

#Region "Fields"

#End Region

#Region "Properties"

#End Region

#Region "Constructors"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Requires a device that is also an INetworkObject offering an IRestCommunicationService,
    ''' because both the request and every error message cast to it. Each failure inside the Try is
    ''' rethrown as a plain Exception carrying the device name.
    ''' </summary>
    Public Overrides Sub ReadFromDevice(device As IDevice)
        Dim jsonContainer As JContainer = Nothing
        Try
            ' Only the raw Content text of the response is used below; the typed result of the
            ' request is ignored.
            Dim cacheResponse As IRestResponse(Of List(Of String)) = DirectCast(device, INetworkObject).GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(DiscoverAllDevicesRestPath, 2)
            ' An empty body returns before ObjectJsonHelper runs, so the collection keeps whatever
            ' it already held.
            If String.IsNullOrEmpty(cacheResponse.Content) Then Return
            ' A body whose root is a bare JSON value rather than an object or array fails this
            ' cast, and malformed JSON fails the parse; both land in the general catch below.
            jsonContainer = DirectCast(JToken.Parse(cacheResponse.Content), JContainer)

        Catch ex As RestRequestException
            ' A 404 is reported as M-Bus being unsupported; the inner exception is only logged,
            ' and the new exception carries the message alone.
            If ex.Response.StatusCode = HttpStatusCode.NotFound Then
                Dim errorMessage As String = String.Format("M-Bus not supported by '{0}'.", DirectCast(device, INetworkObject).Name)
                Logger.Debug(errorMessage, ex.InnerException)
                Throw New Exception(errorMessage)

            ElseIf ex.Response.StatusCode = HttpStatusCode.InternalServerError Then
                Dim errorMessage As String = String.Format("Internal server error reading M-Bus devices from '{0}' cache.", DirectCast(device, INetworkObject).Name)
                Logger.Debug(errorMessage, ex.InnerException)
                Throw New Exception(errorMessage, ex.InnerException)

            Else
                Dim errorMessage As String = String.Format("Unknown error reading M-Bus devices from '{0}' cache.", DirectCast(device, INetworkObject).Name)
                Logger.Debug(errorMessage, ex)
                Throw New Exception(errorMessage, ex)
            End If

        Catch ex As Exception
            ' Exceptions thrown from the RestRequestException branches above are not caught again
            ' here, because a Catch block does not handle exceptions raised by a sibling Catch of
            ' the same Try.
            Dim errorMessage As String = String.Format("Unknown error reading M-Bus devices from '{0}' cache.", DirectCast(device, INetworkObject).Name)
            Logger.Debug(errorMessage, ex)
            Throw New Exception(errorMessage, ex)
        End Try

        ' Runs outside the Try, so anything the JSON readers throw reaches the caller unwrapped
        ' and without the device name.
        ObjectJsonHelper.ReadFromJToken(Me, jsonContainer)
    End Sub

#End Region

End Class

''' <summary>
''' Json reader for the <see cref="IP2MBusDeviceInfoCollection"/> class.
''' </summary>
Public Class IP2MBusDeviceInfoCollectionJsonReader
    Inherits GenericJsonReader(Of IP2MBusDeviceInfoCollection)

#Region "Methods"

    ''' <summary>
    ''' The root token must be a JContainer or the cast throws. EndReadFromJToken runs in the
    ''' Finally, so a subclass hook sees the end even when reading fails.
    ''' </summary>
    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
        Dim rootNode As JContainer = DirectCast(node, JContainer)

        BeginReadFromJToken(rootNode)
        Try
            ReadCollectionFromJObject(rootNode)

        Finally
            EndReadFromJToken(rootNode)
        End Try
    End Sub

    ''' <summary>
    ''' Empty hook; subclasses may override it to prepare state before the collection is read.
    ''' </summary>
    Protected Overridable Sub BeginReadFromJToken(rootNode As JToken)
    End Sub

    ''' <summary>
    ''' Empty hook; subclasses may override it to finish up after reading, whether or not reading
    ''' succeeded.
    ''' </summary>
    Protected Overridable Sub EndReadFromJToken(rootNode As JToken)
    End Sub

    ''' <summary>
    ''' Each device is expected as a property of the root object whose value is that device's JSON
    ''' object.
    ''' </summary>
    Private Sub ReadCollectionFromJObject(node As JContainer)
        If node Is Nothing Then
            ObjectToRead.Logger.Debug(String.Format("Failed to read {0} from JContainer ({1} is nothing)", ObjectToRead.GetType().Name, NameOf(node)))
            Return
        End If

        ' On a JObject, Children(Of JContainer) yields the JProperty entries. For a JArray root
        ' the children are objects, the JProperty cast below gives Nothing, and the catch drops
        ' that item.
        For Each jsonDevice As JContainer In node.Children(Of JContainer)()
            ' A fresh instance per entry means a failed read never leaves partly filled data in
            ' the collection.
            Dim deviceInfo As New IP2MBusDeviceInfo()
            Try
                ObjectJsonHelper.ReadFromJToken(deviceInfo, DirectCast(TryCast(jsonDevice, JProperty).Value, JContainer))

                ' Manufacturer id plus secondary address identify a device, so a later entry with
                ' the same pair replaces the earlier one. For example, two properties both giving
                ' secondary address 12345678 with the same manufacturer leave only the second in
                ' the collection.
                Dim existingDeviceInfo As IP2MBusDeviceInfo = DirectCast(ObjectToRead.FindDeviceInfo(deviceInfo.ManufacturerId, deviceInfo.SecondaryAddress), IP2MBusDeviceInfo)
                If existingDeviceInfo IsNot Nothing Then
                    ' The removal happens only after the new entry read without error, so a bad
                    ' duplicate leaves the earlier good entry in place.
                    ObjectToRead.Remove(existingDeviceInfo)
                End If

                ' Every exception in this block, including a validation ArgumentException raised
                ' while reading the entry, skips only this entry and leaves the loop running.
                ObjectToRead.Add(deviceInfo)

            Catch ex As Exception
                ' In case of error, do not add to the list
            End Try
        Next
    End Sub

#End Region

End Class

''' <summary>
''' Json reader for the <see cref="IP2MBusDeviceInfo"/> class.
''' </summary>
Public Class IP2MBusDeviceInfoJsonReader
    Inherits GenericJsonReader(Of IP2MBusDeviceInfo)

#Region "Constants"

#End Region

#Region "Fields"

    ''' <summary>
    ''' Holds the validation messages of one read. It is cleared at the start of each read, so a
    ''' reused reader does not carry old messages into the next object.
    ''' </summary>
    Private m_ErrorMessages As New Text.StringBuilder()

#End Region

#Region "Properties"

#End Region

#Region "Constructors"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Same shape as the collection reader: casts the root, calls the hooks around the property
    ''' read, and always calls the end hook.
    ''' </summary>
    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
        Dim rootNode As JContainer = DirectCast(node, JContainer)

        BeginReadFromJToken(rootNode)
        Try
            ReadPropertiesFromJObject(rootNode)

        Finally
            EndReadFromJToken(rootNode)
        End Try
    End Sub

    ''' <summary>
    ''' Empty hook; subclasses may override it to run before the properties are read.
    ''' </summary>
    Protected Overridable Sub BeginReadFromJToken(rootNode As JToken)
    End Sub

    ''' <summary>
    ''' Empty hook; subclasses may override it to run after the properties are read, even when
    ''' reading threw.
    ''' </summary>
    Protected Overridable Sub EndReadFromJToken(rootNode As JToken)
    End Sub

    ''' <summary>
    ''' Every field reader runs even after an earlier one fails. Fields that parsed stay set on
    ''' ObjectToRead when the exception below is thrown.
    ''' </summary>
    Protected Overridable Sub ReadPropertiesFromJObject(node As JContainer)
        If node Is Nothing Then
            ObjectToRead.Logger.Debug(String.Format("Failed to read {0} from JContainer ({1} is nothing)", ObjectToRead.GetType().Name, NameOf(node)))
            Return
        End If

        m_ErrorMessages.Clear()

        ' Common properties
        ReadKeyFromJObject(node)
        ' A missing or empty field skips its reader's parse and leaves that property unchanged.
        ReadPrimaryAddressFromJObject(node)
        ReadSecondaryAddressFromJObject(node)
        ReadCommunicationSpeedFromJObject(node)
        ReadManufacturerIdFromJObject(node)
        ReadVersionFromJObject(node)
        ReadMediumFromJObject(node)
        ReadDiscoveryStatusFromJObject(node)

        ' All messages go into one exception, one per line, so a caller sees every invalid field
        ' at once.
        If m_ErrorMessages.Length > 0 Then
            Throw New ArgumentException(m_ErrorMessages.ToString())
        End If
    End Sub

    ''' <summary>
    ''' An absent or empty key leaves the existing Key untouched and never counts as an error.
    ''' </summary>
    Private Sub ReadKeyFromJObject(node As JContainer)
        Const KNodeName As String = "key"
        Dim value As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            ObjectToRead.Key = value
        End If

    End Sub

    Private Sub ReadPrimaryAddressFromJObject(node As JContainer)
        Const KNodeName As String = "primary-address"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            ' A property passed ByRef is copied back after the call, so a failed parse still sets
            ' PrimaryAddress to 0. A value such as "300" fails the byte parse and is reported as a
            ' format error, never as a range error.
            If Not Byte.TryParse(value, ObjectToRead.PrimaryAddress) Then
                errorMessage = $"PrimaryAddress value '{value}' is not in valid format!"

            ElseIf ObjectToRead.PrimaryAddress > MBusDeviceResource.MaxPrimaryAddress Then
                errorMessage = $"PrimaryAddress value '{value}' is not within range!"
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadSecondaryAddressFromJObject(node As JContainer)
        Const KNodeName As String = "secondary-address"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            ' A failed parse sets SecondaryAddress to 0 through the ByRef copy-back.
            If Not Integer.TryParse(value, ObjectToRead.SecondaryAddress) Then
                errorMessage = $"SecondaryAddress value '{value}' is not in valid format!"

            ElseIf ObjectToRead.SecondaryAddress < 0 OrElse
                   ObjectToRead.SecondaryAddress > 99999999 Then
                errorMessage = $"SecondaryAddress value '{value}' is not within range!"
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadCommunicationSpeedFromJObject(node As JContainer)
        Const KNodeName As String = "baudrate"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            ' The string must parse as an integer and match a defined MBusSerialSpeed value. A
            ' number with no enum member parses but is then reported as invalid.
            If Not Integer.TryParse(value, ObjectToRead.CommunicationSpeed) Then
                errorMessage = $"CommunicationSpeed value '{value}' is not in valid format!"

            ElseIf Not [Enum].IsDefined(GetType(MBusSerialSpeed), ObjectToRead.CommunicationSpeed) Then
                errorMessage = $"CommunicationSpeed value '{value}' is not a valid value!"
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadManufacturerIdFromJObject(node As JContainer)
        Const KNodeName As String = "manufacturer-id"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            Try
                ' The conversion helper throws on text it cannot convert, so its message is copied
                ' into the collected error.
                ObjectToRead.ManufacturerId = MBusManufacturerIdHelper.ConvertManufacturerIdFromString(value)

            Catch ex As Exception
                ' Just catch the exception because the ConvertManufacturerIdFromString method throws it.
                errorMessage = $"ManufacturerId value '{value}' is not in valid value! Details: {ex.Message}"
            End Try
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadVersionFromJObject(node As JContainer)
        Const KNodeName As String = "version"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            ' Any whole number from 0 to 255 is accepted, with no further range check. Values
            ' outside it fail the parse and set Version to 0.
            If Not Byte.TryParse(value, ObjectToRead.Version) Then
                errorMessage = $"Version value '{value}' is not in valid format!"
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadMediumFromJObject(node As JContainer)
        Const KNodeName As String = "medium"
        Dim value As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso Not String.IsNullOrEmpty(value) Then
            ' The medium text is passed on unvalidated; turning it into a medium value is left to
            ' SetMediumAsString.
            ObjectToRead.SetMediumAsString(value)
        End If
    End Sub

    Private Sub ReadDiscoveryStatusFromJObject(node As JContainer)
        Const KNodeName As String = "discovery-status"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        ' Unlike the fields above there is no empty-string check, so an empty "discovery-status"
        ' fails the enum parse and is reported. Matching is case-insensitive, and Enum.TryParse
        ' also accepts a numeric string.
        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            If Not [Enum].TryParse(Of IP2RemoteDiscoveryStatus)(value, True, ObjectToRead.DiscoveryStatus) Then
                errorMessage = $"DiscoveryStatus value '{value}' is not in valid format!"
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

#End Region
End Class

''' <summary>
''' Json reader for the <see cref="IP2MBusPointInfo"/> class.
''' </summary>
Public Class IP2MBusPointInfoJsonReader
    Inherits GenericJsonReader(Of IP2MBusPointInfo)

#Region "Constants"

#End Region

#Region "Fields"

    ''' <summary>
    ''' Same per-read message buffer as the device reader, cleared at the start of each point read.
    ''' </summary>
    Private m_ErrorMessages As New Text.StringBuilder()

#End Region

#Region "Properties"

#End Region

#Region "Constructors"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Casts the root to JContainer and wraps the property read in the overridable begin and end
    ''' hooks, the end hook running in a Finally.
    ''' </summary>
    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
        Dim rootNode As JContainer = DirectCast(node, JContainer)

        BeginReadFromJToken(rootNode)
        Try
            ReadPropertiesFromJObject(rootNode)

        Finally
            EndReadFromJToken(rootNode)
        End Try
    End Sub

    ''' <summary>
    ''' Empty hook; subclasses may override it to run before the point's properties are read.
    ''' </summary>
    Protected Overridable Sub BeginReadFromJToken(rootNode As JToken)
    End Sub

    ''' <summary>
    ''' Empty hook; subclasses may override it to run after the properties are read, even on
    ''' failure.
    ''' </summary>
    Protected Overridable Sub EndReadFromJToken(rootNode As JToken)
    End Sub

    ''' <summary>
    ''' Every reader runs before the combined ArgumentException is thrown. VIF and VIFE both read
    ''' the same "vib" field, splitting it into its first byte and the remaining bytes.
    ''' </summary>
    Protected Overridable Sub ReadPropertiesFromJObject(node As JContainer)
        If node Is Nothing Then
            ObjectToRead.Logger.Debug(String.Format("Failed to read {0} from JContainer ({1} is nothing)", ObjectToRead.GetType().Name, NameOf(node)))
            Return
        End If

        m_ErrorMessages.Clear()

        ReadIndexFromJObject(node)
        ReadFunctionFieldFromJObject(node)
        ReadTariffFromJObject(node)
        ReadStorageNumberFromJObject(node)
        ReadDeviceSubunitFromJObject(node)
        ReadUnitFromJObject(node)
        ReadVifFromJObject(node)
        ReadVifeFromJObject(node)
        ReadVifeUnitFromJObject(node)
        ReadMultiplierFromJObject(node)
        ReadDiscoveryStatusFromJObject(node)

        If m_ErrorMessages.Length > 0 Then
            Throw New ArgumentException(m_ErrorMessages.ToString())
        End If
    End Sub

    Private Sub ReadIndexFromJObject(node As JContainer)
        Const KNodeName As String = "index"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        ' There is no empty-string check here, so an "index" present but empty is reported as
        ' invalid and leaves Index at 0 through the ByRef copy-back.
        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            If Not Integer.TryParse(value, ObjectToRead.Index) Then
                errorMessage = $"Index value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadFunctionFieldFromJObject(node As JContainer)
        Const KNodeName As String = "function-field"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' The match is exact and case-sensitive against four names; any other text, including
            ' an empty one, is an error and leaves FunctionField unchanged.
            Select Case value
                Case "InstantaneousValue"
                    ObjectToRead.FunctionField = MBusPointFunctionField.InstantValue

                Case "MaximumValue"
                    ObjectToRead.FunctionField = MBusPointFunctionField.Maximum

                Case "MinimumValue"
                    ObjectToRead.FunctionField = MBusPointFunctionField.Minimum

                Case "ErrorValue"
                    ObjectToRead.FunctionField = MBusPointFunctionField.Error

                Case Else
                    errorMessage = $"Function value '{value}' is not a valid M-Bus function."
            End Select
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadTariffFromJObject(node As JContainer)
        Const KNodeName As String = "tariff"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' A non-integer tariff is reported, and the ByRef copy-back resets Tariff to 0.
            If Not Integer.TryParse(value, ObjectToRead.Tariff) Then
                errorMessage = $"Tariff value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadStorageNumberFromJObject(node As JContainer)
        Const KNodeName As String = "storage-number"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' Parsed as Long, so storage numbers beyond the Integer range are accepted.
            If Not Long.TryParse(value, ObjectToRead.StorageNumber) Then
                errorMessage = $"StorageNumber value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadDeviceSubunitFromJObject(node As JContainer)
        Const KNodeName As String = "device-sub-unit"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' A non-integer sub-unit is reported, and DeviceSubunit is reset to 0.
            If Not Integer.TryParse(value, ObjectToRead.DeviceSubunit) Then
                errorMessage = $"Device Subunit value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadUnitFromJObject(node As JContainer)
        Const KNodeName As String = "physical-unit"
        Dim value As String = String.Empty

        ' The physical unit is stored as given with no validation, so an empty string is kept too.
        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ObjectToRead.UnitAsString = value
        End If
    End Sub

    Private Sub ReadVifFromJObject(node As JContainer)
        Const KNodeName As String = "vib"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' Only the first two characters are the VIF, read as hex. "8C13" gives "8C", which is
            ' 140, and a single "8" parses as 8.
            If value.Length > 2 Then
                value = value.Substring(0, 2)
            End If

            If Not Byte.TryParse(value, Globalization.NumberStyles.HexNumber, Nothing, ObjectToRead.VIF) Then
                errorMessage = $"VIF value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadVifeFromJObject(node As JContainer)
        Const KNodeName As String = "vib"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        ' A "vib" of two characters or fewer carries no VIFE and leaves the property unchanged.
        If JsonTools.ReadIfAvailable(node, KNodeName, value) AndAlso value.Length > 2 Then
            value = value.Substring(2).Replace(" ", String.Empty)
            ' Spaces are removed and an odd-length rest is left-padded with "0" so it splits into
            ' whole bytes. "8C 13 2" leaves " 13 2", then "132", then "0132".
            value = If(value.Length Mod 2 = 1, "0" & value, value).ToUpper()

            ' The text must be one or more hex pairs. A "vib" such as "8C " leaves an empty string
            ' after trimming, which fails this check and is reported.
            If Text.RegularExpressions.Regex.IsMatch(value, "^([a-fA-F0-9][a-fA-F0-9])+$") Then
                ObjectToRead.VIFE = value
            Else
                errorMessage = $"VIFE value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadVifeUnitFromJObject(node As JContainer)
        Const KNodeName As String = "units"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' The unit name is matched case-insensitively against EngineeringUnits; a failed parse
            ' still writes the default through the ByRef copy-back.
            If Not [Enum].TryParse(Of Units.EngineeringUnits)(value, True, ObjectToRead.VifeUnit) Then
                errorMessage = $"VIFE Unit value '{value}' is not a valid format."
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadMultiplierFromJObject(node As JContainer)
        Const KNodeName As String = "multiplier"
        Dim value As Single = 0
        Dim errorMessage As String = String.Empty

        Try
            ' Read as a Single through JsonTools. A value it cannot read that way is caught below
            ' as a JSonReadException, and Multiplier keeps its earlier value.
            If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
                ObjectToRead.Multiplier = value
            End If
        Catch ex As JSonReadException
            errorMessage = "Multiplier value is not a valid format."
        End Try

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

    Private Sub ReadDiscoveryStatusFromJObject(node As JContainer)
        Const KNodeName As String = "discovery-status"
        Dim value As String = String.Empty
        Dim errorMessage As String = String.Empty

        If JsonTools.ReadIfAvailable(node, KNodeName, value) Then
            ' Same rule as for devices: the status text is matched case-insensitively, and an
            ' empty value counts as an error.
            If Not [Enum].TryParse(Of IP2RemoteDiscoveryStatus)(value, True, ObjectToRead.DiscoveryStatus) Then
                errorMessage = $"DiscoveryStatus value '{value}' is not in valid format!"
            End If
        End If

        If Not String.IsNullOrEmpty(errorMessage) Then
            ObjectToRead.Logger.Debug(errorMessage)
            m_ErrorMessages.AppendLine(errorMessage)
        End If
    End Sub

#End Region
End Class

End Namespace
