Namespace Configuration
  ''' <summary>
  ''' This class allows to dynamically resolve device resources.
  ''' </summary>
  Public Class ResourceDynamicResolver

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the resource manager.
    ''' </summary>
    Public Property ResourceManager As ResourceManager
      Get
        ' Resolved resources are cached; Resources recomputes them only while IsDirty is set.
        Return Me.m_ResourceManager
      End Get
      Set(value As ResourceManager)
        Dim oldResourceManager = Me.m_ResourceManager

        ' Assigning the WithEvents field moves the event handlers from the old manager to the new
        ' one. Reassigning the same instance changes nothing and does not mark the cache dirty.
        If oldResourceManager IsNot value Then
          Me.m_ResourceManager = value
          OnResourceManagerChanged(oldResourceManager, value)
        End If
      End Set
    End Property
    Private WithEvents m_ResourceManager As ResourceManager
    ''' <summary>
    ''' Gets or set the resources resolution predicate.
    ''' </summary>
    Public Property Predicate As Func(Of ResourceUsageInfo, Boolean)
      Get
        Return Me.m_Predicate
      End Get
      Set(value As Func(Of ResourceUsageInfo, Boolean))
        Dim oldPredicate = Me.m_Predicate

        ' Delegates are compared by reference, so an equivalent but distinct delegate still marks
        ' the cache dirty.
        If oldPredicate IsNot value Then
          Me.m_Predicate = value
          OnPredicateChanged(oldPredicate, value)
        End If
      End Set
    End Property
    Private m_Predicate As Func(Of ResourceUsageInfo, Boolean)
    ''' <summary>
    ''' Gets the resource filter predicate.
    ''' </summary>
    ''' <value>
    ''' The filter predicate. Any resource evaluated by this predicate will be exclurad from the list of resolved resources.
    ''' </value>
    Public Property FilterPredicate As Func(Of ResourceUsageInfo, Boolean)
    ''' <summary>
    ''' Get the list of resolved resources
    ''' </summary>
    Public ReadOnly Property Resources As IEnumerable(Of ResourceUsageInfo)
      Get
        If IsDirty Then
          ResolveResources()
        End If

        ' The filter is applied on every read and never cached, so changing FilterPredicate needs
        ' no SetDirty.
        Return GetFilteredResources()
      End Get
    End Property
    Private m_ResolvedResources As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)
    ''' <summary>
    ''' Gets a value that indicates whether the list of resolved resources needs to be updated
    ''' </summary>
    Public ReadOnly Property IsDirty As Boolean
      Get
        Return Me.m_IsDirty
      End Get
    End Property
    ''' <summary>
    ''' Starts dirty so the first read of Resources resolves.
    ''' </summary>
    Private m_IsDirty As Boolean = True

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ResourceDynamicResolver"/> class.
    ''' </summary>
    Public Sub New()
      Me.New(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ResourceDynamicResolver"/> class.
    ''' </summary>
    ''' <param name="resourceManager">Resource manager.</param>
    Public Sub New(resourceManager As ResourceManager)
      Me.New(resourceManager, Nothing)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ResourceDynamicResolver"/> class.
    ''' </summary>
    ''' <param name="resourceManager">Resource manager.</param>
    ''' <param name="predicate">Resource predicate.</param>
    Public Sub New(resourceManager As ResourceManager, predicate As Func(Of ResourceUsageInfo, Boolean))
      ' Fields are set directly, so the change handlers do not run. The WithEvents assignment
      ' still hooks the manager's events.
      Me.m_ResourceManager = resourceManager
      Me.m_Predicate = predicate
    End Sub

#End Region

#Region "Resource Manager"

    ''' <summary>
    ''' Raised when a resource is added to the resource manager.
    ''' </summary>
    ''' <param name="sender">Resource manager.</param>
    ''' <param name="e">Resource event argument.</param>
    Private Sub OnResourceAdded(sender As Object, e As ResourceEventArgs) Handles m_ResourceManager.ResourceAdded
      ' Only manual additions that pass the predicate invalidate the cache; additions in other
      ' contexts are ignored.
      If e.Context = ResourceEventContext.ResourceCollection AndAlso ShouldResolveResource(e.Resource) Then
        SetDirty()
      End If
    End Sub
    ''' <summary>
    ''' Raised when a resource is removed from the resource manager.
    ''' </summary>
    ''' <param name="sender">Resource manager.</param>
    ''' <param name="e">Resource event argument.</param>
    Private Sub OnResourceRemoved(sender As Object, e As ResourceEventArgs) Handles m_ResourceManager.ResourceRemoved
      If e.Context = ResourceEventContext.ResourceCollection Then
        ' Removal edits a copy of the cached list without marking it dirty, so a list already
        ' returned from Resources, and perhaps being enumerated, is left as it is.
        m_ResolvedResources = New List(Of ResourceUsageInfo)(m_ResolvedResources)
        m_ResolvedResources.Remove(e.Resource)
      End If
    End Sub
    ''' <summary>
    ''' Raised when the resource manager has changed.
    ''' </summary>
    ''' <param name="oldManager">Old resource manager.</param>
    ''' <param name="newManager">New resource manager.</param>
    Private Sub OnResourceManagerChanged(oldManager As ResourceManager, newManager As ResourceManager)
      SetDirty()
    End Sub
    ''' <summary>
    ''' Raised when the predicate changes.
    ''' </summary>
    ''' <param name="oldPredicate">Old predicate.</param>
    ''' <param name="newPredicate">New predicate.</param>
    Private Sub OnPredicateChanged(oldPredicate As Func(Of ResourceUsageInfo, Boolean), newPredicate As Func(Of ResourceUsageInfo, Boolean))
      SetDirty()
    End Sub
    ''' <summary>
    ''' Raised when resources have just been resolved.
    ''' </summary>
    Private Sub OnResourcesResolved()
      m_IsDirty = False
    End Sub

#End Region

#Region "Implementation"

    ''' <summary>
    ''' Sets dirty the dynamic resource resolver.
    ''' </summary>
    Public Sub SetDirty()
      Me.m_IsDirty = True
    End Sub
    ''' <summary>
    ''' Gets whether or not the specified resource should be resolved.
    ''' </summary>
    ''' <param name="resource">Resource to evaluate.</param>
    ''' <returns>True if the resource should be resolved, False otherwise.</returns>
    Private Function ShouldResolveResource(resource As ResourceUsageInfo) As Boolean
      ' Without a predicate, every resource is resolved.
      If Me.Predicate IsNot Nothing Then
        Return Me.Predicate.Invoke(resource)
      End If

      Return True
    End Function
    ''' <summary>
    ''' Resolves resources.
    ''' </summary>
    Private Sub ResolveResources()
      ' With no manager the result is empty and IsDirty stays set, so every read retries the
      ' resolution.
      Me.m_ResolvedResources = New List(Of ResourceUsageInfo)

      If Me.ResourceManager IsNot Nothing Then
        Me.m_ResolvedResources = Me.ResourceManager.GetResources(AddressOf ShouldResolveResource, True)

        OnResourcesResolved()
      End If
    End Sub
    ''' <summary>
    ''' Gets the filtered resources, avoiding resources that evaluate to the <see cref="FilterPredicate"/>.
    ''' </summary>
    Private Function GetFilteredResources() As IEnumerable(Of ResourceUsageInfo)
      If Me.FilterPredicate IsNot Nothing Then
        ' Filtering is deferred: FilterPredicate is invoked when the result is enumerated, not
        ' when Resources is read.
        Return Me.m_ResolvedResources.Where(Function(res)
                                              Return Not Me.FilterPredicate.Invoke(res)
                                            End Function)
      End If

      Return Me.m_ResolvedResources
    End Function

#End Region

  End Class
End Namespace
