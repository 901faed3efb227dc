' Lists processor clock rates as codes 1 to 7, each code doubling the frequency from 625 kHz up to
' 40 MHz; DisplayName gives each rate's shown text.
Option Strict On

Imports Braretix.Shared.Data.Attributes


Namespace Lon.Xif

    ''' <summary>
    ''' Clock Rate used to compute the timing used by the component
    ''' </summary>
    Public Enum ProtocolProcessorClockRate
        ''' <summary>
        ''' Starting at 1 leaves 0 without a named rate, so an unset value matches no member.
        ''' </summary>
        <DisplayName(ProtocolProcessorClockRate.Item625KHz, "625 KHz")>
        Item625KHz = 1

        <DisplayName(ProtocolProcessorClockRate.Item1Dot25MHz, "1.25 MHz")>
        Item1Dot25MHz

        <DisplayName(ProtocolProcessorClockRate.Item2Dot5MHz, "2.5 MHz")>
        Item2Dot5MHz

        <DisplayName(ProtocolProcessorClockRate.Item5MHz, "5 MHz")>
        Item5MHz

        <DisplayName(ProtocolProcessorClockRate.Item10MHz, "10 MHz")>
        Item10MHz

        <DisplayName(ProtocolProcessorClockRate.Item20MHz, "20 MHz")>
        Item20MHz

        <DisplayName(ProtocolProcessorClockRate.Item40MHz, "40 MHz")>
        Item40MHz

    End Enum

End Namespace
