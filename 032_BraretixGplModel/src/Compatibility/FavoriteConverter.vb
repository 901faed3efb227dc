Namespace Compatibility
''' <summary>
''' Class FavoriteConverter
''' </summary>
Public Class FavoriteConverter

    ''' <summary>
    ''' Convert all the existing favorites to the new version.
    ''' </summary>
    ''' <param name="fromResource">The resource from which we want to move the favorites.</param>
    ''' <param name="toResource">The resource to override the favorites.</param>
    Public Overridable Sub ConvertFavorites(fromResource As Configuration.AdvancedConfigurableResource, toResource As Configuration.AdvancedConfigurableResource)

        ' A null toResource, or one with no ResourceManager, makes the whole conversion a silent
        ' no-op instead of throwing.
        Dim manager = toResource?.ResourceManager

        If (manager IsNot Nothing) Then
            ConvertFavorites(fromResource, toResource, manager)
        End If
    End Sub

    ''' <summary>
    ''' Convert all the existing favorites to the new version.
    ''' </summary>
    ''' <param name="fromResource">The resource from which we want to move the favorites.</param>
    ''' <param name="toResource">The resource to override the favorites.</param>
    ''' <param name="resourceManager">The manager to use.</param>
    Protected Sub ConvertFavorites(fromResource As Configuration.AdvancedConfigurableResource, toResource As Configuration.AdvancedConfigurableResource, resourceManager As Configuration.ResourceManager)
        '' Change the resource of the favorites that are on the "from resource", to the "toResource"
        For Each favorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(fromResource, resourceManager.Favorites.UnsupportedGroups)
            ' Each favorite is repointed and saved one at a time, before the groups are moved,
            ' because MoveAllTheFavorites is given only toResource.
            favorite.Resource.Value = toResource
            favorite.Resource.Save()
        Next
        '' Move the favorites to the new "resource".
        resourceManager.Favorites.MoveAllTheFavorites(toResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)
    End Sub
End Class
End Namespace
