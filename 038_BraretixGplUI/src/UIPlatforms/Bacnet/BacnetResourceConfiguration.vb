Namespace UIPlatforms.Bacnet

    ''' <summary>
    ''' Base of the BACnet resources' configuration dialogs.
    ''' </summary>
    Public Class BacnetResourceConfiguration
        Inherits ResourceConfiguration

    End Class

End Namespace
