Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

	''' <summary>
	''' The parameters of a Neuron processor of a device.
	''' </summary>
    Public Enum NeuronProcessorParameters

		''' <summary>
		''' Model of the Neuron protocol Processor of the component.
		''' </summary>
		<LinkTypeAttribute(NeuronProcessorParameters.ProtocolProcessorModel, "Protocol Processor Model", GetType(Global.Braretix.Network.Data.Lon.Xif.ProtocolProcessorModel), Global.Braretix.Network.Data.Lon.Xif.ProtocolProcessorModel.Item10MHz)>
		ProtocolProcessorModel

		''' <summary>
		''' Clock Rate.
		''' </summary>
		<LinkTypeAttribute(NeuronProcessorParameters.ProtocolProcessorClockRate, "Protocol Processor Clock Rate", GetType(Global.Braretix.Network.Data.Lon.Xif.ProtocolProcessorClockRate), Global.Braretix.Network.Data.Lon.Xif.ProtocolProcessorClockRate.Item10MHz)>
		ProtocolProcessorClockRate

		''' <summary>
		''' System firmware major version number.
		''' </summary>
		''' <remarks>
		''' Default : 19.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.SystemFirmwareMajorRevisionNumber, "System Firmware Major Revision Number", GetType(UInteger), 0UI, UInt32.MaxValue, CType(19, UInteger))>
		SystemFirmwareMajorRevisionNumber

		''' <summary>
		''' Receive Transaction Block Size.
		''' </summary>
		''' <remarks>
		''' Unit : max number of bytes of the message code plus 2 times the max number of bytes of network vari- able data (including length byte)
		''' Default : 13.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.ReceiveTransactionBlockSize, "Receive Transaction Block Size", GetType(UInteger), 0UI, UInt32.MaxValue, CType(13, UInteger))>
		ReceiveTransactionBlockSize

		''' <summary>
		''' Max number of Transaction Control Block used by the component.
		''' </summary>
		''' <remarks>
		''' Default : 28.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.TransactioControlBlockSize, "Transactio Control Block Size", GetType(UInteger), 0UI, UInt32.MaxValue, CType(28, UInteger))>
		TransactioControlBlockSize

		''' <summary>
		''' Number of bytes of on-chip RAM.
		''' </summary>
		''' <remarks>
		''' Default : 1335.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.OnChipRamBytesNumber, "On Chip Ram Bytes Number", GetType(UInteger), 0UI, UInt32.MaxValue, CType(1335, UInteger))>
		OnChipRamBytesNumber

		''' <summary>
		''' Number of bytes of off-chip RAM.
		''' </summary>
		''' <remarks>
		''' Default : 6236.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.OffChipRamBytesNumber, "Off Chip Ram Bytes Number", GetType(UInteger), 0UI, UInt32.MaxValue, CType(6236, UInteger))>
		OffChipRamBytesNumber

		''' <summary>
		''' Bytes per domain table entry (incl. network error log and variable background buffer space).
		''' </summary>
		''' <remarks>
		''' Default : 15.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.DomainTableEntrySize, "Domain Table Entry Size", GetType(UInteger), 0UI, UInt32.MaxValue, CType(15, UInteger))>
		DomainTableEntrySize

		''' <summary>
		''' Bytes per address table entry.
		''' </summary>
		''' <remarks>
		''' Default : 5.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.AddressTableEntrySize, "Address Table Entry Size", GetType(UInteger), 0UI, UInt32.MaxValue, CType(5, UInteger))>
		AddressTableEntrySize

		''' <summary>
		''' Configuration table entry size
		''' </summary>
		''' <remarks>
		''' Bytes per network variable configuration table entry
		''' Default : 3
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.NetworkVariableConfigurationTableEntrySize, "Network Variable Configuration Table Entry Size", GetType(UInteger), 0UI, UInt32.MaxValue, CType(3, UInteger))>
		NetworkVariableConfigurationTableEntrySize

		''' <summary>
		''' Bytes at beginning of domain area.
		''' </summary>
		''' <remarks>
		''' Default : 1376.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.DomainAreaBeginingBytesNumber, "Domain Area Begining Bytes Number", GetType(UInteger), 0UI, UInt32.MaxValue, CType(1376, UInteger))>
		DomainAreaBeginingBytesNumber

		''' <summary>
		''' Network Variable Alias Table Entry Size
		''' </summary>
		''' <remarks>
		''' This is equal to sixteen-bit address space for NV alias and zero for everything else.
		''' Default : 4.
		''' </remarks>
		<LinkTypeRangeAttribute(NeuronProcessorParameters.NetworkVariableAliasTableEntrySize, "Network Variable Alias Table Entry Size", GetType(UInteger), 0UI, UInt32.MaxValue, CType(4, UInteger))>
		NetworkVariableAliasTableEntrySize

		''' <summary>
		''' Base Clock Rate or Clock factor.
		''' </summary>
		<DiscreteValue(NeuronProcessorParameters.BaseClockRateFactor, "Base Clock Rate Factor", "10000000", New String() {"10000000", "13107200"})>
		BaseClockRateFactor

		''' <summary>
		''' Lns Credit Indicator.
		''' </summary>
		''' <remarks>
		''' This has no effect on a Neuron chip.
		''' </remarks>
		<BooleanValue(NeuronProcessorParameters.LnsCreditIndicator, "Lns Credit Indicator", "Otherwise", "if the device does not require LNS credits", True)>
		LnsCreditIndicator

    End Enum

End Namespace
