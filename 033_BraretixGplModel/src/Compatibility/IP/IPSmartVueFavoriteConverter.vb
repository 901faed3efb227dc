' Moves SmartVue favorites between an IP SmartVue module resource and a ShortStack or Bacnet
' SmartVue module resource, in either direction. ConvertFavorites checks the pair of concrete
' types and passes both resources, plus the ResourceManager taken from the target, to one of four
' private routines. Converting into IP maps each per-input favorite of the old module to the IP
' module's matching input resource. Converting out of IP gathers the IP object resources for four
' input types and recreates their favorites on the single target module. Every routine reads
' favorites from the unsupported groups, replaces them in their group, then moves the target's
' favorites back into the regular groups.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Compatibility.IP
''' <summary>
''' Class to handle the specific SmartVue favorite conversions to and from IP modules
''' </summary>
Public Class IPSmartVueFavoriteConverter
    Inherits SmartVueFavoriteConverter

#Region "Methods"
    ''' <summary>
    ''' Converts the favorites between the two specified resources
    ''' </summary>
    ''' <param name="fromResource">The resource containing the favorites to convert</param>
    ''' <param name="toResource">The resource on which to add the favorites</param>
    Public Overrides Sub ConvertFavorites(ByVal fromResource As AdvancedConfigurableResource, ByVal toResource As AdvancedConfigurableResource)
        ' The CType throws if the target is not a ResourceUsageInfo; a Nothing target gives
        ' Nothing, and the null-conditional then gives a Nothing manager.
        Dim resourceManager As ResourceManager = CType(toResource, ResourceUsageInfo)?.ResourceManager

        ' Without a manager there are no favorite collections to edit, so the call ends quietly
        ' instead of reaching the unsupported-pair exception.
        If (resourceManager Is Nothing) Then
            Return
        End If

        ' Select Case True runs the first Case whose condition is True, and both source and target
        ' types must match; for example, ShortStack to Bacnet matches no Case and falls to Case
        ' Else.
        Select Case True
            Case TypeOf fromResource Is Configuration.ShortStack.ShortStackSmartVueModuleResource AndAlso
                    TypeOf toResource Is Configuration.IP.IPSmartVueModuleResource
                ConvertSmartVueFavoritesFromShortStackToIP(CType(fromResource, Configuration.ShortStack.ShortStackSmartVueModuleResource), CType(toResource, Configuration.IP.IPSmartVueModuleResource), resourceManager)
            Case TypeOf fromResource Is Configuration.Bacnet.BacnetSmartVueModuleResource AndAlso
                    TypeOf toResource Is Configuration.IP.IPSmartVueModuleResource
                ConvertSmartVueFavoritesFromBacnetToIP(CType(fromResource, Configuration.Bacnet.BacnetSmartVueModuleResource), CType(toResource, Configuration.IP.IPSmartVueModuleResource), resourceManager)
            Case TypeOf fromResource Is Configuration.IP.IPSmartVueModuleResource AndAlso
                    TypeOf toResource Is Configuration.ShortStack.ShortStackSmartVueModuleResource
                ConvertSmartVueFavoritesFromIPToShortStack(CType(fromResource, Configuration.IP.IPSmartVueModuleResource), CType(toResource, Configuration.ShortStack.ShortStackSmartVueModuleResource), resourceManager)
            Case TypeOf fromResource Is Configuration.IP.IPSmartVueModuleResource AndAlso
                    TypeOf toResource Is Configuration.Bacnet.BacnetSmartVueModuleResource
                ConvertSmartVueFavoritesFromIPToBacnet(CType(fromResource, Configuration.IP.IPSmartVueModuleResource), CType(toResource, Configuration.Bacnet.BacnetSmartVueModuleResource), resourceManager)
            Case Else
                Throw New Exception($"Unsupported resource favorites conversion from {fromResource.GetType().FullName} to {toResource.GetType().FullName}")
        End Select
    End Sub

    Private Sub ConvertSmartVueFavoritesFromShortStackToIP(ByVal fromResource As Configuration.ShortStack.ShortStackSmartVueModuleResource, ByVal toResource As Configuration.IP.IPSmartVueModuleResource, ByVal resourceManager As ResourceManager)
        ' OfType keeps only ShortStack SmartVue favorites, and ToList fixes the list before the
        ' loop so the group edits below act on a snapshot.
        For Each favorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(fromResource, resourceManager.Favorites.UnsupportedGroups).OfType(Of Configuration.ShortStack.SmartVueFavorite).ToList()
            ' The favorite's ModuleObjectType selects the IP input resource; when the IP module
            ' has none for that type, the favorite stays where it was in the unsupported groups.
            Dim replacementResource = toResource.GetInputResource(favorite.ModuleObjectType.Value, False)
            If replacementResource IsNot Nothing Then
                Dim replacementFavorite = New Favorite(replacementResource)
                ' The new favorite is saved before it takes the old one's place in the group.
                CType(replacementFavorite, [Shared].Properties.Component).Save()
                CType(favorite, Favorite).Group.ReplaceFavorite(CType(favorite, Favorite), replacementFavorite)
                ' Runs once per converted favorite, bringing every favorite of that input resource
                ' out of the unsupported groups into the regular groups.
                resourceManager.Favorites.MoveAllTheFavorites(replacementResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)
            End If
        Next
    End Sub

    Private Sub ConvertSmartVueFavoritesFromBacnetToIP(ByVal fromResource As Configuration.Bacnet.BacnetSmartVueModuleResource, ByVal toResource As Configuration.IP.IPSmartVueModuleResource, ByVal resourceManager As ResourceManager)
        ' Same steps as the ShortStack routine, but OfType keeps only Bacnet SmartVue favorites.
        For Each favorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(fromResource, resourceManager.Favorites.UnsupportedGroups).OfType(Of Configuration.Bacnet.SmartVueFavorite).ToList()
            Dim replacementResource = toResource.GetInputResource(favorite.ModuleObjectType.Value, False)
            If replacementResource IsNot Nothing Then
                Dim replacementFavorite = New Favorite(replacementResource)
                CType(replacementFavorite, [Shared].Properties.Component).Save()
                CType(favorite, Favorite).Group.ReplaceFavorite(CType(favorite, Favorite), replacementFavorite)
                resourceManager.Favorites.MoveAllTheFavorites(replacementResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)
            End If
        Next
    End Sub

    Private Sub ConvertSmartVueFavoritesFromIPToShortStack(ByVal fromResource As Configuration.IP.IPSmartVueModuleResource, ByVal toResource As Configuration.ShortStack.ShortStackSmartVueModuleResource, ByVal resourceManager As ResourceManager)
        ' The favorites to convert hang on the IP object resources found among the unsupported
        ' resources, not on the IP module itself.
        For Each resource In GetBacnetIPSmartVueModuleObjectResources(resourceManager.UnsupportedResources, fromResource)
            For Each ipFavorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(resource, resourceManager.Favorites.UnsupportedGroups)
                ' The new favorite points at the whole target module and carries the object's
                ' input type, so several IP objects collapse onto one module distinguished by
                ' input type.
                Dim shortStackFavorite As Favorite = New Configuration.ShortStack.SmartVueFavorite(toResource, resource.InputType.Value)
                CType(shortStackFavorite, [Shared].Properties.Component).Save()
                ipFavorite.Group.ReplaceFavorite(ipFavorite, shortStackFavorite)
            Next
        Next
        ' One move after all replacements is enough because every new favorite refers to the same
        ' target module.
        resourceManager.Favorites.MoveAllTheFavorites(toResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)
    End Sub

    Private Sub ConvertSmartVueFavoritesFromIPToBacnet(ByVal fromResource As Configuration.IP.IPSmartVueModuleResource, ByVal toResource As Configuration.Bacnet.BacnetSmartVueModuleResource, ByVal resourceManager As ResourceManager)
        For Each resource In GetBacnetIPSmartVueModuleObjectResources(resourceManager.UnsupportedResources, fromResource)
            For Each ipFavorite In resourceManager.Favorites.GetAllTheFavoritesFromResource(resource, resourceManager.Favorites.UnsupportedGroups)
                Dim BacnetFavorite As Favorite = New Configuration.Bacnet.SmartVueFavorite(toResource, resource.InputType.Value)
                CType(BacnetFavorite, [Shared].Properties.Component).Save()
                ipFavorite.Group.ReplaceFavorite(ipFavorite, BacnetFavorite)
            Next
        Next
        resourceManager.Favorites.MoveAllTheFavorites(toResource, resourceManager.Favorites.UnsupportedGroups, resourceManager.Favorites.Groups)
    End Sub

    ''' <summary>
    ''' Keeps the IP SmartVue object resources whose Index equals the module's input index for space
    ''' temperature, light, humidity or CO2, so objects for any other input type are never
    ''' converted; an object whose Index matches none of the four is dropped.
    ''' </summary>
    Private Function GetBacnetIPSmartVueModuleObjectResources(ByVal resources As List(Of ResourceUsageInfo), ByVal resource As Configuration.IP.IPSmartVueModuleResource) As List(Of Configuration.IP.BacnetIPSmartVueObjectResource)
        Dim indexesOfResources As Integer() = {
            resource.GetInputResourceIndex(SmartVueInputType.SpaceTemp),
            resource.GetInputResourceIndex(SmartVueInputType.Light),
            resource.GetInputResourceIndex(SmartVueInputType.Humidity),
            resource.GetInputResourceIndex(SmartVueInputType.Co2)
        }

        Return resources.OfType(Of Configuration.IP.BacnetIPSmartVueObjectResource).Where(Function(r) indexesOfResources.Contains(r.Index)).ToList()
    End Function

#End Region

End Class
End Namespace
