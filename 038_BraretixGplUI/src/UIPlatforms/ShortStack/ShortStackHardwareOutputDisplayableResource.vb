Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ShortStack
    ''' <summary>
    ''' The tree node of a ShortStack hardware output. The resource manager and the resource groups
    ''' create it for every ShortStackHardwareOutputResource; it shows and saves the output as any
    ''' ShortStack resource does.
    ''' </summary>
    Public Class ShortStackHardwareOutputDisplayableResource
        Inherits ShortStackDisplayableResource

#Region "Constructor"

        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, resource As AdvancedConfigurableResource)
            MyBase.New(parent, resource)
        End Sub

#End Region

    End Class
End Namespace
