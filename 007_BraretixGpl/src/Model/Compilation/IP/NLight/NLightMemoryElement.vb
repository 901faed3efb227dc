' Assigns numbers to memory elements for three object kinds: device, profile and channel. Each
' kind has a block of twelve consecutive values that starts at an explicit base.
Namespace Model.Compilation.IP.NLight
    Public Enum NLightMemoryElement
        ''' <summary>
        ''' Members without a value take the previous value plus one, so the device block runs from
        ''' 228 to 239. It ends just below the profile base of 240.
        ''' </summary>
        NLightDeviceObjectValue = 228

        'Local Object
        NLightDeviceObjectEventState
        NLightDeviceObjectStatusFlags
        NLightDeviceObjectReliability
        NLightDeviceObjectUpdateReceived
        NLightDeviceObjectTriggerBroadcast

        'Backup
        NLightDeviceObjectAlarmValue
        NLightDeviceObjectEventAlgorithmInhibit
        NLightDeviceObjectChangeOfStateCount
        NLightDeviceObjectElapsedActiveTime
        NLightDeviceObjectResetChangeOfStateCount
        NLightDeviceObjectResetElapsedActiveTime

        ''' <summary>
        ''' The profile block spans 240 to 251. Inserting or reordering a member shifts every later
        ''' value in its block.
        ''' </summary>
        NLightProfileObjectValue = 240
        'Local Object
        NLightProfileObjectEventState
        NLightProfileObjectStatusFlags
        NLightProfileObjectReliability
        NLightProfileObjectUpdateReceived
        NLightProfileObjectTriggerBroadcast

        'Backup
        NLightProfileObjectAlarmValue
        NLightProfileObjectEventAlgorithmInhibit
        NLightProfileObjectChangeOfStateCount
        NLightProfileObjectElapsedActiveTime
        NLightProfileObjectResetChangeOfStateCount
        NLightProfileObjectResetElapsedActiveTime

        ''' <summary>
        ''' The channel block spans 283 to 294, so values 252 to 282 are not used by this enum.
        ''' ResetElapsedActiveTime is 294.
        ''' </summary>
        NLightChannelObjectValue = 283
        'Local Object
        NLightChannelObjectEventState
        NLightChannelObjectStatusFlags
        NLightChannelObjectReliability
        NLightChannelObjectUpdateReceived
        NLightChannelObjectTriggerBroadcast

        'Backup
        NLightChannelObjectAlarmValue
        NLightChannelObjectEventAlgorithmInhibit
        NLightChannelObjectChangeOfStateCount
        NLightChannelObjectElapsedActiveTime
        NLightChannelObjectResetChangeOfStateCount
        NLightChannelObjectResetElapsedActiveTime

    End Enum
End Namespace
