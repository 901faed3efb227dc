Namespace UIPlatforms.ShortStack

    ''' <summary>
    ''' Base of the ShortStack resources' configuration dialogs.
    ''' </summary>
    Public Class ShortStackResourceConfiguration
        Inherits ResourceConfiguration

    End Class

End Namespace
