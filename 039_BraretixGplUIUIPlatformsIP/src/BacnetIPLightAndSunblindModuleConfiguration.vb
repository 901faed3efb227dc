Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' Configuration panel of a light and sunblind module in the resource tree.
''' </summary>
Public Class BacnetIPLightAndSunblindModuleConfiguration
    Inherits PropertyContainerDynamicUI

    Private m_Application As GplApplication
    Public ReadOnly Property Application As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    Sub New(application As GplApplication)
        m_Application = application
    End Sub
End Class
