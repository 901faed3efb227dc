' Flag bits; Both is 3, the two directions combined with Or.
Namespace Configuration
<Flags()>
Public Enum SynchronizationDirection

    None = 0
    DownloadToDevice = 2 ^ 0
    UploadFromDevice = 2 ^ 1
    Both = DownloadToDevice Or UploadFromDevice

End Enum
End Namespace
