Namespace UIPlatforms.ShortStack
    ''' <summary>
    ''' Edits several ShortStack property containers at once (a multiple selection in the resource
    ''' tree): the BACnet one, holding the selection's containers for the customization handlers.
    ''' </summary>
    Public Class ShortStackMultiplePropertyContainerConfiguration
        Inherits Bacnet.BacnetMultiplePropertyContainerConfiguration

        Sub New(application As GplApplication)
            MyBase.New(application)
        End Sub
    End Class
End Namespace
