' Gives the transceiver interface types the explicit codes 0, 1, 2 and 5, each with a label
' string; 3 and 4 have no named member.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of transceiver type
    ''' </summary>
    Public Enum TransceiverInterfaceType
        <DisplayName(TransceiverInterfaceType.NotSpecified, "Not Specified")> NotSpecified = 0
        <DisplayName(TransceiverInterfaceType.SingleEnded, "Single Ended")> SingleEnded = 1
        <DisplayName(TransceiverInterfaceType.SpecialPurpose, "Special Purpose")> SpecialPurpose = 2
        <DisplayName(TransceiverInterfaceType.Differential, "Differential")> Differential = 5
    End Enum
End Namespace
