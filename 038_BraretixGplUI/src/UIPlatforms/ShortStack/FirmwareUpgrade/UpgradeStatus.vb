Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ShortStack.FirmwareUpgrade
''' <summary>
''' Status of the device firmware update
''' </summary>
<Flags>
Public Enum UpgradeStatus
    ''' <summary>
    ''' Explicit values 0 to 3.
    ''' </summary>
    Successful = 0
    Warning = 1
    Failed = 2
    AlreadyUpToDate = 3
    Pending = 4
End Enum

End Namespace
