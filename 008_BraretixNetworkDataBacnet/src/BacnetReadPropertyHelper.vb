' Reads property values from one BACnet device, batching them into ReadPropertyMultiple requests
' when the device lists that service and falling back to one ReadProperty request per property
' otherwise. The public constructor sizes the batches from the device's APDU length and
' segmentation limits. The private constructor and ReadNetworkProperties fetch those limits before
' they are known. During a read, ExecuteReadPropertyMultiple adjusts the shared batch size: it
' grows after full batches that fit and shrinks after an abort. The multiple-read loop then
' retries the same batch at the new size, and drops to single reads once the batch size falls to
' one.
Imports System.Collections.Generic
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.BcpProtocol.v3


Public Class BacnetReadPropertyHelper
	Inherits ReadPropertyHelper

	''' <summary>
	''' Batch sizes grow by multiplying by this factor and shrink by dividing by it, for example 24
	''' to 30 and 24 to 19.
	''' </summary>
	Const ReadMultipleObjectCountFactor As Single = 1.25

	''' <summary>
	''' Maximum properties per ReadPropertyMultiple request. The public constructor seeds it, and
	''' ExecuteReadPropertyMultiple raises or lowers it between batches.
	''' </summary>
	Private m_MultiplePropertyReadCount As Integer
	''' <summary>
	''' Growth switch. Each public ReadObjectProperties call turns it on, and an aborted transaction
	''' turns it off.
	''' </summary>
	Private m_AllowIncreaseObjectReadCount As Boolean
	''' <summary>
	''' Byte budget for one response: the APDU length, or the APDU length times the accepted
	''' segments when the device segments.
	''' </summary>
	Private m_MaximumApduSize As Integer
	Private m_SupportsMultipleRead As Boolean

	Public ReadOnly Property BacnetDevice() As BacnetDevice
		Get
			Return CType(MyBase.Device, BacnetDevice)
		End Get
	End Property


	Public Sub New(ByVal device As BacnetDevice)
		MyBase.New(device)

		' The device limits read below must be loaded before they are used.
		device.InitializeNetworkProperties()

		' For example, a 480-byte APDU without segmentation gives 480 / 20 = 24 properties per
		' request. With 4 segments the budget becomes 1920 bytes, which gives 96 properties.
		m_MaximumApduSize = Me.BacnetDevice.DeviceObject.MaxAPDULengthSupported
		If Me.BacnetDevice.DeviceObject.SegmentationSupported <> SegmentationType.NoSegmentation Then
			m_MaximumApduSize = Me.BacnetDevice.DeviceObject.MaxSegmentsAccepted * Me.BacnetDevice.DeviceObject.MaxAPDULengthSupported
		End If

		'Assume the worst case, with 20 bytes per property 
		m_MultiplePropertyReadCount = m_MaximumApduSize / 20

		m_SupportsMultipleRead = Me.BacnetDevice.DeviceObject.ProtocolServicesSupported.Contains(ServiceType.ReadPropertyMultiple)
	End Sub

	''' <summary>
	''' Skips InitializeNetworkProperties and leaves every limit at its default. The batch size
	''' stays 0 and multiple read stays off, so reads through this instance go one property at a
	''' time.
	''' </summary>
	Private Sub New(ByVal device As BacnetDevice, ByVal unused As Boolean)
		MyBase.New(device)
	End Sub

	''' <summary>
	''' Reads in order: the supported services first, because they decide the read mode for the next
	''' calls. Then it reads the APDU length and segmentation type. Max segments is read only when
	''' segmentation is supported.
	''' </summary>
	Friend Shared Sub ReadNetworkProperties(ByVal device As BacnetDevice)
		Dim readHelper As New BacnetReadPropertyHelper(device, True) With {.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAllFailed}

		'For network-level properties, we need at least one successful read.
		'When the read fails for all of them, the device should be considered offline.
		readHelper.ReadObjectProperties(True, New BacnetProperty() {device.DeviceObject.ProtocolServicesSupportedProperty})
		readHelper.m_SupportsMultipleRead = device.DeviceObject.ProtocolServicesSupported.Contains(ServiceType.ReadPropertyMultiple)

		readHelper.ReadObjectProperties(True, New BacnetProperty() {device.DeviceObject.MaxAPDULengthSupportedProperty, device.DeviceObject.SegmentationSupportedProperty})
		If device.DeviceObject.SegmentationSupported <> SegmentationType.NoSegmentation Then
			readHelper.ReadObjectProperties(True, New BacnetProperty() {device.DeviceObject.MaxSegmentsAcceptedProperty})
		End If
	End Sub


	Public Overrides Function ReadObjectProperties(ByVal properties As IEnumerable(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
		' Re-enables batch growth for each new public read, even if an earlier abort had disabled
		' it.
		m_AllowIncreaseObjectReadCount = True

		Return MyBase.ReadObjectProperties(properties)
	End Function

	''' <summary>
	''' Copies the list first, because the multiple-read loop removes entries from the list it is
	''' given and would otherwise empty the caller's list.
	''' </summary>
	Protected Overrides Function ReadMultipleProperties(ByVal properties As List(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
		If m_SupportsMultipleRead Then
			Return ReadPropertiesUsingMultipleRead(New List(Of ObjectPropertyReference)(properties))
		Else
			Return ReadPropertiesUsingSingleRead(New List(Of ObjectPropertyReference)(properties))
		End If
	End Function

	Protected Overrides Function ReadPropertiesUsingMultipleRead(ByVal properties As List(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
		Dim readResults As New Dictionary(Of ObjectPropertyReference, Object)()

		' A batch is removed only after a response arrives. After an abort the same properties are
		' retried with the smaller batch size. For example, a size of 2 shrinks to Floor(2 / 1.25)
		' = 1, which switches to single reads.
		While properties.Count > 0
			Dim subReadResults As Dictionary(Of ObjectPropertyReference, Object) = Nothing

			If properties.Count = 1 OrElse m_MultiplePropertyReadCount <= 1 Then
				subReadResults = ReadPropertiesUsingSingleRead(properties)
				properties.Clear()
			Else
				Dim propertiesInTransaction As List(Of ObjectPropertyReference) = properties.GetRange(0, Math.Min(properties.Count, m_MultiplePropertyReadCount))

				Dim readSpecification As ReadPropertyMultipleSpecification = CreateMultipleReadSpecification(propertiesInTransaction)
				Dim readResponse As ReadPropertyMultipleSuccessResponse = ExecuteReadPropertyMultiple(readSpecification, propertiesInTransaction.Count)

				If readResponse IsNot Nothing Then
					subReadResults = GetMultipleReadTransactionResults(propertiesInTransaction, readResponse)
					properties.RemoveRange(0, propertiesInTransaction.Count)
				End If
			End If

			If subReadResults IsNot Nothing Then
				Dim anyFailed As Boolean

				For Each read As KeyValuePair(Of ObjectPropertyReference, Object) In subReadResults
					readResults.Add(read.Key, read.Value)

					If TypeOf read.Value Is [Error] Then
						anyFailed = True
					End If
				Next

				' In ThrowIfAnyFailed mode, the first batch that contains an error stops the
				' reading, and later properties are left out of the result.
				If anyFailed AndAlso Me.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAnyFailed Then
					properties.Clear()
				End If
			End If
		End While

		Return readResults
	End Function

	''' <summary>
	''' Builds one ReadAccessSpecification per distinct object, keyed by its UInt32 identifier, in
	''' order of first appearance. Each property is added under its object's entry, with an array
	''' index only when one is set.
	''' </summary>
	Private Function CreateMultipleReadSpecification(ByVal properties As List(Of ObjectPropertyReference)) As ReadPropertyMultipleSpecification
		Dim readSpecification As New ReadPropertyMultipleSpecification()
		Dim readAccessSpecifications As New Dictionary(Of UInt32, ReadAccessSpecification)()

		For Each prop As ObjectPropertyReference In properties
			Dim objectId As UInt32 = prop.ObjectIdentifier.ToUInt32()

			If Not readAccessSpecifications.ContainsKey(objectId) Then
				Dim readAccessSpec As New ReadAccessSpecification()
				readAccessSpec.ObjectIdentifier = prop.ObjectIdentifier
				readAccessSpecifications.Add(objectId, readAccessSpec)

				readSpecification.ListOfReadAccessSpecifications.Add(readAccessSpec)
			End If

			Dim propertyReference As New PropertyReference()
			propertyReference.PropertyIdentifier = prop.PropertyIdentifier
			If Not prop.PropertyArrayIndexProperty.IsNull Then
				propertyReference.PropertyArrayIndex = prop.PropertyArrayIndex
			End If

			readAccessSpecifications(objectId).ListOfPropertyReferences.Add(propertyReference)
		Next

		Return readSpecification
	End Function

	''' <summary>
	''' Returns Nothing only on a BcpTransactionAbortedException. Other exceptions from Execute
	''' propagate to the caller.
	''' </summary>
	Private Function ExecuteReadPropertyMultiple(ByVal readSpecification As ReadPropertyMultipleSpecification, ByVal propertiesReadCount As Integer) As ReadPropertyMultipleSuccessResponse
		Dim readRequest As New ReadPropertyMultipleRequest()
		Dim readTransaction As BcpTransaction = CType(Me.BacnetDevice.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(readRequest)

		readRequest.MacAddress = Me.BacnetDevice.MacAddress
		readRequest.NetworkNumber = Me.BacnetDevice.NetworkNumber
		readRequest.ReadSpecification = readSpecification
		readRequest.NetworkTimeOut = Me.NetworkTimeOut

		Try
			readTransaction.Execute()

			' Growth is tried only after a batch as large as the current size. For example, 24
			' properties in a 240-byte response gives 10 bytes per property. The larger size of 30
			' would need about 300 bytes, which fits within 480, so the size becomes 30.
			If m_AllowIncreaseObjectReadCount AndAlso m_MultiplePropertyReadCount <= propertiesReadCount Then
				Dim bytesPerProperty As Single = CType(readTransaction.ResponseDataLength / propertiesReadCount, Single)

				Dim newReadCount As Integer = CType(m_MultiplePropertyReadCount * ReadMultipleObjectCountFactor, Integer)
				Dim newReadDataLen = bytesPerProperty * newReadCount

				'Make sure we won't push the max apdu size
				If newReadDataLen <= m_MaximumApduSize Then
					m_MultiplePropertyReadCount = CType(m_MultiplePropertyReadCount * ReadMultipleObjectCountFactor, Integer)
				End If
			End If

			Return CType(readTransaction.ResponseObject, ReadPropertyMultipleSuccessResponse)
		Catch ex As Braretix.Network.Data.BcpProtocol.v3.BcpTransactionAbortedException
			'If the device runs short of buffers, it will reply with an Abort message
			'In this case, we'll change a little set of parameters to make it less likely to reoccur

			m_MultiplePropertyReadCount = CType(Math.Floor(m_MultiplePropertyReadCount / ReadMultipleObjectCountFactor), Integer)
			' Keeps the size from growing back during this read, which could trigger the same
			' abort again.
			m_AllowIncreaseObjectReadCount = False
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Matches each returned result to a requested reference by object, property and array index.
	''' Each match is removed from the candidate list, so later results cannot reuse it. Results
	''' with no match are dropped. Requested properties that got no result are absent from the
	''' returned dictionary.
	''' </summary>
	Private Function GetMultipleReadTransactionResults(ByVal properties As List(Of ObjectPropertyReference), ByVal readResponse As ReadPropertyMultipleSuccessResponse) As Dictionary(Of ObjectPropertyReference, Object)
		Dim readResults As New Dictionary(Of ObjectPropertyReference, Object)()
		Dim remainingProperties As New List(Of ObjectPropertyReference)(properties)

		For Each readAccessResult As ReadAccessResult In readResponse.ReadResult.ListOfReadAccessResults
			For Each readPropertyResult As ReadPropertyResult In readAccessResult.ListOfResults

				Dim readProperty As ObjectPropertyReference = Nothing

				'Try to find the original property reference 
				readProperty = remainingProperties.Where(Function(x) (x.ObjectIdentifier = readAccessResult.ObjectIdentifier) AndAlso (x.PropertyIdentifier = readPropertyResult.PropertyIdentifier) AndAlso (x.PropertyArrayIndex = readPropertyResult.PropertyArrayIndex)).FirstOrDefault()

				' A property access error is stored as the value for that property instead of a
				' decoded value.
				If readProperty IsNot Nothing AndAlso readPropertyResult.ReadResult.PropertyAccessError IsNot Nothing Then
					readResults.Add(readProperty, readPropertyResult.ReadResult.PropertyAccessError)
				ElseIf readProperty IsNot Nothing Then
					readResults.Add(readProperty, Asn.AsnUtils.DecodeAnyValue(readProperty, readPropertyResult.ReadResult.PropertyValue))
				End If

				If readProperty IsNot Nothing Then
					'If we were able to find a property, remove it from the list of remaining properties
					remainingProperties.Remove(readProperty)
				End If
			Next
		Next

		Return readResults
	End Function

	''' <summary>
	''' Sends one ReadProperty transaction per reference. A FieldBusTransactionException becomes an
	''' [Error] value carrying the exception's class and code. Any other exception propagates.
	''' </summary>
	Private Function ReadPropertiesUsingSingleRead(ByVal properties As List(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
		Dim readResults As New Dictionary(Of ObjectPropertyReference, Object)()

		For Each readPoint As ObjectPropertyReference In properties
			Try
				Dim readRequest As New ReadPropertyRequest()
				readRequest.NetworkTimeOut = Me.NetworkTimeOut
				readRequest.MacAddress = Me.BacnetDevice.MacAddress
				readRequest.NetworkNumber = Me.BacnetDevice.NetworkNumber


				readRequest.ObjectInstance = readPoint.ObjectIdentifier.InstanceId
				readRequest.ObjectType = readPoint.ObjectIdentifier.ObjectType
				readRequest.PropertyIdentifier = readPoint.PropertyIdentifier
				readRequest.PropertyArrayIndex = readPoint.PropertyArrayIndex

				Dim readTransaction As BcpProtocol.BacnetBcpTransaction = CType(CType(Me.BacnetDevice.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(readRequest), BcpProtocol.BacnetBcpTransaction)

				readTransaction.Execute()

				' The raw response bytes are first decoded as an AnyValue, then converted
				' according to the requested property.
				Dim pointValue As AnyValue = CType(AsnDecoder.Decode(GetType(AnyValue), CType(readTransaction.ResponseObject, ReadPropertySuccessResponse).PropertyValue), AnyValue)

				readResults.Add(readPoint, Asn.AsnUtils.DecodeAnyValue(readPoint, pointValue))
			Catch ex As FieldBusTransactionException
				Dim readError As New [Error]()
				readError.ErrorClass.Value = ex.ErrorClass
				readError.ErrorClass.Save()
				readError.ErrorCode.Value = ex.ErrorCode
				readError.ErrorCode.Save()

				readResults.Add(readPoint, readError)

				' Stops at the first failure, returning the results so far including that error.
				If Me.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAnyFailed Then
					Return readResults
				End If
			End Try
		Next

		Return readResults
	End Function

End Class
