Namespace Configuration.NeuronChip
    Partial Public Class NeuronChipPid
        ''' <summary>
        ''' Values of the Reversed configuration property (as BACnet's Action: Direct 0, Reverse 1).
        ''' </summary>
        Public Enum PidType
            Direct = 0
            Reversed = 1
        End Enum
    End Class
End Namespace
