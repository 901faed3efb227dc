Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime

Namespace ObjectWrite
    ''' <summary>
    ''' Represents an <see cref="ObjectWriter"/> resolver class.
    ''' </summary>
    Public Class ObjectWriterResolver

#Region "Instancing"

        ''' <summary>
        ''' Shared by every resolver instance and keyed by object type. Each entry holds the strict
        ''' and non-strict attribute scans separately. Each is filled on first use under a lock on
        ''' this dictionary.
        ''' </summary>
        Private Shared _CachedDefaultObjectWriterAssociations As New Dictionary(Of Type, DefaultAssociationCacheEntry)

        Private Class DefaultAssociationCacheEntry

            Public Property StrictAssociations As RuntimeTypeAssociationCollection
            Public Property NonStrictAssociations As RuntimeTypeAssociationCollection

        End Class

        Private Shared _Default As New ObjectWriterResolver

        Public Shared ReadOnly Property [Default] As ObjectWriterResolver
            Get
                Return _Default
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Besides holding registrations, this collection is the lock object for every per-instance
        ''' cache below and for the StrictResolution setter.
        ''' </summary>
        Private m_RegisteredObjectWriters As New RuntimeTypeAssociationCollection
        Private m_StrictResolution As Boolean = False
        ''' <summary>
        ''' Cache layers, from raw to final: merged association collections per object type, then
        ''' writer types per object type, then resolved lists per object type and per filter type.
        ''' </summary>
        Private m_CachedObjectWriterAssociations As New Dictionary(Of Type, RuntimeTypeAssociationCollection)
        Private m_CachedObjectWriterTypes As New Dictionary(Of Type, List(Of Type))
        Private m_CachedResolvedObjectWriterTypes As New Dictionary(Of Type, Dictionary(Of Type, List(Of Type)))

        ''' <summary>
        ''' Gets or sets a boolean indicating whether the attribute resolution declared on the object type traversal is strict.
        ''' </summary>
        Public Property StrictResolution As Boolean
            Get
                Return m_StrictResolution
            End Get
            Set(value As Boolean)
                ' Cached writer lists depend on whether base-type attributes and registrations are
                ' included, so they are dropped when strictness changes.
                SyncLock m_RegisteredObjectWriters
                    If m_StrictResolution <> value Then
                        m_StrictResolution = value

                        ClearCachedObjectWriters()
                    End If
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Creates a new instance of a <see cref="ObjectWriterResolver"/> class.
        ''' </summary>
        Public Sub New()
            Me.New(False)
        End Sub

        ''' <summary>
        ''' Creates a new instance of a <see cref="ObjectWriterResolver"/> class.
        ''' </summary>
        Public Sub New(stricResolution As Boolean)
            MyBase.New()

            Me.StrictResolution = stricResolution
        End Sub

        ''' <summary>
        ''' Gets an <see cref="ObjectWriterAttribute"/> collection from the attributes themselves.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> for which object writer attributes will be retrieved</param>
        Public Function GetObjectWriterAttributes(objectType As Type) As List(Of ObjectWriterAttribute)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            ' The inherit flag is the inverse of strictness. Non-strict resolution also returns
            ' attributes declared on base types; strict returns only those on the type itself.
            Return objectType.GetCustomAttributes(GetType(ObjectWriterAttribute), Not StrictResolution).Cast(Of ObjectWriterAttribute).ToList
        End Function

        ''' <summary>
        ''' Gets an <see cref="ObjectWriterAttribute"/> collection from the attributes themselves.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> for which object writer attributes will be retrieved</param>
        Public Function GetObjectWriterAttributes(Of T As ObjectWriter)(objectType As Type) As List(Of ObjectWriterAttribute)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            ' Attributes without a writer are excluded before the constraint test, so WriterType
            ' is never Nothing here.
            Return GetObjectWriterAttributes(objectType).Where(Function(a) a.HasWriter AndAlso GetType(T).IsAssignableFrom(a.WriterType)).ToList
        End Function

        ''' <summary>
        ''' Gets the default object writer collection declared as <see cref="ObjectWriterAttribute">attributes</see> on type declaration.
        ''' </summary>
        Public Function GetDefaultObjectWriters(objectType As Type) As List(Of Type)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            Dim Writers As New List(Of Type)

            For Each objectWriterAttribute In GetObjectWriterAttributes(objectType)
                If objectWriterAttribute.HasWriter Then
                    Writers.Add(objectWriterAttribute.WriterType)
                End If
            Next

            Return Writers
        End Function

        ''' <summary>
        ''' Gets the default object writer collection declared as <see cref="ObjectWriterAttribute">attributes</see> on type declaration.
        ''' </summary>
        Public Function GetDefaultObjectWriters(Of T)(objectType As Type) As List(Of Type)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            Return GetDefaultObjectWriters(objectType).Where(Function(r) GetType(T).IsAssignableFrom(r)).ToList
        End Function

        Private Function GetDefaultObjectWritersAsRegisteredObjectWriters(objectType As Type) As RuntimeTypeAssociationCollection
            ' Strictness is read once, before the lock, so the cache slot chosen and the scan
            ' performed agree even if the property changes concurrently.
            Dim useStrictResolution As Boolean = Me.StrictResolution

            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            SyncLock _CachedDefaultObjectWriterAssociations
                Dim TypeCacheEntry As DefaultAssociationCacheEntry = Nothing

                If Not _CachedDefaultObjectWriterAssociations.TryGetValue(objectType, TypeCacheEntry) Then
                    TypeCacheEntry = New DefaultAssociationCacheEntry

                    _CachedDefaultObjectWriterAssociations.Add(objectType, TypeCacheEntry)
                End If

                ' Get associations from scan...
                Dim DefaultAssociationCollection As RuntimeTypeAssociationCollection

                ' The new collection is stored in the cache entry before it is filled. Filling
                ' happens under the same lock, so no other caller reads it half-built.
                If useStrictResolution Then
                    If TypeCacheEntry.StrictAssociations IsNot Nothing Then
                        Return TypeCacheEntry.StrictAssociations
                    Else
                        TypeCacheEntry.StrictAssociations = New RuntimeTypeAssociationCollection

                        DefaultAssociationCollection = TypeCacheEntry.StrictAssociations
                    End If
                Else
                    If TypeCacheEntry.NonStrictAssociations IsNot Nothing Then
                        Return TypeCacheEntry.NonStrictAssociations
                    Else
                        TypeCacheEntry.NonStrictAssociations = New RuntimeTypeAssociationCollection

                        DefaultAssociationCollection = TypeCacheEntry.NonStrictAssociations
                    End If
                End If

                ' Each declaring type becomes one association from that type to its writer types.
                ' Declarations whose attributes all lack a writer add nothing.
                For Each attributeDeclaration In AttributeTools.GetAttributeDeclarationInfo(objectType, GetType(ObjectWriterAttribute), Not useStrictResolution)
                    Dim association As New RuntimeTypeAssociation(attributeDeclaration.Type)

                    For Each objectWriterAttribute As ObjectWriterAttribute In attributeDeclaration.Attributes
                        If objectWriterAttribute.HasWriter Then
                            association.AssociatedTypes.Add(objectWriterAttribute.WriterType)
                        End If
                    Next

                    If association.AssociatedTypes.Count <> 0 Then
                        DefaultAssociationCollection.Add(association)
                    End If
                Next

                Return DefaultAssociationCollection
            End SyncLock
        End Function

        ''' <summary>
        ''' Associates an <see cref="ObjectWriter"/> implementation type to an object type declared by the specified <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> to associate with an <see cref="ObjectWriter"/></param>
        ''' <param name="writerType">The <see cref="ObjectWriter"/>'s <see cref="Type"/> to associate</param>
        Public Sub RegisterObjectWriter(objectType As Type, writerType As Type)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            If writerType Is Nothing Then
                Throw New ArgumentNullException("writerType", String.Format("{0} argument cannot be null.", "writerType"))
            End If

            If Not GetType(ObjectWriter).IsAssignableFrom(writerType) Then
                Throw New InvalidOperationException(String.Format("{0} does not inherit from {1}.", writerType.FullName, GetType(ObjectWriter).Name))
            End If

            ' All cache entries are dropped, under the same lock as the change, since derived
            ' types may also resolve through this registration.
            SyncLock m_RegisteredObjectWriters
                ' Clear the cached object writers if any.
                ClearCachedObjectWriters()

                m_RegisteredObjectWriters.Add(New RuntimeTypeAssociation(objectType, writerType))
            End SyncLock
        End Sub

        ''' <summary>
        ''' Dissociates an <see cref="ObjectWriter"/> implementation type from an object type declared by the specified <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> for which an <see cref="ObjectWriter"/> association will be removed</param>
        ''' <param name="writerType">The <see cref="ObjectWriter"/>'s <see cref="Type"/> to dissociate</param>
        Public Function UnregisterObjectWriter(objectType As Type, writerType As Type) As Boolean
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            If writerType Is Nothing Then
                Throw New ArgumentNullException("writerType", String.Format("{0} argument cannot be null.", "writerType"))
            End If

            SyncLock m_RegisteredObjectWriters
                ' Clear the cached object writers if any.
                ClearCachedObjectWriters()

                ' The caches are cleared even when no matching registration was found and False is
                ' returned.
                Return m_RegisteredObjectWriters.Remove(New RuntimeTypeAssociation(objectType, writerType))
            End SyncLock
        End Function

        ''' <summary>
        ''' Callers hold the lock on m_RegisteredObjectWriters.
        ''' </summary>
        Private Sub ClearCachedObjectWriters()
            m_CachedObjectWriterAssociations.Clear()
            m_CachedObjectWriterTypes.Clear()
            m_CachedResolvedObjectWriterTypes.Clear()
        End Sub

        ''' <summary>
        ''' Gets a registered writer collection for the specified type.
        ''' </summary>
        Public Function GetRegisteredObjectWriters(objectType As Type) As List(Of Type)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            SyncLock m_RegisteredObjectWriters
                ' Registrations for base types are included only when resolution is not strict.
                Return m_RegisteredObjectWriters.GetAssociatedTypes(objectType, Not StrictResolution)
            End SyncLock
        End Function

        ''' <summary>
        ''' Gets a registered writer collection for the specified type.
        ''' </summary>
        Public Function GetRegisteredObjectWriters(Of T)(objectType As Type) As List(Of Type)
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            Return GetRegisteredObjectWriters(objectType).Where(Function(r) GetType(T).IsAssignableFrom(r)).ToList
        End Function

        ''' <summary>
        ''' Determines whether the object type can be written using a specific object writer type.
        ''' </summary>
        Public Function HasWriter(Of T As ObjectWriter)(objectType As Type) As Boolean
            Return GetWriterType(Of T)(objectType) IsNot Nothing
        End Function

        Public Function GetWriterType(Of T As ObjectWriter)(objectType As Type) As Type
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            ' The first resolved writer wins, so the order of the associated types decides which
            ' writer is used.
            Dim ResolvedObjectWriterType As Type = ResolveObjectWriters(Of T)(objectType).FirstOrDefault

            If ResolvedObjectWriterType IsNot Nothing Then
                Return ResolvedObjectWriterType
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Creates a writer from the type specified as type argument.
        ''' </summary>
        Public Function CreateWriter(Of T As ObjectWriter)(objectType As Type) As T
            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            Dim resolvedObjectWriterType As Type = GetWriterType(Of T)(objectType)

            If resolvedObjectWriterType Is Nothing Then
                Throw New InvalidOperationException(String.Format("{0} does not have a writer of type {1}.", objectType.FullName, GetType(T).Name))
            End If

            ' The writer type needs a public parameterless constructor. The writer is bound to
            ' this resolver rather than to Default.
            Dim Writer As ObjectWriter = Activator.CreateInstance(resolvedObjectWriterType)
            Writer.WriterResolver = Me

            Return DirectCast(Writer, T)
        End Function

        Private Function GetAssociatedObjectWriters(objectType As Type) As List(Of Type)
            Dim associatedTypes As List(Of Type) = Nothing

            SyncLock m_RegisteredObjectWriters
                If Not m_CachedObjectWriterTypes.TryGetValue(objectType, associatedTypes) Then
                    Dim cachedAssociationCollection As RuntimeTypeAssociationCollection = Nothing

                    If Not m_CachedObjectWriterAssociations.TryGetValue(objectType, cachedAssociationCollection) Then
                        ' Registered writers are merged with the attribute-declared ones once. The
                        ' result is cached until a registration or the strictness changes.
                        cachedAssociationCollection = RuntimeTypeAssociationCollection.Merge(m_RegisteredObjectWriters, GetDefaultObjectWritersAsRegisteredObjectWriters(objectType))

                        m_CachedObjectWriterAssociations.Add(objectType, cachedAssociationCollection)
                    End If

                    associatedTypes = cachedAssociationCollection.GetAssociatedTypes(objectType, Not StrictResolution)

                    m_CachedObjectWriterTypes.Add(objectType, associatedTypes)
                End If
            End SyncLock

            Return associatedTypes
        End Function

        ''' <summary>
        ''' Resolves the object writers for the specified <see cref="Type"/> by enumerating registered and default writers.
        ''' </summary>
        Public Function ResolveObjectWriters(objectType As Type) As List(Of Type)
            ' There is no explicit null check. A Nothing object type fails at the dictionary
            ' lookup with ArgumentNullException.
            Dim resolvedObjectWriterTypes As List(Of Type) = Nothing

            SyncLock m_RegisteredObjectWriters
                ' On a miss, the lookup stores an empty list in the cache and returns False. The
                ' loop below then fills that same list in place, so the cache holds the finished
                ' result. Callers receive the cached instance itself.
                If GetOrCreateResolvedObjectWriterTypesFromCache(objectType, Nothing, resolvedObjectWriterTypes) Then
                    Return resolvedObjectWriterTypes
                End If

                For Each associatedType In GetAssociatedObjectWriters(objectType)
                    Dim FindType As Type = associatedType
                    ' A writer is skipped when an already added type derives from it. If
                    ' ChildWriter, which derives from BaseWriter, comes first, BaseWriter is
                    ' dropped. In the reverse order both are kept.
                    If Not resolvedObjectWriterTypes.Any(Function(alreadyFoundType) FindType.IsAssignableFrom(alreadyFoundType)) Then
                        resolvedObjectWriterTypes.Add(associatedType)
                    End If
                Next
            End SyncLock

            Return resolvedObjectWriterTypes
        End Function

        ''' <summary>
        ''' Resolves the object writers for the specified <see cref="Type"/> by enumerating registered and default writers filtered by adding the constraint on the specified type argument.
        ''' </summary>
        ''' <typeparam name="T">Specifies the type constraint.</typeparam>
        Public Function ResolveObjectWriters(Of T As ObjectWriter)(objectType As Type) As List(Of Type)
            Dim constraintType As Type = GetType(T)

            If objectType Is Nothing Then
                Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
            End If

            Dim resolvedObjectWriterTypes As List(Of Type) = Nothing

            SyncLock m_RegisteredObjectWriters
                If GetOrCreateResolvedObjectWriterTypesFromCache(objectType, constraintType, resolvedObjectWriterTypes) Then
                    Return resolvedObjectWriterTypes
                End If

                For Each associatedType In GetAssociatedObjectWriters(objectType)
                    Dim FindType As Type = associatedType
                    ' Same rule as the unfiltered overload, with writers not assignable to T
                    ' excluded before the derivation test.
                    If constraintType.IsAssignableFrom(FindType) AndAlso Not resolvedObjectWriterTypes.Any(Function(alreadyFoundType) FindType.IsAssignableFrom(alreadyFoundType)) Then
                        resolvedObjectWriterTypes.Add(associatedType)
                    End If
                Next
            End SyncLock

            Return resolvedObjectWriterTypes
        End Function

        Private Function GetOrCreateResolvedObjectWriterTypesFromCache(objectType As Type, filterType As Type, ByRef resolvedObjectWriters As List(Of Type)) As Boolean
            ' Unfiltered results are keyed by the resolver's own type. It cannot derive from
            ' ObjectWriter, so the key never collides with a constraint type.
            If filterType Is Nothing Then
                filterType = Me.GetType
            End If

            SyncLock m_CachedResolvedObjectWriterTypes
                Dim Existing As Dictionary(Of Type, List(Of Type)) = Nothing

                If Not m_CachedResolvedObjectWriterTypes.TryGetValue(objectType, Existing) Then
                    resolvedObjectWriters = New List(Of Type)

                    Existing = New Dictionary(Of Type, List(Of Type)) From {{filterType, resolvedObjectWriters}}

                    m_CachedResolvedObjectWriterTypes.Add(objectType, Existing)

                    ' False tells the caller that the list is newly cached and empty and must be
                    ' filled now.
                    Return False
                Else
                    If Not Existing.TryGetValue(filterType, resolvedObjectWriters) Then
                        resolvedObjectWriters = New List(Of Type)

                        Existing.Add(filterType, resolvedObjectWriters)

                        Return False
                    End If
                End If

                Return True
            End SyncLock
        End Function

    End Class
End Namespace
