Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

''' <summary>
''' Edits several IP property containers at once (a multiple selection in the resource tree).
''' The customization handlers look at PropertyContainers to decide what applies to the whole
''' selection.
''' </summary>
Public Class BacnetIPMultiplePropertyContainerConfiguration
    Inherits PropertyContainerDynamicUI

    Private m_Application As GplApplication
    Public ReadOnly Property Application As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    ''' <summary>
    ''' The containers of the selection; the tree manager fills it.
    ''' </summary>
    Private m_PropertyContainers As New List(Of IObjectPropertyContainer)
    Public ReadOnly Property PropertyContainers As List(Of IObjectPropertyContainer)
        Get
            Return m_PropertyContainers
        End Get
    End Property

    Sub New(application As GplApplication)
        m_Application = application
    End Sub
End Class
