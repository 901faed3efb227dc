Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Defines the SmartSense compilation values type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseCompilationScheduleType

        ''' <summary>
        ''' No schedule subscription, output is always TRUE (ON, Enabled).
        ''' </summary>
        ''' <remarks></remarks>
        None

        ''' <summary>
        ''' Using single setpoint schedule (ON or OFF).
        ''' </summary>
        ''' <remarks></remarks>
        Setpoint

        ''' <summary>
        ''' Using occupancy schedule (ON or OFF).
        ''' </summary>
        ''' <remarks></remarks>
        Occupancy
        ''' <summary>
        ''' Using a calendar (time) schedule.
        ''' </summary>
        Time

    End Enum

End Namespace
