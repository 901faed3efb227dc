' Resolves identity keys and sibling key maps through the identity interfaces. The results are
' memoized in the active scope's cache when the monitor reports one, and recomputed on every call
' otherwise. Within a scope, keys are assumed stable: a key that changes afterwards keeps
' returning its cached value. Objects lacking the interface are rejected with ArgumentException.
Namespace Identity
Public Class ObjectIdentityHelper

#Region "Public methods"
    Public Shared Function CanProvideIdentityKey(obj As Object) As Boolean
        Return TypeOf obj Is IIdentityKeyProvider
    End Function

    Public Shared Function GetIdentityKey(obj As Object) As String
        Dim idProvider As IIdentityKeyProvider = TryCast(obj, IIdentityKeyProvider)
        If idProvider Is Nothing Then Throw New ArgumentException(String.Format("{0} does not implement {1}", If(obj Is Nothing, "Nothing", obj.[GetType]().FullName), GetType(IIdentityKeyProvider).Name), "obj")

        Dim cache As IdentityResolutionCache = Nothing
        IdentityResolutionCacheInjectionMonitor.TryGetResolutionCache(cache)

        Dim key As String = Nothing
        ' The cache is looked up by the provider object itself.
        If cache IsNot Nothing Then cache.ResolvedIdentityKeys.TryGetValue(idProvider, key)
        ' A cached Nothing counts as a miss, so a provider returning Nothing is queried again each
        ' time.
        If key Is Nothing Then
            key = idProvider.GetKey()
            If cache IsNot Nothing Then cache.ResolvedIdentityKeys(idProvider) = key
        End If
        Return key
    End Function

    Public Shared Function CanProvideIdentityKeySiblings(obj As Object) As Boolean
        Return TypeOf obj Is IIdentityKeyDriven
    End Function

    ''' <summary>
    ''' Builds a map from lowercased identity key to every sibling holding that key, which
    ''' validation uses to detect duplicates.
    ''' </summary>
    Public Shared Function GetIdentityKeySiblings(obj As Object) As Dictionary(Of String, List(Of IIdentityKeyDriven))
        Dim idProvider As IIdentityKeyDriven = TryCast(obj, IIdentityKeyDriven)
        If idProvider Is Nothing Then Throw New ArgumentException(String.Format("{0} does not implement {1}", If(obj Is Nothing, "Nothing", obj.[GetType]().FullName), GetType(IIdentityKeyDriven).Name), "obj")

        ' Use identity family as an optimization feature. It consists in the fact that objects from unrelated families cannot conflict with each other identity-wise.
        ' In this context, they can be partitioned in their own identity cache.
        Dim idFamily As String = idProvider.IdentityFamily

        Dim cache As IdentityResolutionCache = Nothing
        IdentityResolutionCacheInjectionMonitor.TryGetResolutionCache(cache)

        Dim siblings As Dictionary(Of String, List(Of IIdentityKeyDriven)) = Nothing
        ' The map is cached per family, so every object in one family reuses the map built from
        ' whichever member asked first.
        If cache IsNot Nothing Then cache.ResolvedIdentitySiblings.TryGetValue(idFamily, siblings)
        If siblings Is Nothing Then
            siblings = New Dictionary(Of String, List(Of IIdentityKeyDriven))
            For Each sibling In idProvider.GetKeySiblings
                ' Lowercasing makes "Foo" and "foo" fall into one group; each sibling's key goes
                ' through GetIdentityKey and so also uses the key cache.
                Dim siblingId As String = GetIdentityKey(sibling).ToLower
                If siblings.ContainsKey(siblingId) Then
                    siblings(siblingId).Add(sibling)
                Else
                    siblings.Add(siblingId, New List(Of IIdentityKeyDriven)({sibling}))
                End If
            Next
            If cache IsNot Nothing Then cache.ResolvedIdentitySiblings(idFamily) = siblings
        End If
        Return siblings
    End Function
#End Region
End Class
End Namespace
