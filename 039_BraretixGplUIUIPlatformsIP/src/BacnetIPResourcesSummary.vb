' Summary grid of an IP resource tree group, shown with the IP dynamic resource viewer. The
' resource types it lists are the base ones plus those reported for the root object by every IP
' platform extension. Each resource wrapper being added is canceled when the optional
' FilterDelegate returns False for its resource.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' Summary grid of a group of the IP resource tree. The platform extensions add the resource
''' types they summarize, and FilterDelegate, when set, keeps only the resources it accepts.
''' </summary>
Public Class BacnetIPResourcesSummary
    Inherits ResourcesSummary

    ''' <summary>
    ''' Predicate on a wrapped resource; when Nothing, every resource is kept.
    ''' </summary>
    Private m_FilterDelegate As Func(Of Object, Boolean)

    Public Sub New(application As GplApplication, rootObject As IDisplayableObject)
        MyBase.New(application, rootObject)
    End Sub

    Public Property FilterDelegate As Func(Of Object, Boolean)
        Get
            Return m_FilterDelegate
        End Get
        Set(value As Func(Of Object, Boolean))
            m_FilterDelegate = value
        End Set
    End Property

    Protected Overrides Function CreateDynamicResourceViewGrid() As Braretix.Gpl.UI.UIPlatforms.ResourceViewers.DynamicResourceViewGrid
        Return New BacnetIPDynamicResourceViewer()
    End Function

    Protected Overrides Sub GetViewableResourceTypes(rootObject As IDisplayableObject, resourceTypes As List(Of Type))
        MyBase.GetViewableResourceTypes(rootObject, resourceTypes)

        ' Only IPUIPlatformExtension instances are asked, and each one appends to the same list
        ' the base method filled.
        For Each extension As IPUIPlatformExtension In Application.UIPlatform.GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
            extension.GetDisplayableObjectSummarizableResourceTypes(rootObject, resourceTypes)
        Next
    End Sub

    Protected Overrides Sub OnResourceWrapperAdding(sender As Object, e As Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceWrapperAddingEventArgs)
        MyBase.OnResourceWrapperAdding(sender, e)

        ' The base handler runs first; the wrapper is then canceled only when a filter is set and
        ' rejects the resource.
        If m_FilterDelegate IsNot Nothing AndAlso Not m_FilterDelegate(e.ResourceWrapper.Resource) Then
            e.Cancel = True
        End If
    End Sub

End Class
