Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif
	''' <summary>
	''' General parameters of the Device.
	''' </summary>
    Public Enum DeviceGeneralParameters

		''' <summary>
		''' Total number of Non-Ecs configured address table entries (reminder: bit 47 set to 0).
		''' This concerns only ECS addresses.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.NonEcsDomainNumber, "Non-Ecs Domain Number", GetType(UInteger), 0, 4294967295, CType(2, UInteger))>
		NonEcsDomainNumber

		''' <summary>
		''' Total number of Non-Ecs configured address table entries.
		''' This concerns only ECS addresses.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.NonEcsAddressTableEnteriesNumber, "Non Ecs Address Table Enteries Number", GetType(UInteger), 0, 4294967295, CType(15, UInteger))>
		NonEcsAddressTableEnteriesNumber

		''' <summary>
		''' If the application handles incoming application messages
		''' </summary>
		<BooleanValue(DeviceGeneralParameters.HandleIncomingApplicationMessages, "Handle Incoming Application Messages", "Otherwise", "If the application handles incoming application messages", False)>
		HandleIncomingApplicationMessages

		''' <summary>
		''' Number of static network variable declarations supported by the device.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.StaticNetworkVariableDeclarationsNumber, "Static Network Variable Declarations Number", GetType(UInteger), 0, 4294967295)>
		StaticNetworkVariableDeclarationsNumber

		''' <summary>
		''' Number of message tags with authentication that requires non- ECS addressing 
		''' (address table entry bit 47 is set to 0).
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.NonEcsMessageTagsNumber, "Non-Ecs Message Tags Number", GetType(UInteger), 0, 4294967295, CType(2, UInteger))>
		NonEcsMessageTagsNumber

		''' <summary>
		''' Number of transaction control blocks allocated to the network input message buffers.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.NetworkInputBuffersNumber, "Network Input Buffers Number", GetType(BufferNumber), BufferNumber.Item7)>
		NetworkInputBuffersNumber

		''' <summary>
		''' Number of transaction control blocks allocated to the network output message buffers.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.NetworkOutputBuffersNumber, "Network Output Buffers Number", GetType(BufferNumber), BufferNumber.Item7)>
		NetworkOutputBuffersNumber

		''' <summary>
		''' Minimum number of priority network output buffers available for use by the host application.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.PriorityNetworkOutputBuffersNumber, "Priority Network Output Buffers Number", GetType(BufferNumber), BufferNumber.Item7)>
		PriorityNetworkOutputBuffersNumber

		''' <summary>
		''' Minimum number of priority application output buffers available for use by the host application.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.PriorityApplicationOutputBuffersNumber, "Priority Application Output Buffers Number", GetType(BufferNumber), BufferNumber.Item7)>
		PriorityApplicationOutputBuffersNumber

		''' <summary>
		''' Minimum number of nonpriority application output buffers available for use by the host application.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.ApplicationOutputBuffersNumber, "Application Output Buffers Number", GetType(BufferNumber), BufferNumber.Item7)>
		ApplicationOutputBuffersNumber

		''' <summary>
		''' Minimum number of application input buffers. 
		''' </summary>
		''' <remarks>
		''' If used with a separate application processor, the node must provide sufficient input buffer space for the maximum number of messages that can arrive during disabled periods of an
		''' application processor. The default of zero indicates this is the same as the maximum network traffic the node can handle. If you are using SCPTapplicationBufferCnt
		''' addressing, you need separate buffers for unacknowledged and request/response messages.
		''' </remarks>
		<LinkTypeAttribute(DeviceGeneralParameters.ApplicatioInputBuffersNumber, "Application Input Buffers Number", GetType(BufferNumber), BufferNumber.Item7)>
		ApplicatioInputBuffersNumber

		''' <summary>
		''' Actual size of the network input message buffers to be allocated.
		''' BufferSize (Input: unknown; Output: unknown; No change allowed) 
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.NetworkInputBufferSize, "Network Input Buffer Size", GetType(BufferSize), BufferSize.Size66)>
		NetworkInputBufferSize

		''' <summary>
		''' Actual size of the network output message buffers to be allocated.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.NetworkOutputBufferSize, "Network Output Buffer Size", GetType(BufferSize), BufferSize.Size66)>
		NetworkOutputBufferSize

		''' <summary>
		''' Actual size of the application input message buffers to be allocated. 
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.ApplicationInputBufferSize, "Application Input Buffer Size", GetType(BufferSize), BufferSize.Size66)>
		ApplicationInputBufferSize

		''' <summary>
		''' Actual size of the application output message buffers to be allocated.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.ApplicationOutputBufferSize, "Application Output Buffer Size", GetType(BufferSize), BufferSize.Size66)>
		ApplicationOutputBufferSize

		''' <summary>
		''' Defines the types of applications supported by the smart transceivers on the device and how the firmware needs to configure and initialize the application processor's serial port.
		''' </summary>
		<LinkTypeAttribute(DeviceGeneralParameters.ApplicationType, "Application Type", GetType(Global.Braretix.Network.Data.Lon.Xif.ApplicationType), Global.Braretix.Network.Data.Lon.Xif.ApplicationType.HostApplicationWithNetworkInterfaceSelection254_127)>
		ApplicationType

		''' <summary>
		''' Size of the application's network variable configuration table used in MIP configurations. 
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.MipApplicationNetworkVariableConfigurationTableSize, "Mip Application NetworkVariable Configuration Table Size", GetType(UInteger), 0, 4294967295, CType(0, UInteger))>
		MipApplicationNetworkVariableConfigurationTableSize

		''' <summary>
		''' Maximum number of received incoming responses that the application can expect for any one outgoing request.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.ReceiveTransactionBuffersNumber, "Receive Transaction Buffers Number", GetType(UInteger), 0, 4294967295, CType(16, UInteger))>
		ReceiveTransactionBuffersNumber

		''' <summary>
		''' Size of the network variable alias table reserved in the application. 
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.NetworkVariableAliasTableEntriesNumber, "Network Variable Alias Table Entries Number", GetType(UInteger), 0, 8192, CType(127, UInteger))>
		NetworkVariableAliasTableEntriesNumber

		''' <summary>
		''' Determines whether relaxed binding constraints are allowed for network variables in this device.
		''' </summary>
		''' <remarks>
		''' SNVT_route
		''' Input: unknown; Output: unknown; No change allowed
		''' </remarks>
		<BooleanValue(DeviceGeneralParameters.RelaxedBindingConstraintsAllowed, "Relaxed Binding Constraints Allowed", "Otherwise", "Allowed", False)>
		RelaxedBindingConstraintsAllowed

		''' <summary>
		''' Indicates whether the application program can reference RAM I/O statistics inside the network variable or message tag using a relative 
		''' address (required by LONWORKS firmware version 9). 
		''' </summary>
		''' <remarks>
		''' Otherwise, if this parameter is zero (application programs written for LONWORKS firmware version 8 or earlier that use absolute addressing),
		''' statistics must be addressed using absolute addressing.
		''' </remarks>
		<ConstantValueAttribute(DeviceGeneralParameters.StatisticsRelativeAddressReferencesAllowed, 1, "Statistics Relative Address References Allowed")>
		StatisticsRelativeAddressReferencesAllowed

		''' <summary>
		''' Largest size device supports for the reference/alarm block property of a memory device state variable or network variable.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.MemoryBlockMaximumSize, "Memory Block Maximum Size", GetType(UInteger), 0, 4294967295, CType(128, UInteger))>
		MemoryBlockMaximumSize

		''' <summary>
		''' Maximum number of the following types of network variables supported by the device.
		'''	Settable network input network variables: 0 to 64 
		'''	Monitored network input network variables: 0 to 32 
		'''	Output polled network variables (or network input polled network variables for SCPTmaxInvokeId greater than one): 0 to 63 
		'''	Feedback-declared output network variables: 0 to 64 
		'''	Output network variables supporting ECS addressing with SCPTmaxInvokeId greater than one: 0 to 65 534 
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.NetworkVariablesMaximumNumber, "Network Variables Maximum Number", GetType(UInteger), 0, 4294967295, CType(254, UInteger))>
		NetworkVariablesMaximumNumber

		''' <summary>
		''' Minimum version of the network management protocol supported by the device.
		''' </summary>
		<ConstantValueAttribute(DeviceGeneralParameters.MinimumNetworkManagementProtocolVersionNumber, 0, "Minimum Network Management Protocol Version Number")>
		MinimumNetworkManagementProtocolVersionNumber

		''' <summary>
		''' Indicates that the device is designed to take advantage of additions to the network management protocol version that result from new capabilities to which the device and/or device templates can be retrofitted.
		''' </summary>
		<BooleanValue(DeviceGeneralParameters.MaximumNetworkManagementProtocolVersionNumber, "Maximum Network Management Protocol Version Number", "Otherwise", "Devices that support ECS commands")>
		MaximumNetworkManagementProtocolVersionNumber

		''' <summary>
		''' Indicates whether the device limits binding constraints designed for devices of previous LONWORKS firmware versions.
		''' </summary>
		''' <remarks>
		'''	Bit 0: Standard change of value (COV) throttling for network input variables
		'''	Bit 3: Network message from a device of version 8 or earlier that should be filtered before forwarding across the gateway.
		''' </remarks>
        <LinkTypeRange(DeviceGeneralParameters.BindingConstraintLevel, "Binding Constraint Level", GetType(UInteger), UInteger.MinValue, UInteger.MaxValue, CType(0, UInteger))>
        BindingConstraintLevel

        ''' <summary>
        ''' Reserved for future use. No change allowed.
        ''' </summary>
        <LinkTypeRange(DeviceGeneralParameters.EcsFlagZero, "Ecs Flag Zero", GetType(UInteger), UInteger.MinValue, UInteger.MaxValue, CType(0, UInteger))>
        EcsFlagZero

        ''' <summary>
        ''' Reserved for future use. No change allowed.
        ''' </summary>
        <LinkTypeRange(DeviceGeneralParameters.EcsFlagOne, "Ecs Flag One", GetType(UInteger), UInteger.MinValue, UInteger.MaxValue, CType(0, UInteger))>
        EcsFlagOne

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsOneOne, 0, "Reserved Fields")>
		ReservedFieldsOneOne

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsOneTwo, 0, "Reserved Fields")>
		ReservedFieldsOneTwo

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsOneThree, 0, "Reserved Fields")>
		ReservedFieldsOneThree

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsOneFour, 0, "Reserved Fields")>
		ReservedFieldsOneFour

		''' <summary>
		''' Total number of configured address table entries.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.DomainNumber, "Domain Number", GetType(UInteger), 0, 4294967295, CType(2, UInteger))>
		DomainNumber

		''' <summary>
		''' Total number of configured address table entries.
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.AddressTableEntriesNumber, "Address Table Entries Number", GetType(UInteger), 0, 4294967295, CType(15, UInteger))>
		AddressTableEntriesNumber

		''' <summary>
		''' The total number of message tags with authentication that requires ECS addressing (address table entry bit 47 is set to 0 or an outbound address in the configurable address table is selected).
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.MessageTagsNumber, "Message Tags Number", GetType(UInteger), 0, 4294967295, CType(2, UInteger))>
		MessageTagsNumber

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsTwoOne, 0, "Reserved Fields")>
		ReservedFieldsTwoOne

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsTwoTwo, 0, "Reserved Fields")>
		ReservedFieldsTwoTwo

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsTwoThree, 0, "Reserved Fields")>
		ReservedFieldsTwoThree

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValue(DeviceGeneralParameters.ReservedFieldsTwoFour, 0, "Reserved Fields")>
		ReservedFieldsTwoFour

		''' <summary>
		''' Version of the device network management protocol (Octet or UNSIGNED BYTE ).
		''' </summary>
		<ConstantValue(DeviceGeneralParameters.DeviceNetworkManagementVersionNumber, 2, "Device Network Management Version Number")>
		DeviceNetworkManagementVersionNumber

		''' <summary>
		''' The LONWORKS firmware capabilities of the device that determine how the device's network management and diagnostic functions operate (Octet or UNSIGNED BYTE ).
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.DeviceNetworkManagementCapabilities, "Device Network Management Capabilities", GetType(UInteger), 0, 4294967295, CType(49, UInteger))>
		DeviceNetworkManagementCapabilities

		''' <summary>
		''' Reserved for future use. No change allowed.
		''' </summary>
		''' <remarks>
		''' Constant Value: 0
		''' </remarks>
		<ConstantValueAttribute(DeviceGeneralParameters.ReservedFieldsThreeOne, 0, "Reserved Fields")>
		ReservedFieldsThreeOne

		''' <summary>
		''' Number of additional configured address table entries required for each functional block defined by functional profile templates (including configuration parameters).
		''' </summary>
		<LinkTypeRangeAttribute(DeviceGeneralParameters.DynamicFunctionalBlocksNumber, "Dynamic Functional Blocks Number", GetType(UInteger), 0, 4294967295, CType(0, UInteger))>
		DynamicFunctionalBlocksNumber

    End Enum

End Namespace
