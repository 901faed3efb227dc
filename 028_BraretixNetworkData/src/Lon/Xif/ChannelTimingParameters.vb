Imports Braretix.Shared.v1

Namespace Lon.Xif

''' <summary>
''' ChannelTimingParamerters descriptes all the possible Timing Parameters that can be defines for a channelfile.
''' </summary>
''' <remarks></remarks>
Public Enum ChannelTimingParameters
    ''' <summary>
    ''' Receive Start Delay defines the delay from the beginning of the preamble at which time the protocol processor enables the receiver to begin receiving a message, expressed in units of 8 clock cycles of the protocol processor clock.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.ReceiveStartDelay, "Receive Start Delay", GetType(UInteger), 0, 4294967295, 90)>
    ReceiveStartDelay = 0

    ''' <summary>
    ''' Receive End Delay is the period a receiver remains active after the end of the received message, expressed in units of 8 clock cycles of the protocol processor clock.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.ReceiveEndDelay, "Receive End Delay", GetType(UInteger), 0, 4294967295, 0)>
    ReceiveEndDelay = 1

    ''' <summary>
    ''' Indeterminate Time is the longest time between the beginning of a preamble to the detection of the start of the packet, expressed in units of 8 clock cycles of the protocol processor clock.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.IndeterminateTime, "Indeterminate Time", GetType(UInteger), 0, 4294967295, 240)>
    IndeterminateTime = 2

    ''' <summary>
    ''' Minimum Interpacket Time is the minimum time between packets, expressed in units of 8 clock cycles of the protocol processor clock.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.MinimumInterpacketTime, "Minimum Interpacket Time", GetType(UInteger), 0, 4294967295, 0)>
    MinimumInterpacketTime = 3

    ''' <summary>
    ''' Preamble Length equals the number of bytes of preamble transmitted at the beginning of each packet by the protocol processor <b>minus one</b>.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.PreambleLength, "Preamble Length", GetType(UInteger), 0, 4294967295, 0)>
    PreambleLength = 4

    ''' <summary>
    ''' Turnaround Time is the transceiver turnaround time, in units of 8 clock cycles of the protocol processor clock.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.TurnaroundTime, "Turnaround Time", GetType(UInteger), 0, 4294967295, 0)>
    TurnaroundTime = 5

    ''' <summary>
    ''' Missed Preamble Time is the longest time that the transceiver may wait after the time that hardware estimates it will receive the start of the packet so that a missed packet may be detected, expressed in units of 8 clock cycles of the protocol processor clock.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.MissedPreambleTime, "Missed Preamble Time", GetType(UInteger), 0, 4294967295, 40)>
    MissedPreambleTime = 6

    ''' <summary>
    ''' Packet Qualification Time is the longest time that the transceiver will allow the software to confirm that the packet is valid when the timing is determined by raw data, expressed in units of 8 clock cycles plus the corresponding number of additional bit times set with field 3.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.PacketQualificationTime, "Packet Qualification Time", GetType(UInteger), 0, 4294967295, 40)>
    PacketQualificationTime = 7

    ''' <summary>
    ''' Timing Values Overridable With Raw Data is a boolean value indicating whether the above timing fields 0-7 may be overridden by raw data in either a DRVR or device resource file defined timing section.
    ''' </summary>
    ''' <remarks></remarks>
    <BooleanValue(ChannelTimingParameters.TimingValuesOverridableWithRawData, "Timing Values Overridable With RawData", "Otherwise", "If Raw Data Overrides", True)>
    TimingValuesOverridableWithRawData = 8

    ''' <summary>
    ''' Raw Data Clock Rate defines the raw data clock rate for the protocol processor using the constraints of field 6 in table 10.1
    ''' </summary>
    ''' <remarks></remarks>
    <LinkType(ChannelTimingParameters.RawDataClockRate, "Raw Data Clock Rate", GetType(ProtocolProcessorClockRate), ProtocolProcessorClockRate.Item10MHz)>
    RawDataClockRate = 9

    ''' <summary>
    ''' Communications Raw Data Bytes One is the value of the first raw data byte for setting network communications parameters.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.CommunicationsRawDataBytesOne, "Communications Raw Data Bytes One", GetType(UInteger), 0, 4294967295, 22)>
    CommunicationsRawDataBytesOne = 10

    ''' <summary>
    ''' Communications Raw Data Bytes Two: second raw data byte for setting network communication parameters.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.CommunicationsRawDataBytesTwo, "Communications Raw Data Bytes Two", GetType(UInteger), 0, 4294967295, 9)>
    CommunicationsRawDataBytesTwo = 11

    ''' <summary>
    ''' Communications Raw Data Bytes Three: third raw data byte for setting network communications parameters.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.CommunicationsRawDataBytesThree, "Communications Raw Data Bytes Three", GetType(UInteger), 0, 4294967295, 26)>
    CommunicationsRawDataBytesThree = 12

    ''' <summary>
    ''' Communications Raw Data Bytes Four: fourth raw data byte for setting network communications parameters.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.CommunicationsRawDataBytesFour, "Communications Raw Data Bytes Four", GetType(UInteger), 0, 4294967295, 43)>
    CommunicationsRawDataBytesFour = 13

    ''' <summary>
    ''' Communications Raw Data Bytes Five: fifth raw data byte for setting network communications parameters. 
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelTimingParameters.CommunicationsRawDataBytesFive, "Communications Raw Data Bytes Five", GetType(UInteger), 0, 4294967295, 44)>
    CommunicationsRawDataBytesFive = 14

End Enum
End Namespace
