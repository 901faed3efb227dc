' Carries SmartVue favorites over when a SmartVue module resource is converted between ShortStack
' and Bacnet. ConvertFavorites checks the pair of types and calls one of two mirror routines. Each
' routine builds a target-platform favorite for every source-platform favorite found in the
' unsupported groups and swaps it into the old favorite's group. It then moves the target's
' favorites from the unsupported groups into the regular groups.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility
    Public Class SmartVueFavoriteConverter
        Inherits FavoriteConverter

#Region "FavoriteConverter override"

        Public Overrides Sub ConvertFavorites(fromResource As AdvancedConfigurableResource, toResource As AdvancedConfigurableResource)

            ' A missing toResource or resource manager ends the call quietly before any type
            ' check, so the unsupported-pair exception can only be thrown when a manager exists.
            Dim resourceManager = toResource?.ResourceManager
            If resourceManager Is Nothing Then
                Return
            End If

            Select Case True
                Case TypeOf fromResource Is Configuration.ShortStack.ShortStackSmartVueModuleResource AndAlso TypeOf toResource Is Configuration.Bacnet.BacnetSmartVueModuleResource
                    ConvertSmartVueFavoritesFromShortStackToBacnet(CType(fromResource, Configuration.ShortStack.ShortStackSmartVueModuleResource), CType(toResource, Configuration.Bacnet.BacnetSmartVueModuleResource), resourceManager)
                Case TypeOf fromResource Is Configuration.Bacnet.BacnetSmartVueModuleResource AndAlso TypeOf toResource Is Configuration.ShortStack.ShortStackSmartVueModuleResource
                    ConvertSmartVueFavoritesFromBacnetToShortStack(CType(fromResource, Configuration.Bacnet.BacnetSmartVueModuleResource), CType(toResource, Configuration.ShortStack.ShortStackSmartVueModuleResource), resourceManager)
                Case Else
                    Throw New Exception(String.Format("Unsupported resource favorites conversion from {0} to {1}", fromResource.GetType().FullName, toResource.GetType().FullName))
            End Select

        End Sub

#End Region

#Region "Private"

        Private Sub ConvertSmartVueFavoritesFromShortStackToBacnet(fromResource As Configuration.ShortStack.ShortStackSmartVueModuleResource, toResource As Configuration.Bacnet.BacnetSmartVueModuleResource, resourceManager As ResourceManager)

            ' ToList builds the whole list before ReplaceFavorite changes groups inside the loop;
            ' OfType drops favorites of other kinds, which are left as they are.
            For Each favorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(fromResource, resourceManager.Favorites.UnsupportedGroups).OfType(Of Configuration.ShortStack.SmartVueFavorite)().ToList()
                ' Only the ModuleObjectType value carries over to the new favorite, which is saved
                ' before it takes the old one's place in the same group.
                Dim newFavorite = New Configuration.Bacnet.SmartVueFavorite(toResource, favorite.ModuleObjectType.Value)
                newFavorite.Save()
                favorite.Group.ReplaceFavorite(favorite, newFavorite)
            Next

            ' Called once, after every replacement is done, with the target resource, the
            ' unsupported groups and the regular groups.
            resourceManager.Favorites.MoveAllTheFavorites(toResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)

        End Sub

        Private Sub ConvertSmartVueFavoritesFromBacnetToShortStack(fromResource As Configuration.Bacnet.BacnetSmartVueModuleResource, toResource As Configuration.ShortStack.ShortStackSmartVueModuleResource, resourceManager As ResourceManager)

            ' Same steps as the ShortStack-to-Bacnet routine, with the platforms swapped.
            For Each favorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(fromResource, resourceManager.Favorites.UnsupportedGroups).OfType(Of Configuration.Bacnet.SmartVueFavorite)().ToList()
                Dim newFavorite = New Configuration.ShortStack.SmartVueFavorite(toResource, favorite.ModuleObjectType.Value)
                newFavorite.Save()
                favorite.Group.ReplaceFavorite(favorite, newFavorite)
            Next

            resourceManager.Favorites.MoveAllTheFavorites(toResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)

        End Sub

#End Region

    End Class
End Namespace
