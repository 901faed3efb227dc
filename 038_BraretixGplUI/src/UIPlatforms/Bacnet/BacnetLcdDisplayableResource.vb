' Wraps an LCD screen resource so that change tracking on the displayable resource also drives the
' resource's own change tracking. The resource's InitChanges and Cancel run before the base class
' does its work, while its Save runs only after the base SaveChanges has finished.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinStatusBar


Namespace UIPlatforms.Bacnet
    Public Class BacnetLcdDisplayableResource
        Inherits BacnetDisplayableResource

        Private m_Resource As BacnetLcdScreenResource

        Public Sub New(parent As IDisplayableObject, resource As BacnetLcdScreenResource)

            MyBase.New(parent, resource)

            m_Resource = resource

        End Sub


        Public Overrides Sub InitChanges(recursive As Boolean)
            DirectCast(Resource, BacnetLcdScreenResource).InitChanges()

            MyBase.InitChanges(recursive)

        End Sub

        ''' <summary>
        ''' The base save comes first, so the LCD resource commits its state only after the base
        ''' class has saved its own part.
        ''' </summary>
        Public Overrides Sub SaveChanges(recursive As Boolean)
            MyBase.SaveChanges(recursive)

            DirectCast(Resource, BacnetLcdScreenResource).Save()
        End Sub

        Public Overrides Sub CancelChanges(recursive As Boolean)
            DirectCast(Resource, BacnetLcdScreenResource).Cancel()

            MyBase.CancelChanges(recursive)
        End Sub
    End Class

End Namespace
