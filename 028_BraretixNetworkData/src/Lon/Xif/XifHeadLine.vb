' Numbers the header lines in declaration order, from FileDescription = 0 through EndLine = 10,
' and marks the kind of each. A line can be a linked enum type, a constant string, a
' length-limited string or a formatted date.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of xif header line 
    ''' </summary>
    Public Enum XifHeadLine
        <LinkType(XifHeadLine.FileDescription, "File Description", GetType(FileDescription))> FileDescription = 0

        ''' <summary>
        ''' Carries the date format yyyy and a composite format string with one {0} slot.
        ''' </summary>
        <DateTypeWithFormat(XifHeadLine.CopyrightInfo, "Copyright Info", GetType(DateTime), "yyyy", "Copyright Braretix Controls, Inc. {0}")> CopyrightInfo
        <LinkType(XifHeadLine.OptionalCopyrightInfo, "Optional Copyright Info", GetType(OptionalCopyrightInfo))> OptionalCopyrightInfo
        <ConstantStringValue(XifHeadLine.BlankLine, "", "BlankLine")> BlankLine

        ''' <summary>
        ''' ProgramID is a string with length 23.
        ''' </summary>
        <StringValue(XifHeadLine.ProgramID, "Program ID", 23)> ProgramID
        <LinkType(XifHeadLine.DeviceGeneral, "Device General Parameters", GetType(DeviceGeneralParameters))> DeviceGeneral
        <LinkType(XifHeadLine.NeuronProcessor, "Neuron Processor Parameters", GetType(NeuronProcessorParameters))> NeuronProcessor
        <LinkType(XifHeadLine.Channel, "Channel Parameters", GetType(ChannelParameters))> Channel
        <LinkType(XifHeadLine.Transceiver, "Transceiver Parameters", GetType(TransceiverParameters))> Transceiver
        <LinkType(XifHeadLine.ChannelTiming, "Channel Timing Parameters", GetType(ChannelTimingParameters))> ChannelTiming
        ''' <summary>
        ''' EndLine is the last member, value 10, and is the constant string *.
        ''' </summary>
        <ConstantStringValue(XifHeadLine.EndLine, "*", "End Line")> EndLine
    End Enum
End Namespace
