Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Defines the type of operation to perform on a remote object.
    ''' </summary>
    Public Enum IP2NetworkValueRemotePropertyOperation
        Read
        Write
        ''' <summary>
        ''' ReadWrite is its own value and not Read Or Write, since the enum has no Flags attribute.
        ''' </summary>
        ReadWrite
        None
    End Enum
End Namespace
