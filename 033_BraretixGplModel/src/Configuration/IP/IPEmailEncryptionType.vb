Namespace Configuration.IP

    ''' <summary>
    ''' Values are implicit (None = 0, SSL = 1, TLS = 2, Starttls = 3); reordering changes them.
    ''' </summary>
    Public Enum IPEmailEncryptionType

        None
        SSL
        TLS
        Starttls

    End Enum

End Namespace
