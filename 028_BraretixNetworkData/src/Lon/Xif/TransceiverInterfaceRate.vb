' Lists transceiver interface rates in halving steps from 1.25 Mbps down to 0.6 Kbps, each with a
' label string. No values are given, so members are numbered in declaration order from 0. Value n
' is 1250 Kbps divided by 2^n; for example, 4 gives 78.125, labelled 78.1. Inserting or reordering
' members shifts every later number.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of transciever rate
    ''' </summary>
    Public Enum TransceiverInterfaceRate
        <DisplayName(TransceiverInterfaceRate.Item1Dot25, "1.25 Mbpss")> Item1Dot25
        <DisplayName(TransceiverInterfaceRate.Item625, "625 Kbpss")> Item625
        <DisplayName(TransceiverInterfaceRate.Item312Dot5, "312.5 Kbpss")> Item312Dot5
        <DisplayName(TransceiverInterfaceRate.Item156Dot3, "156.3 Kbpss")> Item156Dot3
        <DisplayName(TransceiverInterfaceRate.Item78Dot1, "78.1 Kbpss")> Item78Dot1
        <DisplayName(TransceiverInterfaceRate.Item39Dot1, "39.1 Kbpss")> Item39Dot1
        <DisplayName(TransceiverInterfaceRate.Item19Dot5, "19.5 Kbpss")> Item19Dot5
        <DisplayName(TransceiverInterfaceRate.Item9Dot8, "9.8 Kbpss")> Item9Dot8
        <DisplayName(TransceiverInterfaceRate.Item4Dot9, "4.9 Kbpss")> Item4Dot9
        <DisplayName(TransceiverInterfaceRate.Item2Dot4, "2.4 Kbpss")> Item2Dot4
        <DisplayName(TransceiverInterfaceRate.Item1Dot2, "1.2 Kbpss")> Item1Dot2
        <DisplayName(TransceiverInterfaceRate.Item0Dot6, "0.6 Kbpss")> Item0Dot6
    End Enum
End Namespace
