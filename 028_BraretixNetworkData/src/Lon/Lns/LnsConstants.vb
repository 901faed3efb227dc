' Numeric constants for device memory and the object server. The memory action bits and the object
' server option bits are Flags enums whose members combine with Or. The four memory address bases,
' numbered 0 to 3, are single exclusive choices.
Namespace Lon.Lns

#Region "Enums"

    ''' <summary>
    ''' Device Memory Action Type
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()>
    Public Enum DeviceMemoryActions
        NoAction = 0
        RecalculateBothCheckSums = &H1
        RecalculateConfigurationCheckSum = &H4
        Reset = &H8
        ''' <summary>
        ''' 1 Or 8 gives 9, so testing this value with And against either the checksum bit or Reset
        ''' gives a nonzero result.
        ''' </summary>
        RecalculateBothCheckSumsReset = RecalculateBothCheckSums Or Reset
        ''' <summary>
        ''' 4 Or 8 gives 12, which pairs the configuration checksum bit with Reset.
        ''' </summary>
        RecalculateConfigurationCheckSumReset = RecalculateConfigurationCheckSum Or Reset
    End Enum

    ''' <summary>
    ''' Device Memory Structure.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DeviceMemoryStructure
        [AbsoluteAddress] = 0
        [AddressRelativeToReadOnly] = 1
        [AddressRelativeToConfiguration] = 2
        [AddressRelativeToStatistics] = 3
    End Enum

    ''' <summary>
    ''' Object Server Flags.
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()>
    Public Enum ObjectServerFlags
        StringUpdate = 1
        ConnectionUpdatesOnLine = 2
        UseTCP = &H10
        UseNSI = &H20
        DirectCallback = &H400
        ManualNsdUpgrade = &H800
    End Enum

#End Region

End Namespace
