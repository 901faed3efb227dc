' Selects which value of a PID loop object is meant: input 0, setpoint 1, output 2.
Namespace Configuration.IP

    Public Enum IPPidLoopObjectValueType
        Input = 0
        Setpoint = 1
        Output = 2
    End Enum

End Namespace
