Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' This class defines an IP <see cref="DisplayableResourceGroup"/> object
''' </summary>
Public Class IPDisplayableResourceGroup
    Inherits Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceGroup

#Region "Constructors"


    ''' <summary>
    ''' Constructs a new <see cref="IPDisplayableResourceGroup"/> object given a parent <see cref="IDisplayableObject"/>, a display name, a type and a <see cref="resourceManager"/>
    ''' </summary>
    ''' <param name="parent">An <see cref="IDisplayableObject"/> object.</param>
    ''' <param name="displayName">A string representing the displayed name.</param>
    ''' <param name="resourceType">A <see cref="system.type"/> object.</param>
    ''' <param name="resourceManager">A <see cref="resourceManager"/> object.</param>
    Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal resourceType As System.Type, ByVal resourceManager As ResourceManager)
        MyBase.New(parent, displayName, resourceType, resourceManager)
    End Sub

#End Region

#Region "Methods"

    ''' <inheritdoc/>
    Protected Overrides Function CreateDisplayableResource(resource As AdvancedConfigurableResource) As Common.Configuration.ObjectTree.DisplayableResource
        ' Each resource in this group becomes an IPDisplayableResource, so its node gets the
        ' alarm, trend-log and controller-specific badges and ObjectName renaming.
        Return New IPDisplayableResource(Me, resource)
    End Function

#End Region

End Class
