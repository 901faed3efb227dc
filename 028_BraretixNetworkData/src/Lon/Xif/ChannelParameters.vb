Imports Braretix.Shared.v1

Namespace Lon.Xif

''' <summary>
''' The driver file contains two sections of limited data for each channel (presence detector input). One concerns the transceiver and the other the timing parameters for the transceiver at each data transfer rate. The transceiver section is listed first, followed by the timing table.
''' </summary>
''' <remarks></remarks>
Public Enum ChannelParameters

    ''' <summary>
    ''' Standard Transceiver Type is the standard transceiver type and must be either T (True) or false (F). 
    ''' True indicates that one of the standard transceiver numbers specified in the Standard Transceiver Type ID section below is used. False indicates a custom transceiver type, in which case the first field must be F and field two must be zero.
    ''' </summary>
    ''' <remarks></remarks>
    <BooleanValue(ChannelParameters.StandardTransceiverType, "Standard Transceiver Type", "Custom Transceiver Type", "Standard Transceiver Type", True)>
    StandardTransceiverType = 0

    ''' <summary>
    ''' Standard Transceiver Type ID is set to zero for a custom transceiver type, or may be a value in the range form 1 to 18 to indicate a standard transceiver type.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkType(ChannelParameters.StandardTransceiverTypeId, "Standard Transceiver Type Id", GetType(Xif.StandardTransceiverTypeId), Xif.StandardTransceiverTypeId.TPFT10)>
    StandardTransceiverTypeId = 1

    ''' <summary>
    ''' Reserved. ... must be transmitted as zero on output from a compliant tool and must be ignored on input to a tool (to allow future expansion).
    ''' </summary>
    ''' <remarks></remarks>
    <ConstantValue(ChannelParameters.FieldThreeReserved, 0, "Reserved with value 0")>
    FieldThreeReserved = 2

    ''' <summary>
    ''' Members are zero-based field positions of the transceiver line. This is the fourth field,
    ''' and FieldThreeReserved (2) is the third. The numeric fields here allow 0 to 4294967295,
    ''' which is the full UInteger range. Only PrioritySlotsNumber is narrower, at 0 to 127.
    ''' </summary>
    <LinkType(ChannelParameters.TransceiverInterfaceType, "Transceiver Interface Type", GetType(Xif.TransceiverInterfaceType), Xif.TransceiverInterfaceType.SingleEnded)>
    TransceiverInterfaceType = 3

    ''' <summary>
    ''' Transceiver Interface Rate can be one of:1 for 78kb/s, 2 for 39kb/s, 3 for 156b/s.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkType(ChannelParameters.TransceiverInterfaceRate, "Transceiver Interface Rate", GetType(Xif.TransceiverInterfaceRate), Xif.TransceiverInterfaceRate.Item78Dot1)>
    TransceiverInterfaceRate = 4

    ''' <summary>
    ''' Number of priority slots.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelParameters.PrioritySlotsNumber, "Priority Slots Number", GetType(UInteger), 0, 127, 4)>
    PrioritySlotsNumber = 5

    ''' <summary>
    ''' Minimum clock rate of Protocol Processor.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkType(ChannelParameters.MinimumClockRate, "Minimum Clock Rate", GetType(ProtocolProcessorClockRate), ProtocolProcessorClockRate.Item5MHz)>
    MinimumClockRate = 6

    ''' <summary>
    ''' Average Packet Size.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelParameters.AveragePacketSize, "Average Packet Size", GetType(UInteger), 0, 4294967295, 15)>
    AveragePacketSize = 7

    ''' <summary>
    ''' The protocol processor oscillator accuracy, or its tolerance at room temperature, used to estimate the wake-up time is always expressed in parts per million (PPM) meaning that 200 corresponds to 200 PPM.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelParameters.ProtocolProcessorOscillatorAccuracy, "Protocol Processor Oscillator Accuracy", GetType(UInteger), 0, 4294967295, 200)>
    ProtocolProcessorOscillatorAccuracy = 8


    ''' <summary>
    ''' The oscillator wake-up time is measured in units of actual oscillator cycles.
    ''' </summary>
    ''' <remarks></remarks>
    <LinkTypeRange(ChannelParameters.ProtocolProcessorOscillatoWakeupTime, "Protocol Processor Oscillato Wake Up Time", GetType(UInteger), 0, 4294967295, 0)>
    ProtocolProcessorOscillatoWakeupTime = 9

End Enum
End Namespace
