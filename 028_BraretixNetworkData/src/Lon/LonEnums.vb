Namespace Lon

    ''' <summary>
    ''' State of a LON device, as read from the device or from the server's referential
    ''' (configured devices report 4, the LonTalk "configured" node state).
    ''' </summary>
    Public Enum DeviceState
        Undefined = 0
        CannotCommunicateWithDevice = 1
        Unconfigured = 2
        Applicationless = 3
        Configured = 4
        DeviceConfigured = 4
        Online = 4
        Offline = 6
        OfflineWithImage = 12
        ' Guessed value (no file settles it): a state none of the others is.
        Disabled = 5
    End Enum

    ''' <summary>
    ''' Optional features an object server may support.
    ''' </summary>
    Public Enum ServerFeature
        NetworkVariableChangeName
        NetworkVariableChangeType
        NetworkVariableChangeNonStandardType
        NetworkVariableChangeTypeOffline
        NetworkVariableChangeFormat
        ConfigurationPropertyChangeFormat
        Transactions
        MultipleThreadOperations
        WriteEEPROM
        NetworkImage
        MultipleResponseMode
        DeviceStateChangeEvent
        BACKGROUND_TASK
    End Enum

    ''' <summary>
    ''' Flags of a configuration property, as declared in a device interface.
    ''' </summary>
    <Flags()>
    Public Enum ConfigurationPropertyFlags
        None = 0
        Constant = 1
        IsReadOnly = 2
    End Enum

    ''' <summary>
    ''' What a data entity copies into another one.
    ''' </summary>
    <Flags()>
    Public Enum DataEntityCopyOptions
        [Default] = 0
        CopyValue = 1
        CopyRawValue = 2
        ChangeFormat = 4
        ChangeFormatPermanent = 8
        ChangeType = 16
        ResetCustomLimits = 32
        RefreshSourceValueBefore = 64
        SaveAfter = 128
        ' The same flags under the names the REST data objects use.
        RawFormat = ChangeFormat
        CopyFormat = ChangeFormatPermanent
        CopyRootFieldLimits = ResetCustomLimits
        Refresh = RefreshSourceValueBefore
        Value = CopyValue
        RawValue = CopyRawValue
        Save = SaveAfter
    End Enum

    Public Enum ExplicitMessageType
        Read
        Write
        Invoke
    End Enum

    ''' <summary>
    ''' LonTalk message codes used by the application.
    ''' </summary>
    Public Enum ExplicitMessageCode
        SetDeviceMode = &H6C
        NetworkVariableFetchRequest = &H73
        ' The debug message code of the NeuronChip debugger and tasks (DebugMessageCode = 44,
        ' ShortStackExplicitMessageCode.StartDebugging).
        DebugService = 44
        ' Resets a persistent value of the application to its default (data: its index and three
        ' zero bytes). Guessed value: no file settles it.
        NmObjectDefault = &H2F
    End Enum

    Public Enum ExplicitMessageServiceType
        Acknowledged
        Unacknowledged
        RequestResponse
    End Enum

    ''' <summary>
    ''' LonTalk service of a network variable connection.
    ''' </summary>
    Public Enum NetworkVariableLinkServiceType
        Acknowledged = 0
        UnacknowledgedRepeated = 1
        Unacknowledged = 2
    End Enum

    Public Enum NetworkVariableLinkDirection
        Source
        Destination
    End Enum

    Public Enum ConfigurationPropertyParentType
        Node
        LonMarkObject
        NetworkVariable
    End Enum

End Namespace
