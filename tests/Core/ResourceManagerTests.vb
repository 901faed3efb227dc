' Each test builds its own Project with no device platform and calls its ResourceManager directly,
' so no state is shared between tests. The tests cover taking and releasing an index for a block,
' two resources joined by a MutualOwnership relation, a ResourceDynamicResolver whose resources
' are deleted while its list is being read, and a favorite looked up in a group by its resource.
' Resources are added with AddResourceInfo or AcquireResourceIndex before any relation, resolver
' or favorite refers to them.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet

''' <summary>The project's resources (032): an index taken without a device platform, resources that own each other, a resolved list and a group's favorites.</summary>
Public Class ResourceManagerTests

    <Fact>
    Public Sub ABlockTakesAndReleasesAnIndexWhenTheProjectHasNoDevicePlatform()
        Dim project As New Project()
        Dim block As New Shapes.Blocks.InternalConstantNumeric()

        ' The call must return True even though no platform is set; the resource type, the index 2
        ' and the user block are all passed explicitly.
        Assert.True(project.ResourceManager.AcquireResourceIndex(GetType(BacnetAnalogValueResource), 2, block))

        ' After the acquire there is exactly one BacnetAnalogValueResource, at index 2, and its
        ' only user is the block.
        Dim resource = Assert.Single(project.ResourceManager.GetResources(Of BacnetAnalogValueResource)())
        Assert.Equal(2, resource.Index)
        Assert.Same(block, Assert.Single(resource.ResourceUsers).User)

        ' The release passes the same type, index and user as the acquire; once the last user is
        ' gone, not even the list read with True holds the resource.
        project.ResourceManager.ReleaseResourceIndex(GetType(BacnetAnalogValueResource), 2, block)
        Assert.Empty(project.ResourceManager.GetResources(Of BacnetAnalogValueResource)(True))
    End Sub

    <Fact>
    Public Sub TwoResourcesThatOwnEachOtherFollowEachOthersActiveValue()
        Dim project As New Project()
        Dim first As New BacnetAnalogValueResource(0), second As New BacnetAnalogValueResource(1)
        project.ResourceManager.AddResourceInfo(first)
        project.ResourceManager.AddResourceInfo(second)
        ' With MutualOwnership, Active follows in both directions: setting first to True turns
        ' second on, and setting second to False turns first off.
        project.ResourceManager.AddRelation(first, second, ResourceRelationshipType.MutualOwnership)

        first.Active = True
        Assert.True(second.Active)
        second.Active = False
        Assert.False(first.Active)
    End Sub

    <Fact>
    Public Sub ResolvedResourcesAreDeletedWhileTheirListIsRead()
        Dim project As New Project()
        project.ResourceManager.AddResourceInfo(New Configuration.NeuronChip.NeuronChipTimerResource(0))
        project.ResourceManager.AddResourceInfo(New Configuration.NeuronChip.NeuronChipTimerResource(1))
        Dim resolver As New ResourceDynamicResolver(project.ResourceManager)

        ' The loop deletes each resource while it enumerates resolver.Resources, so the test fails
        ' if that deletion disturbs the enumeration. Afterwards both the resolver and the manager
        ' must be empty.
        For Each resource In resolver.Resources
            resource.Delete()
        Next

        Assert.Empty(resolver.Resources)
        Assert.Empty(project.ResourceManager.GetResources(Of Configuration.NeuronChip.NeuronChipTimerResource)(True))
    End Sub

    <Fact>
    Public Sub AGroupFindsTheFavoriteOfAResource()
        Dim project As New Project()
        Dim lamp As New BacnetAnalogValueResource(0), pump As New BacnetAnalogValueResource(1)
        project.ResourceManager.AddResourceInfo(lamp)
        project.ResourceManager.AddResourceInfo(pump)
        Dim group As New FavoriteGroup("Lights")
        project.ResourceManager.Favorites.Groups.Add(group)
        Dim favorite As New Favorite(lamp)
        group.Favorites.Add(favorite)

        ' The group's Favorites is indexed by resource: lamp returns its favorite, and pump, which
        ' has no favorite, returns Nothing rather than throwing.
        Assert.Same(favorite, group.Favorites(lamp))
        Assert.Null(group.Favorites(pump))
    End Sub

End Class
