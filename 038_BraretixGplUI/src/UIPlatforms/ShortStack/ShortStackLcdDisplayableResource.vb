' Presents an LCD screen resource as a displayable ShortStack resource and ties the screen's own
' edit state to the base class's edit cycle. InitChanges and CancelChanges act on the screen
' before calling the base, while SaveChanges runs the base first and then saves the screen.
Imports Braretix.Shared
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.Formats
Imports Braretix.Network.Win.ObjectTree


Namespace UIPlatforms.ShortStack
    Public Class ShortStackLcdDisplayableResource
        Inherits ShortStackDisplayableResource
        Private m_Resource As ShortStackLcdScreenResource
        Public Sub New(parent As IDisplayableObject,resource As ShortStackLcdScreenResource)
            MyBase.New(parent,resource)
            m_Resource = resource
        End Sub

        Public Overrides Sub InitChanges(recursive As Boolean)
            ' CType throws InvalidCastException if Resource is not a ShortStackLcdScreenResource.
            CType(Me.Resource, ShortStackLcdScreenResource).InitChanges()

            MyBase.InitChanges(recursive)
        End Sub

        Public Overrides Sub SaveChanges(recursive As Boolean)
            MyBase.SaveChanges(recursive)
            CType(Me.Resource, ShortStackLcdScreenResource).Save()
        End Sub

        Public Overrides Sub CancelChanges(recursive As Boolean)
            CType(Me.Resource, ShortStackLcdScreenResource).Cancel()

            MyBase.CancelChanges(recursive)
        End Sub

    End Class
End Namespace
