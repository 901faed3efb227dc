Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration

    ''' <summary>
    ''' The <see cref="ResourceTagObserver(Of T)">resource tag observer</see> class provides a mean to capture resource tag related events.
    ''' 
    ''' <typeparam name="T">The tag type to be observed by the observer</typeparam>  
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ResourceTagObserver(Of T As TagComponent)
        Implements IDisposable

        ''' <summary>
        ''' Tags of type T count as added or removed when a whole resource enters or leaves at
        ''' runtime, when its tag collection is replaced, or when a tag is inserted into or removed
        ''' from that collection.
        ''' </summary>
        Public Event ResourceTagAdded(sender As Object, e As ResourceTagEventArgs(Of T))
        Public Event ResourceTagRemoved(sender As Object, e As ResourceTagEventArgs(Of T))
        Public Event ResourceTagPropertyChanged(sender As Object, e As ResourceTagPropertyChangedEventArgs(Of T))

        ' Disposition info
        Private m_Disposed As Boolean
        ''' <summary>
        ''' The underlying resource manager instance
        ''' </summary>
        Private WithEvents m_ResourceManager As ResourceManager
        ''' <summary>
        ''' The observed resource collection
        ''' </summary>
        Private m_ObservedResources As New HashSet(Of ResourceUsageInfo)
        ''' <summary>
        ''' The observed resource collection by tag
        ''' </summary>
        Private m_ObservedTagCollections As New Dictionary(Of ObjectPropertyContainerCollection(Of TagComponent), ResourceUsageInfo)

        ''' <summary>
        ''' The type of tag to be observed for the given resource sub-tree
        ''' </summary>
        Public ReadOnly Property ObservedTagType As Type
            Get
                Return GetType(T)
            End Get
        End Property

        ''' <summary>
        ''' The underlying resource manager instance
        ''' </summary>
        Public ReadOnly Property ResourceManager As ResourceManager
            Get
                Return m_ResourceManager
            End Get
        End Property

        ''' <summary>
        ''' The observed resource collection
        ''' </summary>
        Private ReadOnly Property ObservedResources As HashSet(Of ResourceUsageInfo)
            Get
                Return m_ObservedResources
            End Get
        End Property

        ''' <summary>
        ''' The observed resource collection by tag
        ''' </summary>
        Private ReadOnly Property ObservedTagCollections As Dictionary(Of ObjectPropertyContainerCollection(Of TagComponent), ResourceUsageInfo)
            Get
                Return m_ObservedTagCollections
            End Get
        End Property

        Public Sub New(resourceManager As ResourceManager)
            m_ResourceManager = resourceManager

            ' Resources already present are hooked here, but no ResourceTagAdded is raised for
            ' tags they already hold.
            InitializeObservation()
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            If Not m_Disposed Then
                ' The flag is set first, so a second Dispose call does nothing.
                m_Disposed = True

                FinalizeObservation()
            End If
        End Sub

        ''' <summary>
        ''' Indicates whether the given resource is observed for its tag collection
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <returns></returns>
        Public Function IsObservedResource(resource As ResourceUsageInfo) As Boolean
            Return ObservedResources.Contains(resource)
        End Function

        ''' <summary>
        ''' Indicates whether the given resource is observed for its tag collection
        ''' </summary>
        ''' <param name="tagCollection"></param>
        ''' <returns></returns>
        Private Function IsObservedTagCollection(tagCollection As ObjectPropertyContainerCollection(Of TagComponent)) As Boolean
            Return ObservedTagCollections.ContainsKey(tagCollection)
        End Function

        ''' <summary>
        ''' Indicates whether or not the given resource for the given tag type should be observed
        ''' </summary>
        ''' <param name="resource">The resource instance to be evaluated for its observed tag collection</param>
        ''' <returns>A boolean value indicating whether the resource should be observed for the tag type</returns>
        Protected Overridable Function ShouldObserveResource(resource As ResourceUsageInfo) As Boolean
            ' Both checks must pass because later code casts an observed resource to both types
            ' without testing again.
            If Not TypeOf resource Is AdvancedConfigurableResource Then
                Return False
            End If

            If Not TypeOf resource Is ITaggablePropertyContainer Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Indicates whether or not the given tag instance should be observed
        ''' </summary>
        ''' <param name="tag">The tag instance to be evaluated</param>
        ''' <returns>A boolean value indicating whether the tag instance should be observed</returns>
        Protected Overridable Function ShouldObserveTag(tag As TagComponent) As Boolean
            If tag Is Nothing Then
                Return False
            End If

            ' NotifyResourceTagAdded and NotifyResourceTagRemoved cast the tag to T and rely on
            ' this filter having passed.
            If Not ReflectionTools.IsTypeOf(tag.GetType(), Me.ObservedTagType) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Initializes observation of all available resources
        ''' </summary>
        Private Sub InitializeObservation()
            For Each resource As ITaggablePropertyContainer In Me.ResourceManager.GetResources(Of ITaggablePropertyContainer)(True)
                ' The manager returns ITaggablePropertyContainer items, and each is cast to
                ' ResourceUsageInfo; ShouldObserveResource then drops those that are not
                ' AdvancedConfigurableResource.
                InitializeResourceObservation(DirectCast(resource, ResourceUsageInfo))
            Next
        End Sub

        ''' <summary>
        ''' Initiates observation for the given resource instance
        ''' </summary>
        ''' <param name="resource">The resource instance to be observed</param>
        Private Sub InitializeResourceObservation(resource As ResourceUsageInfo)
            ' The membership test keeps a resource from being subscribed twice, which would raise
            ' each change twice.
            If Not ShouldObserveResource(resource) OrElse IsObservedResource(resource) Then
                Return
            End If

            AddHandler DirectCast(resource, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnObservedResourcePropertyChanged
            m_ObservedResources.Add(resource)

            InitializeResourceTagCollectionObservation(DirectCast(resource, AdvancedConfigurableResource))
        End Sub

        ''' <summary>
        ''' Initiates observation for the given resource tag collection instance
        ''' </summary>
        ''' <param name="resource">The resource instance to be observed</param>
        Private Sub InitializeResourceTagCollectionObservation(resource As AdvancedConfigurableResource)
            Dim taggedResource = TryCast(resource, ITaggablePropertyContainer)

            ' A resource with no tag collection is still observed for property changes, so a
            ' collection assigned later gets hooked in OnObservedResourcePropertyChanged.
            If taggedResource Is Nothing OrElse taggedResource.TagsProperty.Value Is Nothing OrElse IsObservedTagCollection(taggedResource.TagsProperty.Value) Then
                Return
            End If

            ' The collection must be a PowerList for these casts; otherwise an
            ' InvalidCastException is thrown.
            AddHandler DirectCast(taggedResource.TagsProperty.Value, PowerList(Of TagComponent)).Inserted, AddressOf OnObservedResourceTagInserted
            AddHandler DirectCast(taggedResource.TagsProperty.Value, PowerList(Of TagComponent)).Removed, AddressOf OnObservedResourceTagRemoved
            ' Each hooked collection is mapped to its owning resource, and insert and remove
            ' handlers look the resource up by this key.
            m_ObservedTagCollections.Add(taggedResource.TagsProperty.Value, DirectCast(taggedResource, ResourceUsageInfo))

        End Sub

        ''' <summary>
        ''' Initiates observation for the given resource tag collection instance
        ''' </summary>
        ''' <param name="tagCollection">The resource tag collection instance to be observed</param>
        ''' <param name="resource">The resource owning the tag collection</param>
        Private Sub InitializeTagCollectionObservation(tagCollection As ObjectPropertyContainerCollection(Of TagComponent), resource As AdvancedConfigurableResource)
            If tagCollection Is Nothing OrElse IsObservedTagCollection(tagCollection) Then
                Return
            End If

            AddHandler DirectCast(tagCollection, PowerList(Of TagComponent)).Inserted, AddressOf OnObservedResourceTagInserted
            AddHandler DirectCast(tagCollection, PowerList(Of TagComponent)).Removed, AddressOf OnObservedResourceTagRemoved
            ' A handler is attached only together with this entry, so every sender seen by the
            ' insert and remove handlers is a key in the map.
            m_ObservedTagCollections.Add(tagCollection, resource)
        End Sub

        ''' <summary>
        ''' Finalizes tag observation on all resources
        ''' </summary>
        Private Sub FinalizeObservation()
            ' Handlers are detached from resources first, then from their tag collections, and
            ' both maps are emptied.
            FinalizeAllResourceObservation()
            FinalizeAllResourceTagCollectionObservation()
        End Sub

        ''' <summary>
        ''' Finalizes tag observation on all resources
        ''' </summary>
        Private Sub FinalizeAllResourceObservation()
            For Each resource As ResourceUsageInfo In m_ObservedResources
                RemoveHandler DirectCast(resource, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnObservedResourcePropertyChanged
            Next

            ' Clearing happens after the loop, because changing a HashSet while enumerating it
            ' throws.
            m_ObservedResources.Clear()
        End Sub

        ''' <summary>
        ''' Finalizes tag observation on the given resource instance
        ''' </summary>
        ''' <param name="resource">The resource instance to be observed</param>
        Private Sub FinalizeResourceObservation(resource As AdvancedConfigurableResource)
            RemoveHandler resource.ResourcePropertyChanged, AddressOf OnObservedResourcePropertyChanged
            m_ObservedResources.Remove(resource)

            FinalizeResourceTagCollectionObservation(resource)
        End Sub

        ''' <summary>
        ''' Finalizes tag collection observation on all resources
        ''' </summary>
        Private Sub FinalizeAllResourceTagCollectionObservation()
            For Each tagCollection As ObjectPropertyContainerCollection(Of TagComponent) In m_ObservedTagCollections.Keys
                RemoveHandler DirectCast(tagCollection, PowerList(Of TagComponent)).Inserted, AddressOf OnObservedResourceTagInserted
                RemoveHandler DirectCast(tagCollection, PowerList(Of TagComponent)).Removed, AddressOf OnObservedResourceTagRemoved
            Next

            ' Clearing after the loop avoids changing the dictionary while its keys are
            ' enumerated.
            m_ObservedTagCollections.Clear()
        End Sub

        ''' <summary>
        ''' Finalizes tag colelction observation on the given resource instance
        ''' </summary>
        ''' <param name="resource">The resource instance to be observed</param>
        Private Sub FinalizeResourceTagCollectionObservation(resource As AdvancedConfigurableResource)
            Dim taggedResource = TryCast(resource, ITaggablePropertyContainer)

            If taggedResource Is Nothing Then
                Return
            End If

            ' The collection currently assigned is the one detached, so a collection replaced
            ' without a change event would stay hooked.
            FinalizeTagCollectionObservation(taggedResource.TagsProperty.Value)
        End Sub

        ''' <summary>
        ''' Finalizes tag collection observation on the given tag collection instance
        ''' </summary>
        ''' <param name="tagCollection">The tag collection to not be observed any longer</param>
        Private Sub FinalizeTagCollectionObservation(tagCollection As ObjectPropertyContainerCollection(Of TagComponent))
            If tagCollection Is Nothing Then
                Return
            End If

            RemoveHandler DirectCast(tagCollection, PowerList(Of TagComponent)).Inserted, AddressOf OnObservedResourceTagInserted
            RemoveHandler DirectCast(tagCollection, PowerList(Of TagComponent)).Removed, AddressOf OnObservedResourceTagRemoved
            ' Removing the entry together with the handlers keeps the map and the subscriptions in
            ' step.
            m_ObservedTagCollections.Remove(tagCollection)
        End Sub

        ''' <summary>
        ''' Notifies that tag has been added for the given resource
        ''' </summary>
        ''' <param name="resource">The affected resource instance</param>
        ''' <param name="tag">The added resource tag instance</param>
        Protected Sub NotifyResourceTagAdded(resource As ResourceUsageInfo, tag As TagComponent)
            OnResourceTagAdded(Me, New ResourceTagEventArgs(Of T)(DirectCast(resource, AdvancedConfigurableResource), DirectCast(tag, T)))
        End Sub

        ''' <summary>
        ''' Processes the ResourceTagAdded event
        ''' </summary>
        ''' <param name="sender">The source of the event</param>
        ''' <param name="e">An ResourceTagEventArgs(of T) that contains the event data</param>
        Protected Overridable Sub OnResourceTagAdded(sender As Object, e As ResourceTagEventArgs(Of T))
            RaiseEvent ResourceTagAdded(sender, e)
        End Sub

        ''' <summary>
        ''' Notifies that tag has been removed for the given resource
        ''' </summary>
        ''' <param name="resource">The affected resource instance</param>
        ''' <param name="tag">The removed resource tag instance</param>
        Protected Sub NotifyResourceTagRemoved(resource As ResourceUsageInfo, tag As TagComponent)
            OnResourceTagRemoved(Me, New ResourceTagEventArgs(Of T)(DirectCast(resource, AdvancedConfigurableResource), DirectCast(tag, T)))
        End Sub

        ''' <summary>
        ''' Processes the ResourceTagRemoved event
        ''' </summary>
        ''' <param name="sender">The source of the event</param>
        ''' <param name="e">An <see cref="ResourceTagEventArgs(of T)"></see> that contains the event data</param>
        Protected Overridable Sub OnResourceTagRemoved(sender As Object, e As ResourceTagEventArgs(Of T))
            RaiseEvent ResourceTagRemoved(sender, e)
        End Sub

        Private Sub OnResourceAdded(sender As Object, e As ResourceEventArgs) Handles m_ResourceManager.ResourceAdded
            ' Only runtime additions are handled; resources added in any other context are never
            ' observed by this path.
            If e.Context <> ResourceEventContext.ResourceCollection Then
                Return
            End If

            If Not ShouldObserveResource(e.Resource) Then
                Return
            End If

            If IsObservedResource(e.Resource) Then
                Return
            End If

            OnObservedResourceAdded(e.Resource)
        End Sub

        Protected Overridable Sub OnObservedResourceAdded(resource As ResourceUsageInfo)
            ' Hooking comes first, and then every matching tag already on the resource is reported
            ' as added, so listeners see the initial tag set.
            InitializeResourceObservation(resource)
            OnObservedResourceTagCollectionAdded(DirectCast(resource, ITaggablePropertyContainer).TagsProperty.Value, resource)
        End Sub

        Private Sub OnObservedResourceTagCollectionAdded(tagCollection As ObjectPropertyContainerCollection(Of TagComponent), resource As ResourceUsageInfo)
            If tagCollection Is Nothing Then
                Return
            End If

            ' Tags not of type T are skipped; an empty collection raises nothing.
            For Each tag As TagComponent In tagCollection
                If Not ShouldObserveTag(tag) Then
                    Continue For
                End If

                NotifyResourceTagAdded(resource, tag)
            Next
        End Sub

        Private Sub OnResourceRemoved(sender As Object, e As ResourceEventArgs) Handles m_ResourceManager.ResourceRemoved
            If e.Context <> ResourceEventContext.ResourceCollection Then
                Return
            End If

            ' Resources that were never observed are ignored, so no removal is reported without an
            ' earlier addition.
            If Not ShouldObserveResource(e.Resource) OrElse Not IsObservedResource(e.Resource) Then
                Return
            End If

            OnObservedResourceRemoved(e.Resource)
        End Sub

        Protected Overridable Sub OnObservedResourceRemoved(resource As ResourceUsageInfo)
            ' Handlers are detached before the removal events are raised, so changes made by
            ' listeners on this resource are not reported again.
            FinalizeResourceObservation(DirectCast(resource, AdvancedConfigurableResource))
            ' The tags are read after unhooking; the collection itself is not changed and stays
            ' with the resource.
            OnObservedResourceTagCollectionRemoved(DirectCast(resource, ITaggablePropertyContainer).TagsProperty.Value, resource)
        End Sub

        Private Sub OnObservedResourceTagCollectionRemoved(tagCollection As ObjectPropertyContainerCollection(Of TagComponent), resource As ResourceUsageInfo)
            If tagCollection Is Nothing Then
                Return
            End If

            For Each tag As TagComponent In tagCollection
                If Not ShouldObserveTag(tag) Then
                    Continue For
                End If

                NotifyResourceTagRemoved(resource, tag)
            Next
        End Sub

        Private Function GetPropertyChangedTagOwner(e As [Shared].Properties.PropertyValueChangedEventArgs) As TagComponent
            ' The walk starts at the root event and follows NextEvent; the first property owned by
            ' a TagComponent wins, and Nothing comes back when none is found.
            Dim traverseEvent = e.RootEvent
            While Not traverseEvent Is Nothing
                If TypeOf traverseEvent.Property.Owner Is TagComponent Then
                    Return DirectCast(traverseEvent.Property.Owner, TagComponent)
                End If
                traverseEvent = traverseEvent.NextEvent
            End While

            Return Nothing
        End Function

        Protected Overridable Sub OnObservedResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            ' Only events raised against the Tags property are handled, covering both a replaced
            ' collection and changes inside its tags.
            If e.Property Is DirectCast(e.Resource, ITaggablePropertyContainer).TagsProperty Then
                ' The same collection instance, or Nothing on both sides, needs no re-hooking.
                If Not Object.Equals(e.OldValue, e.NewValue) Then
                    If e.OldValue IsNot Nothing Then
                        ' The old collection is unhooked before its tags are reported removed, and
                        ' the new one is hooked before its tags are reported added, so each tag is
                        ' seen leaving and then arriving.
                        FinalizeTagCollectionObservation(DirectCast(e.OldValue, ObjectPropertyContainerCollection(Of TagComponent)))
                        OnObservedResourceTagCollectionRemoved(DirectCast(e.OldValue, ObjectPropertyContainerCollection(Of TagComponent)), e.Resource)
                    End If
                    If e.NewValue IsNot Nothing Then
                        InitializeTagCollectionObservation(DirectCast(e.NewValue, ObjectPropertyContainerCollection(Of TagComponent)), e.Resource)
                        OnObservedResourceTagCollectionAdded(DirectCast(e.NewValue, ObjectPropertyContainerCollection(Of TagComponent)), e.Resource)
                    End If
                End If

                ' This check runs even after a collection swap, so one event can raise both added
                ' or removed events and a property-changed event.
                Dim tagOwner = GetPropertyChangedTagOwner(e)

                If ShouldObserveTag(tagOwner) Then
                    ' This event is raised directly and not through an overridable method, unlike
                    ' the added and removed events.
                    RaiseEvent ResourceTagPropertyChanged(Me, New ResourceTagPropertyChangedEventArgs(Of T)(e.Resource, DirectCast(tagOwner, T), e))
                End If
            End If

        End Sub


        Protected Overridable Sub OnObservedResourceTagInserted(sender As Object, e As PowerListEventArgs(Of TagComponent))
            If Not ShouldObserveTag(e.Element) Then
                Return
            End If

            ' The sender is the hooked collection, and the map gives back the resource that owned
            ' it when it was hooked.
            NotifyResourceTagAdded(m_ObservedTagCollections.Item(DirectCast(sender, ObjectPropertyContainerCollection(Of TagComponent))), e.Element)
        End Sub

        Protected Overridable Sub OnObservedResourceTagRemoved(sender As Object, e As PowerListEventArgs(Of TagComponent))
            If Not ShouldObserveTag(e.Element) Then
                Return
            End If

            ' A tag removed from a collection is reported with the resource mapped to that
            ' collection.
            NotifyResourceTagRemoved(m_ObservedTagCollections.Item(DirectCast(sender, ObjectPropertyContainerCollection(Of TagComponent))), e.Element)
        End Sub

    End Class

    ''' <summary>
    ''' The <see cref="ResourceTagEventArgs(of T)">resource tag event arguments</see> class provides a mean to capture resource tag related information.
    ''' 
    ''' <typeparam name="T">The tag type used for the resource tag roeation being observed</typeparam>  
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ResourceTagEventArgs(Of T As TagComponent)
        Inherits EventArgs


        ''' <summary>
        ''' The resource to which the tag is to be attached
        ''' </summary>
        Private m_Resource As AdvancedConfigurableResource

        ''' <summary>
        ''' The resource to which the tag is to be attached
        ''' </summary>
        Public ReadOnly Property Resource As AdvancedConfigurableResource
            Get
                Return m_Resource
            End Get
        End Property

        ''' <summary>
        ''' The instance of the tag
        ''' </summary>
        Private m_Tag As T
        ''' <summary>
        ''' The instance of the tag
        ''' </summary>
        Public ReadOnly Property Tag As T
            Get
                Return m_Tag
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the underlying class
        ''' </summary>
        ''' <param name="resource">The resource in which the tag is being added</param>
        ''' <param name="tag">The tag being added to the resource</param>
        Public Sub New(resource As AdvancedConfigurableResource, tag As T)
            m_Resource = resource
            m_Tag = tag
        End Sub
    End Class

    ''' <summary>
    ''' The <see cref="ResourceTagEventArgs(of T)">resource tag event arguments</see> class provides a mean to capture resource tag related information.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ResourceTagPropertyChangedEventArgs(Of T As TagComponent)
        Inherits ResourceTagEventArgs(Of T)

        ''' <summary>
        ''' The raw property event information
        ''' </summary>
        Private m_ChangedEvent As [Shared].Properties.PropertyValueChangedEventArgs

        ''' <summary>
        ''' The raw property event information
        ''' </summary>
        Public ReadOnly Property ChangedEvent As [Shared].Properties.PropertyValueChangedEventArgs
            Get
                Return m_ChangedEvent
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the underlying class
        ''' </summary>
        ''' <param name="resource">The resource in which the tag is being added</param>
        ''' <param name="tag">The tag being added to the resource</param>
        Public Sub New(resource As AdvancedConfigurableResource, tag As T, changedEvent As [Shared].Properties.PropertyValueChangedEventArgs)
            MyBase.New(resource, tag)

            m_ChangedEvent = changedEvent
        End Sub
    End Class


End Namespace
