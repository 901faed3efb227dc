' Enumerates the transceiver parameters, numbered 0 to 11 in declaration order, and describes each
' one with an attribute. Most use LinkTypeRange with a label, the UInt32 type, bounds from 0 to
' UInt32.MaxValue and a trailing number; one uses BooleanValue with two texts. Reordering the
' members changes the number each parameter has.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of the transceiver parameter
    ''' </summary>
    Public Enum TransceiverParameters
        ''' <summary>
        ''' The trailing 78125 differs from the 0 that most members carry; it equals 1,250,000 / 16,
        ''' the same step that TransceiverInterfaceRate labels 78.1.
        ''' </summary>
        <LinkTypeRange(TransceiverParameters.ChannelBitRate, "Channel Bit Rate", GetType(UInt32), 0, UInt32.MaxValue, 78125L)> ChannelBitRate
        <LinkTypeRange(TransceiverParameters.SpecialPurposeModeAlternateChannelBitRate, "Special Purpose Mode Alternate Channel Bit Rate", GetType(UInt32), 0, UInt32.MaxValue, 0)> SpecialPurposeModeAlternateChannelBitRate
        ''' <summary>
        ''' Unlike its neighbours, this member takes BooleanValue. Its label reads Standard
        ''' Transceiver Type rather than naming the preamble, so anything that shows or matches by
        ''' label sees that text.
        ''' </summary>
        <BooleanValue(TransceiverParameters.SpecialPurposeModeTransceiverControlPreamble, "Standard Transceiver Type", "Otherwise", "If the transceiver controls the preamble", False)> SpecialPurposeModeTransceiverControlPreamble
        <LinkTypeRange(TransceiverParameters.SpecialPurposeModeWakeUpPinDirection, "Special Purpose Mode Wake Up Pin Direction", GetType(UInt32), 0, UInt32.MaxValue, 0)> SpecialPurposeModeWakeUpPinDirection
        <LinkTypeRange(TransceiverParameters.SpecialPurposeModeGeneralPurposeDataOverridable, "Special Purpose Mode General Purpose Data Overridable", GetType(UInt32), 0, UInt32.MaxValue, 0)> SpecialPurposeModeGeneralPurposeDataOverridable
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeOne, "General Purpose Data For Special Purpose Mode One", GetType(UInt32), 0, UInt32.MaxValue, 0)> GeneralPurposeDataForSpecialPurposeModeOne
        ''' <summary>
        ''' Mode Two is the only general-purpose data entry whose trailing number is 252 instead of
        ''' 0.
        ''' </summary>
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeTwo, "General Purpose Data For Special Purpose Mode Two", GetType(UInt32), 0, UInt32.MaxValue, 252)> GeneralPurposeDataForSpecialPurposeModeTwo
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeThree, "General Purpose Data For Special Purpose Mode Three", GetType(UInt32), 0, UInt32.MaxValue, 0)> GeneralPurposeDataForSpecialPurposeModeThree
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeFour, "General Purpose Data For Special Purpose Mode Four", GetType(UInt32), 0, UInt32.MaxValue, 0)> GeneralPurposeDataForSpecialPurposeModeFour
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeFive, "General Purpose Data For Special Purpose Mode Five", GetType(UInt32), 0, UInt32.MaxValue, 0)> GeneralPurposeDataForSpecialPurposeModeFive
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeSix, "General Purpose Data For Special Purpose Mode Six", GetType(UInt32), 0, UInt32.MaxValue, 0)> GeneralPurposeDataForSpecialPurposeModeSix
        ''' <summary>
        ''' The member is spelled ...ModeSevent while its label reads ...Mode Seven, so references
        ''' in code must use the member spelling.
        ''' </summary>
        <LinkTypeRange(TransceiverParameters.GeneralPurposeDataForSpecialPurposeModeSevent, "General Purpose Data For Special Purpose Mode Seven", GetType(UInt32), 0, UInt32.MaxValue, 0)> GeneralPurposeDataForSpecialPurposeModeSevent
    End Enum
End Namespace
