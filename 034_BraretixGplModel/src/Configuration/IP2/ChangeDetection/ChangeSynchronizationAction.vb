Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Defines the action associated with a synchronization request.
    ''' </summary>
    Public Enum ChangeSynchronizationAction
        ''' <summary>
        ''' Writes the source element into the destination element.
        ''' </summary>
        Write

        ''' <summary>
        ''' Reads the source element into the destination element.
        ''' </summary>
        Read

        ''' <summary>
        ''' Imports the source element into the parent tree of the destination element.
        ''' </summary>
        Import
    End Enum
End Namespace
