' Builds and caches the distinct runtime types of the resources a ResourceManager returns for a
' predicate. The list is rebuilt lazily on the first ResourceTypes read after the cache is marked
' dirty. The cache is marked dirty when the manager or predicate changes, when a resource of a
' new, accepted type is added, when a resource of a listed type is removed, or when SetDirty is
' called from outside. Without a manager the list is empty and the cache never becomes clean.
Imports Braretix.Shared.Properties

Namespace Configuration

    Public Class ResourceTypeDynamicResolver

        Private WithEvents m_ResourceManager As ResourceManager

        Private m_Predicate As Func(Of ResourceUsageInfo, Boolean)

        Private m_ResolvedTypes As New List(Of Type)
        ''' <summary>
        ''' Starts dirty, so the first ResourceTypes read always resolves.
        ''' </summary>
        Private m_IsDirty As Boolean = True

        Public Property ResourceManager() As ResourceManager
            Get
                Return Me.m_ResourceManager
            End Get
            Set(ByVal value As ResourceManager)
                Dim previousManager As ResourceManager = Me.m_ResourceManager
                If previousManager IsNot value Then
                    Me.m_ResourceManager = value

                    Me.OnResourceManagerChanged(previousManager, value)
                End If
            End Set
        End Property

        Public Property Predicate() As Func(Of ResourceUsageInfo, Boolean)
            Get
                Return Me.m_Predicate
            End Get
            Set(ByVal value As Func(Of ResourceUsageInfo, Boolean))
                Dim previousPredicate As Func(Of ResourceUsageInfo, Boolean) = Me.m_Predicate
                If previousPredicate IsNot value Then
                    Me.m_Predicate = value
                    Me.OnPredicateChanged(previousPredicate, value)
                End If
            End Set
        End Property

        Public ReadOnly Property ResourceTypes() As List(Of Type)
            Get
                ' Reading this property may replace the whole list, so callers should read it
                ' again rather than keep an old reference.
                If Me.IsDirty Then
                    Me.ResolveTypes()
                End If

                Return Me.m_ResolvedTypes
            End Get
        End Property

        Public ReadOnly Property IsDirty() As Boolean
            Get
                Return Me.m_IsDirty
            End Get
        End Property

        Public Sub New()
            Me.New(Nothing, Nothing)
        End Sub

        Public Sub New(resourceManager As ResourceManager)
            Me.New(resourceManager, Nothing)
        End Sub

        Public Sub New(resourceManager As ResourceManager, predicate As Func(Of ResourceUsageInfo, Boolean))
            Me.m_ResourceManager = resourceManager
            Me.m_Predicate = predicate
        End Sub

        Private Sub OnResourceAdded(ByVal sender As Object, ByVal e As ResourceEventArgs) Handles m_ResourceManager.ResourceAdded
            ' Only a type that is not yet listed and that the predicate accepts invalidates the
            ' cache.
            If (Not Me.m_ResolvedTypes.Contains(e.Resource.GetType()) AndAlso Me.ShouldResolveResource(e.Resource)) Then
                Me.SetDirty()
            End If
        End Sub

        Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs) Handles m_ResourceManager.ResourceRemoved
            ' Any removed resource of a listed type invalidates the cache, even if other resources
            ' of that type remain; the rebuild then keeps the type.
            If (Me.m_ResolvedTypes.Contains(e.Resource.GetType())) Then
                Me.SetDirty()
            End If
        End Sub

        Private Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
            Me.SetDirty()
        End Sub

        Private Sub OnPredicateChanged(ByVal oldPredicate As Func(Of ResourceUsageInfo, Boolean), ByVal newPredicate As Func(Of ResourceUsageInfo, Boolean))
            Me.SetDirty()
        End Sub

        Private Sub OnTypesResolved()
            Me.m_IsDirty = False
        End Sub

        Public Sub SetDirty()
            Me.m_IsDirty = True
        End Sub

        Private Function ShouldResolveResource(ByVal resource As ResourceUsageInfo) As Boolean
            ' With no predicate, every resource is accepted.
            If (Me.Predicate IsNot Nothing) Then
                Return Me.Predicate(resource)
            End If

            Return True
        End Function

        Private Sub ResolveTypes()
            ' A new list is made on each rebuild; the type check below keeps each type once, in
            ' the order it is first met.
            Me.m_ResolvedTypes = New List(Of Type)

            If (Me.ResourceManager IsNot Nothing) Then
                For Each resource As ResourceUsageInfo In Me.ResourceManager.GetResources(AddressOf Me.ShouldResolveResource, True)
                    Dim resourceType As Type = resource.GetType()
                    If (Not Me.m_ResolvedTypes.Contains(resourceType)) Then
                        Me.m_ResolvedTypes.Add(resourceType)
                    End If
                Next resource

                ' Marked clean only when a manager exists, so with no manager each read rebuilds
                ' an empty list.
                Me.OnTypesResolved()
            End If
        End Sub

    End Class
End Namespace
