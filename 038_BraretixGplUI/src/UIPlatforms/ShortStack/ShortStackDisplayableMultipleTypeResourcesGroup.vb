' Shows one main resource type plus extra types under a single tree group. The constructor records
' every accepted type and loads the existing resources of the extra types itself. After that, the
' add-resource handler admits a new resource only if its exact runtime type is one of those
' recorded and no displayable in the group already wraps it.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

Namespace UIPlatforms.ShortStack
    Public Class ShortStackDisplayableMultipleTypeResourcesGroup
        Inherits ShortStackDisplayableResourceGroup

#Region "Properties"

        ''' <summary>
        ''' Created on first read of ExtraObjectType, so the property never returns Nothing.
        ''' </summary>
        Private m_ExtraObjectType As List(Of Type) = Nothing

        Public ReadOnly Property ExtraObjectType As List(Of Type)
            Get
                If m_ExtraObjectType Is Nothing Then
                    m_ExtraObjectType = New List(Of Type)()
                End If
                Return m_ExtraObjectType
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, displayName As String, resourceType As Type, resourceManager As ResourceManager, extraTypes As Type())
            MyBase.New(parent, displayName, resourceType, resourceManager)

            ' extraTypes must not be Nothing, because For Each over Nothing throws; an empty array
            ' leaves only the main type accepted.
            For Each t As Type In extraTypes
                ExtraObjectType.Add(t)
            Next

            ' The main type is recorded so the handler accepts new resources of it too, but this
            ' constructor does not load existing ones of that type.
            ExtraObjectType.Add(resourceType)

            For Each t As Type In extraTypes
                For Each res In resourceManager.GetResources(t, True)
                    AddResourceToDisplayableObjects(res)
                Next
            Next
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub OnResourceAdded(sender As Object, e As ResourceEventArgs)
            For Each t As Type In ExtraObjectType
                ' The Is comparison matches exact types only, so a subclass of a listed type is
                ' rejected. The Any check stops a resource that is already shown from being added
                ' twice, and Return ends the loop at the first match.
                If e.Resource.[GetType]() Is t AndAlso (Not DisplayableObjects.OfType(Of DisplayableResource).Any(Function(obj) obj.Resource Is e.Resource)) Then
                    AddResourceToDisplayableObjects(e.Resource)
                    Return
                End If
            Next
        End Sub

#End Region
    End Class
End Namespace
