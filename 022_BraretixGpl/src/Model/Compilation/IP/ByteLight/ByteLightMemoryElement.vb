' Numbers the memory elements of a ByteLight group. ByteLightGroup is 198, and each member from
' ByteLightGroupFlag through ByteLightGroupAlarmInhibit adds one to the member before it, so they
' take 199 to 205.
Namespace Model.Compilation.IP.ByteLight
    Public Enum ByteLightMemoryElement
        ByteLightGroup = 198
        ByteLightGroupFlag = ByteLightGroup + 1
        ByteLightGroupEventState = ByteLightGroupFlag + 1
        ByteLightGroupReliability = ByteLightGroupEventState + 1
        ByteLightGroupPriorityOverride = ByteLightGroupReliability + 1
        ByteLightGroupTriggerBroadcast = ByteLightGroupPriorityOverride + 1
        ByteLightGroupAlarmSetpoint = ByteLightGroupTriggerBroadcast + 1
        ByteLightGroupAlarmInhibit = ByteLightGroupAlarmSetpoint + 1
        ''' <summary>
        ''' Steps by 22 instead of 1, giving 205 + 22 = 227.
        ''' </summary>
        ByteLightGroupIndicate = ByteLightGroupAlarmInhibit + 22
    End Enum
End Namespace
