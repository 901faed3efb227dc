' Models one BACnet controller reached through a BCP object server: most operations build a
' request object, have the server's CommunicationManager create a transaction for it, execute it
' and cast the response. Field-bus requests are addressed by the device's network number and MAC
' address, while database requests are addressed by its handle. The device status is cached in
' m_State and recomputed by RefreshState under m_StateLock, and the status-change and
' model-type-change events are marshalled through the server's Synchronizer when it requires
' invoking. The device object is found lazily among Objects and then serves system status, vendor
' data, software version and date/time reads.
#Region "Imports"

Imports System.ComponentModel
Imports System.Threading
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.BcpProtocol
Imports Braretix.Network.Data.Bacnet.BcpProtocol.Database
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.Properties
Imports Braretix.Network.Data.Services

#End Region

''' <summary>
''' Represents a device ie Bacnet controller.
''' </summary>
''' <remarks></remarks>
Partial Public Class BacnetDevice
	Inherits Device
	Implements Services.IBacnetService
	Implements Services.IDatabaseBacnetService
	Implements IBacnetDatabaseFileContainer
	Implements ICustomPropertyProvider

	Implements IDeviceInformationService

	'Changed to Private so that I can use the final state when comparing old/new states for state transition event.
	Private Const StateNotReadYet As Integer = -2
	''' <summary>
	''' Neither constant is a DeviceStatus member; both are cast into m_State as markers.
	''' RefreshState stores StateError when the state transaction fails, and the State getter
	''' reports it to callers as NonOperational.
	''' </summary>
	Private Const StateError As Integer = -3

#Region "Member fields"

	Private m_Name As String
	Private m_ModelType As String = String.Empty
	''' <summary>
	''' The same handle also serves as the Directory of the database-file container, and it keys the
	''' BCP database requests and the access key.
	''' </summary>
	Private m_Handle As String       'Used to read from the database.
	Private m_NetworkNumber As Integer
	Private m_MacAddress() As Byte
	Private m_DeviceInstance As Integer
	''' <summary>
	''' The -1 marks the vendor identifier as not yet known. The private transfer methods fill it
	''' from the device object on first use, and RefreshVendorInformation overwrites it with the
	''' value read from the network.
	''' </summary>
	Private m_VendorIdentifier As VendorIdentifier = -1

	''' <summary>
	''' Cache for the DeviceObject getter; it stays Nothing until a device object is found in
	''' Objects.
	''' </summary>
	Private m_DeviceObject As DeviceObject

	''' <summary>
	''' Guarded by m_StateLock during RefreshState; the State getter triggers a first refresh while
	''' this is still Undefined.
	''' </summary>
	Private m_State As DeviceStatus = DeviceStatus.Undefined
	Private m_StateLock As New Object

	Private m_IsBcpDevice As Boolean

	''' <summary>
	''' Exposed through IDatabaseBacnetService; nothing in this class reads it apart from the
	''' property.
	''' </summary>
	Private m_ReadPropertyFromDatabaseFallbackEnabled As Boolean = True
	''' <summary>
	''' Set once InitializeNetworkProperties has run, so the network properties are read only on the
	''' first call.
	''' </summary>
	Private m_NetworkPropertiesInitialized As Boolean

	''' <summary>
	''' Holds the objects present inside the device.
	''' </summary>
	''' <remarks></remarks>
	Private m_Objects As GenericNetworkObjectCollection(Of StandardBacnetObject)

	''' <summary>
	''' Holds the database files of this device (read from the BCP database).
	''' </summary>
	Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)


	''' <summary>
	''' Set only by SetRefreshed; nothing in this class clears it.
	''' </summary>
	Private m_IsRefreshed As Boolean

#End Region

#Region "Properties"

	''' <summary>
	''' The name of the device as *seen in the BCP database, NOT on the network.
	''' </summary>
	Public Overrides Property Name As String
		Get
			Return Me.m_Name
		End Get
		Set(value As String)
			m_Name = value
		End Set
	End Property

	Private ReadOnly Property DeviceName As String Implements IDeviceInformationService.DeviceName
		Get
			Return Me.Name
		End Get
	End Property

	Private ReadOnly Property ModelName As String Implements IDeviceInformationService.ModelName
		Get
			' Reads the cached device object, so this is Nothing-sensitive if Objects holds no
			' device object.
			Return Me.DeviceObject.ModelName
		End Get
	End Property

	Public ReadOnly Property ModelId As String Implements IDeviceInformationService.ModelId
		Get
			Return m_ModelType
		End Get
	End Property

	Private ReadOnly Property HostId As String Implements IDeviceInformationService.HostId
		Get
			' This device exposes no host id; the interface always receives an empty string.
			Return String.Empty
		End Get
	End Property

	Public ReadOnly Property HasModelType As Boolean
		Get
			' False both for Nothing and for an empty model type.
			Return Not String.IsNullOrEmpty(m_ModelType)
		End Get
	End Property

	Private ReadOnly Property SoftwareVersion As Version Implements IDeviceInformationService.SoftwareVersion
		Get
			' Calling State may itself run RefreshState the first time, so the version can cost a
			' state transaction and a property refresh.
			If Me.State = DeviceStatus.Operational Then

				'Change to refresh the application software version manually because certain object server (BVT) doesn't support the subscription 
				'to the value change.
				Me.DeviceObject.ApplicationSoftwareVersionProperty.RefreshValue()

				' Takes everything after the first "A:" in ApplicationSoftwareVersion. For "B:1.0
				' A:2.3.4" IndexOf gives 5, plus 2 is 7, so "2.3.4" is parsed into a Version.
				Return New Version(Me.DeviceObject.ApplicationSoftwareVersion.Substring(Me.DeviceObject.ApplicationSoftwareVersion.IndexOf("A:") + 2))
			End If

			' Any state other than Operational yields Nothing without contacting the device.
			Return Nothing
		End Get
	End Property

	Public Overrides ReadOnly Property QueryPath As String
		Get
			If Owner Is Nothing Then Return String.Empty
			' Appends a Devices segment keyed by ProgrammaticName to the owner's path. With an
			' owner path of "Net" and programmatic name "ctl" this gives
			' "Net/Devices:ProgrammaticName="ctl""; when the owner path is empty the leading slash
			' is trimmed off.
			Return (Owner.QueryPath + ("/Devices:ProgrammaticName=""" + ProgrammaticName + """")).TrimStart("/"c)
		End Get
	End Property

	''' <summary>
	''' The handle, used to read from the BCP database.
	''' </summary>
	Public ReadOnly Property Handle As String Implements IBacnetDatabaseFileContainer.Handle
		Get
			Return Me.m_Handle
		End Get
	End Property

	Private ReadOnly Property Directory As String Implements IBacnetDatabaseFileContainer.Directory
		Get
			Return Me.Handle
		End Get
	End Property

	''' <summary>
	''' The network number of the BACnet network the device is on.
	''' </summary>
	Public ReadOnly Property NetworkNumber As Integer
		Get
			Return Me.m_NetworkNumber
		End Get
	End Property

	''' <summary>
	''' The BACnet MAC address of the device.
	''' </summary>
	Public ReadOnly Property MacAddress As Byte() Implements IBacnetService.MacAddress
		Get
			Return Me.m_MacAddress
		End Get
	End Property

	''' <summary>
	''' The device id, known as the 'device instance' in the BACnet specifications.
	''' </summary>
	Public ReadOnly Property DeviceInstance As Integer Implements IBacnetService.DeviceInstance
		Get
			Return Me.m_DeviceInstance
		End Get
	End Property

	''' <summary>
	''' The device object the represents the physical device on the network.
	''' </summary>
	Public ReadOnly Property DeviceObject As DeviceObject Implements IBacnetService.DeviceObject
		Get
			' The search runs only while nothing is cached; if Objects holds no DeviceObject,
			' every call rescans the collection and returns Nothing.
			If Me.m_DeviceObject Is Nothing Then
				For Each obj As StandardBacnetObject In Me.Objects

					Dim dvcObj = TryCast(obj, DeviceObject)
					If dvcObj IsNot Nothing Then

						' The first device object found wins, and later calls return it without
						' scanning.
						Me.m_DeviceObject = dvcObj

						Exit For

					End If

				Next
			End If

			Return Me.m_DeviceObject
		End Get
	End Property

	Public Overrides ReadOnly Property IsEnabledForCommunication As Boolean
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property State As DeviceStatus Implements IBacnetService.State
		Get

			'If the state flag wasn't read yet.
			If Me.m_State = DeviceStatus.Undefined Then

				'Try to access the state lock to read the state.
				If System.Threading.Monitor.TryEnter(Me.m_StateLock) Then
					' RefreshState enters the same lock again, which Monitor allows on the owning
					' thread.
					Me.RefreshState()
					System.Threading.Monitor.Exit(Me.m_StateLock)
				Else

					'Otherwise, wait until the state was read.
					Threading.Monitor.Enter(Me.m_StateLock)
					Threading.Monitor.Exit(Me.m_StateLock)
				End If
			End If

			'If something went wrong when reading the status from the database, use the NonOperational state.
			'This will happen if the network checks the connection using the device state flag during the connection.
			If Me.m_State = StateError Then
				Return DeviceStatus.NonOperational
			End If

			' Any value other than StateError is returned as stored, including NotOnline set after
			' an exception.
			Return Me.m_State

		End Get
	End Property

	''' <summary>
	''' Indicates if the device is on the PC.
	''' </summary>
	Public ReadOnly Property IsBcpDevice As Boolean
		Get
			Return Me.m_IsBcpDevice
		End Get
	End Property

	Public ReadOnly Property IsLocalDevice As Boolean
		Get
			' A device whose instance equals the network's local device id is the local one;
			' ReadObjectProperty then reads from the BCP database instead of the network. Without
			' a network it is never local.
			Return Me.Network IsNot Nothing AndAlso Me.DeviceInstance = CType(Me.Network, BacnetNetwork).LocalDeviceId
		End Get
	End Property

	Public Property ReadPropertyFromDatabaseFallbackEnabled As Boolean Implements IDatabaseBacnetService.ReadPropertyFromDatabaseFallbackEnabled
		Get
			Return Me.m_ReadPropertyFromDatabaseFallbackEnabled
		End Get
		Set(value As Boolean)
			Me.m_ReadPropertyFromDatabaseFallbackEnabled = value
		End Set
	End Property

	''' <summary>
	''' Gets the objects present inside the controller.
	''' </summary>
	Public ReadOnly Property Objects As GenericNetworkObjectCollection(Of StandardBacnetObject) Implements IBacnetService.Objects
		Get
			Return Me.m_Objects
		End Get
	End Property

#Region "IBacnetDatabaseFileContainer"

	Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
		Get
			Return Me.m_DatabaseFiles
		End Get
	End Property
#End Region


	Public Overrides ReadOnly Property AccessKeyValue As String
		Get
			Dim serv = DirectCast(ObjectServer, BacnetObjectServer)
			' Combines the server endpoint and the handle as "address:port-handle", so the same
			' handle on two servers gives two keys.
			Return String.Format("{0}:{1}-{2}", serv.ServerEndPoint.Address.ToString(), serv.ServerEndPoint.Port.ToString(), Handle)
		End Get
	End Property

	Public ReadOnly Property IsRefreshed As Boolean Implements ISupportCaching.IsRefreshed
		Get
			Return Me.m_IsRefreshed
		End Get
	End Property

#End Region

#Region "Events"

	Public Event DeviceStatusChanged(sender As Object, e As DeviceStatusChangedEventArgs)

	Public Event ModelTypeChanged(sender As Object, e As EventArgs)

#End Region

#Region "Constructor"

	Public Sub New(owner As IDeviceContainer, handle As String)
		' Delegates with no node information; the typed Nothing selects the overload that takes a
		' GetNodeInfoSuccessResponse.
		Me.New(owner, handle, CType(Nothing, GetNodeInfoSuccessResponse))
	End Sub

	''' <summary>
	''' Constructs a bacnet device that can become owned by any device-container.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		' Starts with no owner so the device can be attached to any container later.
		MyBase.New(Nothing)
		' Registers this device as a service provider of itself, so its own interfaces are
		' reachable through the service lookup.
		Me.AddService(Me)
	End Sub

#End Region

#Region "Services"

#Region "Devices"

	''' <summary>
	''' Reinitializes the controller.
	''' </summary>
	Public Sub Reinitialize(state As ReinitializationState, password As String) Implements IBacnetService.Reinitialize

		' Field-bus request addressed by network number and MAC address; the result of Execute is
		' not checked, so failure handling is left to the transaction.
		Dim request As New ReinitalizeDeviceRequest
		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber
		request.Password = password
		request.ReinitializationState = state
		' The password is sent with character-set encoding 0.
		request.CharSetEncoding = 0
		Dim transaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		transaction.Execute()

	End Sub

	''' <summary>
	''' Refreshes the value of the <see cref="State" /> property.
	''' </summary>
	Public Sub RefreshState() Implements IBacnetService.RefreshState

		' Without an object server there is nothing to ask, and m_State is left unchanged, so a
		' first State read stays Undefined.
		If ObjectServer Is Nothing Then
			Return
		End If


		Monitor.Enter(Me.m_StateLock)

		' Kept so that only a real change raises DeviceStatusChanged below.
		Dim old As DeviceStatus = Me.m_State

		Dim request As GetDeviceStateRequest = New GetDeviceStateRequest
		request.DeviceHandle = Me.Handle

		Dim transaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)

		Try
			' A closed server gives NotOnline without sending the request.
			If Not ObjectServer.IsOpen Then
				Me.m_State = DeviceStatus.NotOnline
			ElseIf transaction.Execute() Then
				' Provisional value; it is replaced below by either the device's SystemStatus or
				' NotOnline.
				Me.m_State = DeviceStatus.Operational

				Dim response As GetDeviceStateSuccessResponse = DirectCast(transaction.ResponseObject, GetDeviceStateSuccessResponse)

				' The database reports whether the device is online; only then is the device
				' object's SystemStatus property refreshed and used as the state.
				If (response.State = DatabaseDeviceState.Online) Then
					'The device is online, the state is based on the value of the 'SystemStatus' property.
					Me.DeviceObject.SystemStatusProperty.RefreshValue()
					Me.m_State = Me.DeviceObject.SystemStatus
				Else
					'The device is offline.
					Me.m_State = DeviceStatus.NotOnline
				End If
			Else
				' A failed transaction is stored as the StateError marker, which the State getter
				' turns into NonOperational.
				Me.m_State = CType(StateError, DeviceStatus)
			End If

		Catch ex As Exception
			' Any exception, including one from refreshing SystemStatus, is treated as the device
			' being not online.
			Me.m_State = DeviceStatus.NotOnline
		End Try

		' The event fires only when the state changed and the previous value was above
		' StateNotReadYet, so leaving the StateError marker (-3) raises no event.
		If (old <> Me.m_State) AndAlso old > CType(StateNotReadYet, DeviceStatus) Then
			Me.OnDeviceStatusChanged(New DeviceStatusChangedEventArgs(Me, old, Me.m_State))
		End If

		Monitor.Exit(Me.m_StateLock)

	End Sub

	''' <summary>
	''' Refreshes the state value in the background.
	''' </summary>
	Public Sub RefreshStateInBackground()
		' Returns at once; the refresh runs on a thread-pool thread.
		System.Threading.ThreadPool.QueueUserWorkItem(AddressOf OnRefreshStateInBackground, Nothing)
	End Sub

	''' <summary>
	''' Called when a refresh state comes from the pool.
	''' </summary>
	''' <param name="state"></param>
	''' <remarks></remarks>
	Private Sub OnRefreshStateInBackground(state As Object)

		'Try to access the state lock to read the state.
		If Threading.Monitor.TryEnter(Me.m_StateLock) Then
			Me.RefreshState()
			Threading.Monitor.Exit(Me.m_StateLock)
		End If

	End Sub


#End Region

#Region "Communication"

	''' <summary>
	''' Sends private data to the device.
	''' </summary>
	Public Function SendPrivateData(serviceNumber As Integer, data() As Byte) As Byte() Implements IBacnetService.SendPrivateData

		Dim request As ConfirmedPrivateTransferRequest = New ConfirmedPrivateTransferRequest

		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber
		request.ServiceNumber = serviceNumber
		request.ServiceParameters = data

		' Looked up once from the device object and kept for all later private transfers.
		If (Me.m_VendorIdentifier = CType(-1, VendorIdentifier)) Then
			Me.m_VendorIdentifier = Me.DeviceObject.VendorIdentifier
		End If

		request.VendorIdentifier = Me.m_VendorIdentifier

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		' The time out grows with payload size: 30 plus 3 per KiB, as a Double. A 4096-byte
		' payload gives 30 + 4 × 3 = 42.
		transaction.TimeOut = 30 + CType((CType(data.Length, Double) / 1024), Double) * 3
		' Execute returning False ends in Nothing, which callers can tell apart from an empty
		' result.
		If transaction.Execute Then

			Dim response = DirectCast(transaction.ResponseObject, ConfirmedPrivateTransferSuccessResponse)

			If response.ResultBlock Is Nothing Then
				' A success with no result block becomes an empty array, so a non-Nothing return
				' always means the transfer succeeded.
				Return New Byte() {}
			Else
				Return response.ResultBlock
			End If
		End If

		Return Nothing

	End Function

	''' <summary>
	''' Sends private data to the device, retrying if requested.
	''' </summary>
	''' <remarks>Internal use only.</remarks>
	Public Function SendPrivateData(serviceNumber As Integer, data() As Byte, retryCount As Integer, retryTimer As Integer) As Byte() Implements IBacnetService.SendPrivateData

		Dim response() As Byte = Nothing

		' retryCount attempts in total. An exception on any attempt but the last is swallowed
		' and followed by a sleep of retryTimer milliseconds; the last one propagates. A
		' failed transaction returns Nothing without an exception and is not retried.
		' retryCount of 0 or less makes a single attempt.
		For i As Integer = 0 To Math.Max(retryCount, 1) - 1
			Try
				response = SendPrivateData(serviceNumber, data)

			Catch ex As Exception When i < retryCount - 1
				System.Threading.Thread.Sleep(retryTimer)
				Continue For

			End Try

			' Reached after any attempt that did not throw, even one that returned Nothing.
			Exit For
		Next

		Return response

	End Function

	''' <summary>
	''' Sends private data to the device.
	''' </summary>
	Public Sub SendUnconfirmedPrivateData(serviceNumber As Integer, data() As Byte)

		Dim request As New UnconfirmedPrivateTransferRequest
		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber
		request.ServiceNumber = serviceNumber
		request.ServiceParameters = data

		If (Me.m_VendorIdentifier = CType(-1, VendorIdentifier)) Then
			Me.m_VendorIdentifier = Me.DeviceObject.VendorIdentifier
		End If

		request.VendorIdentifier = Me.m_VendorIdentifier

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		' Unconfirmed transfer: no response is expected, so nothing is returned or checked.
		transaction.Execute()

	End Sub

#End Region

#End Region

	''' <summary>
	''' Gets an object of type T with the provided instance id. When the object hasn't been found Nothing is returned.
	''' </summary>
	Public Function GetObject(Of T As StandardBacnetObject)(ByVal instanceId As Integer) As T Implements IBacnetService.GetObject
		' Linear search; the first object that is both of type T and carries the instance id is
		' returned, so objects of other types with the same id are skipped.
		For Each obj In Me.Objects
			Dim t1 = TryCast(obj, T)
			If Not t1 Is Nothing AndAlso obj.ObjectIdentifier.InstanceId = instanceId Then
				Return t1
			End If
		Next
		Return Nothing
	End Function

	Public Function GetObject(identifier As ObjectIdentifier) As StandardBacnetObject Implements IBacnetService.GetObject
		For Each obj In Me.Objects
			' Matches the full identifier, type and instance, with the first match returned.
			If obj.ObjectIdentifier = identifier Then Return obj
		Next
		Return Nothing
	End Function

#Region "Events"

	Private Delegate Sub DeviceStatusChangedCallback(e As DeviceStatusChangedEventArgs)

	Protected Sub OnDeviceStatusChanged(e As DeviceStatusChangedEventArgs)

		' When the synchronizer reports that invoking is required, the call is re-issued through
		' it via the delegate, and the invoked call then takes the RaiseEvent branch on the
		' synchronizer's thread.
		If Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
			Me.ObjectServer.Synchronizer.Invoke(New DeviceStatusChangedCallback(AddressOf OnDeviceStatusChanged), New Object() {e})
		Else
			RaiseEvent DeviceStatusChanged(Me, e)
		End If

	End Sub

	Private Delegate Sub ModelTypeChangedCallback(e As EventArgs)

	Protected Sub OnModelTypeChanged(e As EventArgs)

		' Same marshalling pattern as OnDeviceStatusChanged.
		If Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
			Me.ObjectServer.Synchronizer.Invoke(New ModelTypeChangedCallback(AddressOf OnModelTypeChanged), New Object() {e})
		Else
			RaiseEvent ModelTypeChanged(Me, e)
		End If

	End Sub

#End Region

#Region "Properties access"

	''' <summary>
	''' Reads a property from a specific object.
	''' </summary>
	Public Function ReadObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type) As Object Implements IBacnetService.ReadObjectProperty
		' Forwards -1 for both array index and time out, the value this class passes throughout
		' when none is given.
		Return Me.ReadObjectProperty(objectIdentifier, prop, valueType, -1, -1)
	End Function

	''' <summary>
	''' Reads a property from a specific object at the given property array index.
	''' </summary>
	Public Function ReadObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type, propertyArrayIndex As Integer) As Object
		Return Me.ReadObjectProperty(objectIdentifier, prop, valueType, propertyArrayIndex, -1)
	End Function

	''' <summary>
	''' Reads a property from a specific object at the given property array index, using the given time out.
	''' </summary>
	Public Function ReadObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type, propertyArrayIndex As Integer, timeOut As Integer) As Object Implements IBacnetService.ReadObjectProperty

		' The local device is not queried over the field bus; its values come from the BCP
		' database, and the time out is not used on that path.
		If Me.IsLocalDevice Then
			Return Me.ReadObjectPropertyFromDatabase(objectIdentifier, prop, valueType, propertyArrayIndex)
		End If

		Dim helper As New BacnetReadPropertyHelper(Me)
		' With ThrowIfAnyFailed a failed read surfaces as an exception from the helper rather than
		' as a missing dictionary entry.
		helper.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAnyFailed
		helper.NetworkTimeOut = timeOut

		Dim reference As New ObjectPropertyReference(objectIdentifier, prop, propertyArrayIndex, valueType)
		Dim values As Dictionary(Of ObjectPropertyReference, Object)
		values = helper.ReadObjectProperties(DirectCast(New ObjectPropertyReference() {reference}, IEnumerable(Of ObjectPropertyReference)))

		' The result dictionary is keyed by the reference passed in, so the same instance is used
		' to look the value up.
		Return values(reference)

	End Function

	''' <summary>
	''' Reads multiple properties, without throwing when a property fails.
	''' </summary>
	Public Function ReadMultipleObjectProperties(ParamArray properties() As ObjectPropertyReference) As Dictionary(Of ObjectPropertyReference, Object)
		Dim helper As New BacnetReadPropertyHelper(Me)
		' DoNotThrow lets one failing property leave the others readable; callers must handle
		' whatever the helper stores for the failed ones.
		helper.ThrowErrorMode = ReadPropertyErrorMode.DoNotThrow
		Return helper.ReadObjectProperties(DirectCast(properties, IEnumerable(Of ObjectPropertyReference)))
	End Function

	Public Function ReadObjectProperties(bacnetObjectIdentifier As ObjectIdentifier, ParamArray properties() As PropertyIdentifier) As Dictionary(Of PropertyIdentifier, Object) Implements IBacnetService.ReadObjectProperties
		Dim helper As New BacnetReadPropertyHelper(Me)
		' Uses the helper's default error mode, since none is set here.
		Return helper.ReadObjectProperties(bacnetObjectIdentifier, properties)
	End Function

	Public Function ReadObjectProperties(properties As IEnumerable(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object) Implements IBacnetService.ReadObjectProperties
		Dim helper As New BacnetReadPropertyHelper(Me)
		Return helper.ReadObjectProperties(properties)
	End Function

	''' <summary>
	''' Reads a property from the BCP database.
	''' </summary>
	Public Function ReadObjectPropertyFromDatabase(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type) As Object
		Return Me.ReadObjectPropertyFromDatabase(objectIdentifier, prop, valueType, -1)
	End Function

	''' <summary>
	''' Reads a property from the BCP database at the given property array index.
	''' </summary>
	Public Function ReadObjectPropertyFromDatabase(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type, propertyArrayIndex As Integer) As Object

		' Database read keyed by device handle, object type, instance and property rather than by
		' network address.
		Dim request As New BcpProtocol.Database.ReadPropertyRequest
		request.DeviceHandle = Me.Handle
		request.ObjectInstance = objectIdentifier.InstanceId
		request.ObjectType = objectIdentifier.ObjectType
		request.PropertyArrayIndex = propertyArrayIndex
		request.PropertyIdentifier = prop

		Dim response As BcpProtocol.Database.ReadPropertySuccessResponse
		Dim value As Object

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		' The result of Execute is not checked; the response is cast straight after, so a failed
		' transaction surfaces at the cast or the decode.
		transaction.Execute()

		response = DirectCast(transaction.ResponseObject, BcpProtocol.Database.ReadPropertySuccessResponse)
		' The raw property bytes are decoded into valueType by the ASN decoder.
		value = AsnDecoder.Decode(valueType, response.PropertyValue)

		If value Is Nothing Then
			Return value
		End If

		' A decoded SequenceOfWrapper is unwrapped by reading its public Objects field through
		' reflection, so callers receive the inner list instead of the wrapper.
		If value.GetType().IsGenericType AndAlso value.GetType().GetGenericTypeDefinition() Is GetType(SequenceOfWrapper(Of )) Then
			Dim field As System.Reflection.FieldInfo = value.GetType().GetField("Objects", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.GetField)
			Return field.GetValue(value)
		End If

		Return value

	End Function

	''' <summary>
	''' Gives IDatabaseBacnetService the database path regardless of whether the device is local.
	''' </summary>
	Private Function IDatabaseBacnetService_ReadObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type, propertyArrayIndex As Integer) As Object Implements IDatabaseBacnetService.ReadObjectProperty
		Return Me.ReadObjectPropertyFromDatabase(objectIdentifier, prop, valueType, propertyArrayIndex)
	End Function

	''' <summary>
	''' Writes a value to a property.
	''' </summary>
	Public Sub WriteObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, value As Object) Implements IBacnetService.WriteObjectProperty
		' Forwards -1 for priority, array index and time out.
		Me.WriteObjectProperty(objectIdentifier, prop, value, -1, -1, -1)
	End Sub

	''' <summary>
	''' Writes a value to a property at the specified priority level.
	''' </summary>
	Public Sub WriteObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, value As Object, priority As Integer)
		Me.WriteObjectProperty(objectIdentifier, prop, value, priority, -1, -1)
	End Sub

	''' <summary>
	''' Writes a value to a property array index at the specified priority level.
	''' </summary>
	Public Sub WriteObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, value As Object, priority As Integer, propertyArrayIndex As Integer)
		Me.WriteObjectProperty(objectIdentifier, prop, value, priority, propertyArrayIndex, -1)
	End Sub

	''' <summary>
	''' Writes a value to a property array index at the specified priority level, using the given time out.
	''' </summary>
	Public Sub WriteObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, value As Object, priority As Integer, propertyArrayIndex As Integer, timeOut As Integer) Implements IBacnetService.WriteObjectProperty

		' Always written over the field bus, even for the local device, unlike ReadObjectProperty.
		Dim request As New BcpProtocol.FieldBus.WritePropertyRequest
		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber
		request.ObjectInstance = objectIdentifier.InstanceId
		request.ObjectType = objectIdentifier.ObjectType
		request.PropertyIdentifier = prop
		request.Priority = priority
		request.PropertyValue = value
		request.PropertyArrayIndex = propertyArrayIndex
		request.NetworkTimeOut = timeOut

		Dim transaction = DirectCast(DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request), BacnetBcpTransaction)
		transaction.Execute()

	End Sub

	''' <summary>
	''' Writes a collection of properties.
	''' </summary>
	Public Sub WriteObjectProperties(properties As IEnumerable(Of Tuple(Of ObjectPropertyReference, Integer, Object))) Implements IBacnetService.WriteObjectProperties
		For Each item As Tuple(Of ObjectPropertyReference, Integer, Object) In properties
			' Item1 supplies object, property and array index, Item2 the priority and Item3 the
			' value; each write is a separate transaction with the default time out, and the loop
			' goes in enumeration order.
			Me.WriteObjectProperty(item.Item1.ObjectIdentifier, item.Item1.PropertyIdentifier, item.Item3, item.Item2, item.Item1.PropertyArrayIndex)
		Next
	End Sub

	''' <summary>
	''' Reads the value of a modifiable database object property.
	''' </summary>
	Public Function GetDatabaseObjectValue(objectPath As String) As String

		Dim request As New GetObjectValueRequest
		request.ObjectHandle = Me.Handle
		' The object path addresses a value in the device's BCP database entry, such as
		' "BcpParameters/modelType".
		request.ObjectPath = objectPath

		Dim response As GetObjectValueSuccessResponse
		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		transaction.Execute()

		response = DirectCast(transaction.ResponseObject, GetObjectValueSuccessResponse)
		' The transaction result is not checked before the response is cast.
		Return response.Value

	End Function

	''' <summary>
	''' Writes the value to a modifiable database object property.
	''' </summary>
	Public Sub SetDatabaseObjectValue(objectPath As String, value As String)

		Dim request As New SetObjectValueRequest
		request.ObjectHandle = Me.Handle
		request.ObjectPath = objectPath
		request.Value = value

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		transaction.Execute()

	End Sub

	''' <summary>
	''' Sends a BACnet request.
	''' </summary>
	''' <returns>The response object.</returns>
	Public Function SendRequest(request As Object) As Object

		' Field-bus confirmed requests get this device's address filled in, overwriting any set by
		' the caller; other requests go out as given.
		If TypeOf request Is FieldBusConfirmedRequest Then
			DirectCast(request, FieldBusConfirmedRequest).MacAddress = Me.MacAddress
			DirectCast(request, FieldBusConfirmedRequest).NetworkNumber = Me.NetworkNumber
		End If

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		transaction.Execute()

		' Returns the raw response object; callers cast it to the expected type.
		Return transaction.ResponseObject

	End Function

#End Region

	''' <summary>
	''' Synchronizes the date/time of the device with the one on the server.
	''' </summary>
	Public Sub SynchronizeDateTimeWithServer()

		Dim request As New UtcTimeSynchronizationRequest
		request.NetworkNumber = Me.NetworkNumber
		request.MacAddress = Me.MacAddress

		Dim transaction = DirectCast(DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request), BacnetBcpTransaction)
		transaction.Execute()

	End Sub

	''' <summary>
	''' Sets the type of device.
	''' </summary>
	Public Sub SetModelType(modelType As String)

		' Nothing is rejected before the server check, so even an offline device refuses it.
		If modelType Is Nothing Then
			Throw New ArgumentNullException("modelType")
		End If

		' Without a server the value is stored untrimmed and no event is raised.
		If ObjectServer Is Nothing Then
			Me.m_ModelType = modelType
			Return
		End If

		modelType = modelType.Trim()

		' ModelId returns m_ModelType, so an unchanged trimmed value costs no database write.
		If String.Equals(Me.ModelId, modelType) Then
			Return
		End If

		Dim oldModelType As String = Me.m_ModelType

		Dim request As New SetObjectValueRequest
		request.ObjectHandle = Me.Handle
		request.ObjectPath = "BcpParameters/modelType"
		request.Value = modelType

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		' The cached value changes only when the database write succeeds; on failure the old model
		' type remains.
		If transaction.Execute() Then
			Me.m_ModelType = modelType

			' Guards the event even though the equality check above already returned for an
			' identical value.
			If oldModelType <> Me.m_ModelType Then
				Me.OnModelTypeChanged(EventArgs.Empty)
			End If
		End If

	End Sub

	Public Overrides Function IsCompatibleWith(device As IDevice) As Boolean

		If Not TypeOf device Is BacnetDevice Then
			Return False
		End If

		' Devices are compatible when their model ids match ignoring case; any non-BACnet device
		' is incompatible.
		Return String.Equals(DirectCast(device, BacnetDevice).ModelId, Me.ModelId, StringComparison.InvariantCultureIgnoreCase)

	End Function

	''' <summary>
	''' Changes the instance number used by the device.
	''' </summary>
	Public Sub ChangeDeviceInstance(newInstance As Integer)

		' For example newInstance 1234 writes the identifier device,1234 and the database string
		' "device:1234".
		Dim newIdentifier As New ObjectIdentifier(ObjectType.Device, newInstance)

		' The order is network, then database, then local cache, so the cached identifier and
		' m_DeviceInstance change only after both writes have returned.
		Me.WriteObjectProperty(Me.DeviceObject.ObjectIdentifier, PropertyIdentifier.ObjectIdentifier, newIdentifier)
		Me.SetDatabaseObjectValue("config/deviceObject/objectId", "device:" & newInstance)

		Me.DeviceObject.ObjectIdentifierProperty.FastSetValue(newIdentifier)
		' Later requests built from DeviceInstance, such as RefreshVendorInformation, use the new
		' number from here on.
		Me.m_DeviceInstance = newInstance

	End Sub

	''' <summary>
	''' Adds a new database file.
	''' </summary>
	Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile
		' The new file is owned by this device, so its Handle becomes the file's directory.
		Dim file As New BacnetDatabaseFile(Me, filename)
		Me.DatabaseFiles.Add(file)
		Return file
	End Function

	''' <summary>
	''' Removes a database file.
	''' </summary>
	Public Overrides Sub RemoveDatabaseFile(filename As String)
		' An unknown filename is ignored; removal from the collection is left to the file's
		' Delete.
		If Me.DatabaseFiles.Contains(filename) Then
			Me.DatabaseFiles(filename).Delete()
		End If
	End Sub

	''' <summary>
	''' Reads the vendor identifier, vendor name and model name from the device and saves them.
	''' </summary>
	Public Sub RefreshVendorInformation()

		Dim specification As ReadPropertyMultipleSpecification
		Dim reference As PropertyReference

		Dim request As New BcpProtocol.FieldBus.ReadPropertyMultipleRequest
		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber

		Dim accessSpecification As New ReadAccessSpecification
		' All three properties are read from the device object in one ReadPropertyMultiple request
		' to reduce round trips.
		accessSpecification.ObjectIdentifier = New ObjectIdentifier(ObjectType.Device, Me.DeviceInstance)

		reference = New PropertyReference
		reference.PropertyIdentifier = PropertyIdentifier.VendorIdentifier
		accessSpecification.ListOfPropertyReferences.Add(reference)

		reference = New PropertyReference
		reference.PropertyIdentifier = PropertyIdentifier.ModelName
		accessSpecification.ListOfPropertyReferences.Add(reference)

		reference = New PropertyReference
		reference.PropertyIdentifier = PropertyIdentifier.VendorName
		accessSpecification.ListOfPropertyReferences.Add(reference)

		specification = New ReadPropertyMultipleSpecification
		specification.ListOfReadAccessSpecifications.Add(accessSpecification)

		request.ReadSpecification = specification

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		Dim response As ReadPropertyMultipleSuccessResponse

		' A failed transaction leaves every cached value untouched.
		If transaction.Execute() Then

			response = DirectCast(transaction.ResponseObject, ReadPropertyMultipleSuccessResponse)

			For Each accessResult As ReadAccessResult In response.ReadResult.ListOfReadAccessResults
				For Each propertyResult As ReadPropertyResult In accessResult.ListOfResults

					' Properties that returned an access error are skipped, so one unsupported
					' property does not prevent saving the others.
					If propertyResult.ReadResult.PropertyAccessError Is Nothing Then

						Select Case propertyResult.PropertyIdentifier
							Case PropertyIdentifier.VendorIdentifier
								' Also replaces the cached vendor identifier used by the private
								' transfer methods.
								Me.m_VendorIdentifier = CType(propertyResult.ReadResult.PropertyValue.Value, VendorIdentifier)
								' FastSetValue updates the cached value and Save then persists it.
								Me.DeviceObject.VendorIdentifierProperty.FastSetValue(propertyResult.ReadResult.PropertyValue.Value)
								Me.DeviceObject.VendorIdentifierProperty.Save()

							Case PropertyIdentifier.VendorName
								Me.DeviceObject.VendorNameProperty.FastSetValue(propertyResult.ReadResult.PropertyValue.Value)
								Me.DeviceObject.VendorNameProperty.Save()

							Case PropertyIdentifier.ModelName
								Me.DeviceObject.ModelNameProperty.FastSetValue(propertyResult.ReadResult.PropertyValue.Value)
								Me.DeviceObject.ModelNameProperty.Save()
						End Select

					End If

				Next
			Next

		End If

	End Sub

	''' <summary>
	''' Reads the local date and time of the device.
	''' </summary>
	Public Overrides Function GetDateTime() As Date

		Dim dateValue As DateInfo
		Dim values As Dictionary(Of PropertyIdentifier, Object)
		Dim timeValue As TimeInfo

		' Both values are fetched in one multiple read on the device object.
		values = Me.DeviceObject.ReadMultipleObjectProperties(New PropertyIdentifier() {PropertyIdentifier.LocalDate, PropertyIdentifier.LocalTime})

		dateValue = DirectCast(values(PropertyIdentifier.LocalDate), DateInfo)
		timeValue = DirectCast(values(PropertyIdentifier.LocalTime), TimeInfo)

		' Only hour, minute and second are used, so sub-second parts of the device time are
		' dropped.
		Return New Date(dateValue.Year, dateValue.Month, dateValue.Day, timeValue.Hour, timeValue.Minute, timeValue.Second)

	End Function

#Region "ICustomPropertyProvider"

	Public Function IsCustomPropertiesSupported() As Boolean Implements ICustomPropertyProvider.IsCustomPropertiesSupported
		Return True
	End Function

	Public Function GetCustomPropertyValue(name As String) As String Implements ICustomPropertyProvider.GetCustomPropertyValue
		' Maps a custom property name onto the BcpParameters path; "modelType" gives
		' "BcpParameters/modelType", the same value SetModelType writes.
		Return Me.GetDatabaseObjectValue("BcpParameters/" + name)
	End Function

	Public Sub SetCustomPropertyValue(name As String, value As String) Implements ICustomPropertyProvider.SetCustomPropertyValue
		Me.SetDatabaseObjectValue("BcpParameters/" + name, value)
	End Sub

#End Region

	Friend Sub InitializeNetworkProperties()
		' The flag is set only after the read returns, so a call that throws leaves it False and
		' the next call reads again.
		If Not Me.m_NetworkPropertiesInitialized Then
			BacnetReadPropertyHelper.ReadNetworkProperties(Me)
			Me.m_NetworkPropertiesInitialized = True
		End If
	End Sub

#Region "File Transfer"

	''' <summary>
	''' Atomically read a section of the device's file object.
	''' </summary>
	Public Function ReadDeviceFile(fileInstanceId As Integer, startPosition As Integer, count As Integer, streamAccess As Boolean) As Byte() Implements IBacnetService.ReadDeviceFile

		Dim request As New AtomicReadFileRequest
		' For stream access StartPosition and Count are taken as the helper request defines them;
		' the device may return fewer bytes than requested.
		request.Count = count
		request.FileInstance = fileInstanceId
		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber
		request.StartPosition = startPosition
		request.StreamAccess = streamAccess

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		' Allows 30 plus 2 per KiB requested; 2048 bytes gives CInt(30 + 2 × 2) = 34.
		transaction.TimeOut = CInt(30 + count / 1024 * 2)

		If transaction.Execute() Then
			Dim response = DirectCast(transaction.ResponseObject, AtomicReadFileSuccessResponse)
			Return response.FileData
		End If

		' A failed transaction returns Nothing rather than an empty array.
		Return Nothing

	End Function

	''' <summary>
	''' Atomically write a section of the device's file object.
	''' </summary>
	Public Sub WriteDeviceFile(fileInstanceId As Integer, startPosition As Integer, streamAccess As Boolean, data() As Byte) Implements IBacnetService.WriteDeviceFile

		Dim request As New AtomicWriteFileRequest
		' The whole array is written in one request; the count is taken from the data itself.
		request.Count = data.Length
		request.FileInstance = fileInstanceId
		request.MacAddress = Me.MacAddress
		request.NetworkNumber = Me.NetworkNumber
		request.StartPosition = startPosition
		request.StreamAccess = streamAccess
		request.FileData = data

		Dim transaction As BcpTransaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
		' Allows 30 plus 3 per KiB written; 1024 bytes gives CInt(30 + 3) = 33.
		transaction.TimeOut = CInt(30 + data.Length / 1024 * 3)
		transaction.Execute()

	End Sub

#End Region

	''' <summary>
	''' Requests a program change and waits until the program reaches the expected state.
	''' </summary>
	Public Sub SendProgramChangeRequest(programInstanceId As Integer, request As ProgramRequest, pollInterval As Integer, timeOut As Integer) Implements IBacnetService.SendProgramChangeRequest

		Dim succeeded As Boolean

		If pollInterval <= 0 Then
			Throw New ArgumentException("The poll interval must be greater than 0.", "pollInterval")
		End If

		' Ensures at least one full poll fits inside the time out.
		If timeOut < pollInterval Then
			Throw New ArgumentException("The time out must be greater or equal to the poll interval.", "timeOut")
		End If

		Dim readRequest As BcpProtocol.FieldBus.ReadPropertyMultipleRequest
		Dim descriptionOfHalt As String
		Dim currentChange As ProgramRequest
		Dim programIdentifier As New ObjectIdentifier(ObjectType.Program, programInstanceId)

		' -1 is not a program request or state, so it marks a value as not yet read.
		currentChange = CType(-1, ProgramRequest)
		Dim currentState As ProgramState = CType(-1, ProgramState)

		currentState = CType(Me.ReadObjectProperty(programIdentifier, PropertyIdentifier.ProgramState, GetType(ProgramState)), ProgramState)

		' A program already in the target state of the request needs no change, and nothing is
		' written.
		If currentState = Program.GetTargetStateForProgramRequest(request) Then
			Return
		End If

		currentChange = CType(Me.ReadObjectProperty(programIdentifier, PropertyIdentifier.ProgramChange, GetType(ProgramState)), ProgramRequest)

		' A program still busy with an earlier change gets one second look after twice the poll
		' interval before the call gives up.
		If currentChange <> ProgramRequest.Ready Then
			System.Threading.Thread.Sleep(2 * pollInterval)
			currentChange = CType(Me.ReadObjectProperty(programIdentifier, PropertyIdentifier.ProgramChange, GetType(ProgramState)), ProgramRequest)
		End If

		If currentChange <> ProgramRequest.Ready Then
			Throw New ProgramChangeFailedException("The device is not ready to process the requested program change.")
		End If

		Dim result As ReadPropertyMultipleResult
		Dim specification As ReadPropertyMultipleSpecification
		Dim maxDuration As TimeSpan
		Dim startTime As Date = Date.Now

		' timeOut is in milliseconds and is truncated to whole seconds: 2500 gives 2 s, and any
		' value below 1000 gives zero, so the loop never runs and the call ends in the failure
		' exception.
		maxDuration = New TimeSpan(0, 0, timeOut \ 1000)

		' The change request is written only after the program has been seen Ready.
		Me.WriteObjectProperty(programIdentifier, PropertyIdentifier.ProgramChange, request)

		specification = New ReadPropertyMultipleSpecification
		specification.ListOfReadAccessSpecifications.Add(New ReadAccessSpecification(programIdentifier, New PropertyIdentifier() {PropertyIdentifier.ProgramChange, PropertyIdentifier.ProgramState, PropertyIdentifier.DescriptionOfHalt}))

		Dim transaction As BcpTransaction
		Dim programObject As Program

		readRequest = New BcpProtocol.FieldBus.ReadPropertyMultipleRequest
		' The transaction is created before the request's fields are filled; the same request and
		' transaction are executed again on every poll.
		transaction = DirectCast(ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(readRequest)
		readRequest.MacAddress = Me.MacAddress
		readRequest.NetworkNumber = Me.NetworkNumber
		readRequest.ReadSpecification = specification

		descriptionOfHalt = String.Empty
		currentChange = CType(-1, ProgramRequest)
		currentState = CType(-1, ProgramState)

		Do While Date.Now.Subtract(startTime) < maxDuration

			transaction.Execute()
			result = DirectCast(transaction.ResponseObject, BcpProtocol.FieldBus.ReadPropertyMultipleSuccessResponse).ReadResult

			' Only one access specification was requested, so anything other than exactly one
			' result is ignored for this poll.
			If result.ListOfReadAccessResults.Count = 1 Then
				For Each propertyResult As ReadPropertyResult In result.ListOfReadAccessResults(0).ListOfResults
					' A property that returned an error keeps its -1 or empty value for this poll.
					If propertyResult.ReadResult.PropertyValue IsNot Nothing Then
						If propertyResult.PropertyIdentifier = PropertyIdentifier.ProgramChange Then
							currentChange = CType(propertyResult.ReadResult.PropertyValue.Value, ProgramRequest)
						ElseIf propertyResult.PropertyIdentifier = PropertyIdentifier.ProgramState Then
							currentState = CType(propertyResult.ReadResult.PropertyValue.Value, ProgramState)
						ElseIf propertyResult.PropertyIdentifier = PropertyIdentifier.DescriptionOfHalt Then
							descriptionOfHalt = CStr(propertyResult.ReadResult.PropertyValue.Value)
						End If
					End If
				Next
			End If

			' Success needs both: ProgramChange back to Ready, meaning the device took the
			' request, and ProgramState equal to the target state for the request.
			If currentChange = ProgramRequest.Ready AndAlso currentState = Program.GetTargetStateForProgramRequest(request) Then
				succeeded = True
				Exit Do
			End If

			' Reset before each new poll so a value from an earlier poll can never count towards
			' success.
			currentChange = CType(-1, ProgramRequest)
			currentState = CType(-1, ProgramState)

			System.Threading.Thread.Sleep(pollInterval)

		Loop

		' The cached Program object is only updated when the object collection is Loaded. After a
		' time out the values written are the -1 markers and the last halt description, since the
		' reset runs before every sleep.
		If Me.Objects.Loaded Then
			programObject = DirectCast(Me.GetObject(programIdentifier), Program)

			If programObject IsNot Nothing Then
				programObject.ProgramChangeProperty.FastSetValue(currentChange)
				programObject.ProgramStateProperty.FastSetValue(currentState)
				programObject.DescriptionOfHaltProperty.FastSetValue(descriptionOfHalt)
			End If
		End If

		If Not succeeded Then
			' Thrown only after the cache update above, so the cached program reflects the last
			' poll even on failure.
			Throw New ProgramChangeFailedException("The device had not completed the requested program change in the expected delay.")
		End If

	End Sub

#Region "ISupportCaching"

	''' <summary>
	''' Nothing to refresh for this device; only the flag from SetRefreshed is tracked.
	''' </summary>
	Private Sub RefreshInformation() Implements ISupportCaching.RefreshInformation
	End Sub

	Private Sub SetRefreshed() Implements ISupportCaching.SetRefreshed
		Me.m_IsRefreshed = True
	End Sub

#End Region

	Public Function CreateReadPropertyHelper() As ReadPropertyHelper Implements IBacnetService.CreateReadPropertyHelper
		Return New BacnetReadPropertyHelper(Me)
	End Function

	''' <summary>
	''' The BACnet network that holds this device.
	''' </summary>
	Public Shadows ReadOnly Property Network As BacnetNetwork
		Get
			' Narrows the base Network to BacnetNetwork; the cast throws if the owner's network is
			' of another type.
			Return DirectCast(MyBase.Network, BacnetNetwork)
		End Get
	End Property

	Public ReadOnly Property LocalDeviceId As Integer Implements IBacnetService.LocalDeviceId
		Get
			' Unlike IsLocalDevice, this does not check for a missing network.
			Return Me.Network.LocalDeviceId
		End Get
	End Property

	Public Function CreateUnconfirmedPrivateTransferManager() As IUnconfirmedPrivateTransferManager Implements IBacnetService.CreateUnconfirmedPrivateTransferManager
		' Builds the manager from this device's server, its network's handle and its own handle.
		Return New UnconfirmedPrivateTransferManager(DirectCast(ObjectServer, BacnetObjectServer), 0, Me.Network.Handle, Me.Handle)
	End Function

End Class
