' Maps object types to ObjectReader types and creates readers, alongside a reader tree that holds
' shared services and a scope that carries a reading context. ObjectReaderResolver merges
' associations added through RegisterObjectReader with ObjectReaderAttribute declarations, filters
' them by a requested reader base type and caches each stage per object type. Instance caches are
' used only under the lock on m_RegisteredObjectReaders, and any registration or StrictResolution
' change clears them. Attribute-derived associations sit in a shared cache with its own lock,
' which nothing here clears. CreateReader instantiates the first resolved reader and links it to
' this resolver.
Imports System.Reflection
Imports System.Resources

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace ObjectRead

  Public Class ObjectReaderResolver
    ''' <summary>
    ''' Explicit registrations; this instance is also the lock object that guards every instance
    ''' cache below.
    ''' </summary>
    Private m_RegisteredObjectReaders As New RuntimeTypeAssociationCollection
    Private m_StrictResolution As Boolean = False
    ''' <summary>
    ''' Per object type: the registrations merged with the attribute defaults, built once by
    ''' GetAssociatedObjectReaders.
    ''' </summary>
    Private ReadOnly m_CachedObjectReaderAssociations As New Dictionary(Of Type, RuntimeTypeAssociationCollection)
    ''' <summary>
    ''' Per object type: the reader types taken from the merged associations, before filtering or
    ''' de-duplication.
    ''' </summary>
    Private ReadOnly m_CachedObjectReaderTypes As New Dictionary(Of Type, List(Of Type))
    ''' <summary>
    ''' Per object type, then per filter type: the resolved, de-duplicated reader list returned to
    ''' callers; the unfiltered overload keys its entry by the resolver's own type.
    ''' </summary>
    Private ReadOnly m_CachedResolvedObjectReaderTypes As New Dictionary(Of Type, Dictionary(Of Type, List(Of Type)))

    Public Shared ReadOnly Property [Default] As New ObjectReaderResolver

    ''' <summary>
    ''' Shared by all resolvers and locked on itself; it keeps attribute-derived associations
    ''' separately for strict and non-strict lookups.
    ''' </summary>
    Private Shared _CachedDefaultObjectReaderAssociations As New Dictionary(Of Type, DefaultAssociationCacheEntry)

    ''' <summary>
    ''' The inverse of this flag is passed as the inherit switch to the attribute lookups and to
    ''' GetAssociatedTypes, so True ignores attributes declared on base classes.
    ''' </summary>
    Public Property StrictResolution As Boolean
      Get
        Return m_StrictResolution
      End Get
      Set(ByVal value As Boolean)
        SyncLock m_RegisteredObjectReaders
          ' Caches are dropped only on an actual change, because every cached result depends on
          ' this flag.
          If m_StrictResolution <> value Then
            m_StrictResolution = value
            ClearCachedObjectReaders()
          End If
        End SyncLock
      End Set
    End Property

    Public Sub New()
      Me.New(False)
    End Sub

    Public Sub New(ByVal stricResolution As Boolean)
      ' Set through the property; since the field starts False, passing False clears nothing.
      Me.StrictResolution = stricResolution
    End Sub

    Public Function GetObjectReaderAttributes(ByVal objectType As Type) As List(Of ObjectReaderAttribute)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      ' With StrictResolution off, attributes inherited from base types are included as well.
      Return objectType.GetCustomAttributes(GetType(ObjectReaderAttribute), Not Me.StrictResolution).Cast(Of ObjectReaderAttribute).ToList
    End Function

    Public Function GetObjectReaderAttributes(Of T As ObjectReader)(ByVal objectType As Type) As List(Of ObjectReaderAttribute)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      ' Keeps only attributes that name a reader assignable to T; attributes with no reader are
      ' dropped.
      Return Me.GetObjectReaderAttributes(objectType).Where(Function(a) a.HasReader AndAlso GetType(T).IsAssignableFrom(a.ReaderType)).ToList
    End Function

    Public Function GetDefaultObjectReaders(ByVal objectType As Type) As List(Of Type)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      Dim types As New List(Of Type)
      For Each att As ObjectReaderAttribute In Me.GetObjectReaderAttributes(objectType)
        ' Attributes declared with a null reader type contribute nothing.
        If att.HasReader Then types.Add(att.ReaderType)
      Next
      Return types
    End Function

    Public Function GetDefaultObjectReaders(Of T)(ByVal objectType As Type) As List(Of Type)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      Return Me.GetDefaultObjectReaders(objectType).Where(Function(r) GetType(T).IsAssignableFrom(r)).ToList
    End Function

    ''' <summary>
    ''' Lazily holds one association collection per resolution mode for a single object type;
    ''' Nothing means that mode has not been built yet.
    ''' </summary>
    Private Class DefaultAssociationCacheEntry
      Public Property StrictAssociations As RuntimeTypeAssociationCollection
      Public Property NonStrictAssociations As RuntimeTypeAssociationCollection
    End Class

    Private Function GetDefaultObjectReadersAsRegisteredObjectReaders(ByVal objectType As Type) As RuntimeTypeAssociationCollection
      ' Read once, so the mode stays the same for the whole lookup even if the property changes
      ' meanwhile.
      Dim strictResolution = Me.StrictResolution

      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))

      SyncLock _CachedDefaultObjectReaderAssociations
        Dim cacheEntry As DefaultAssociationCacheEntry = Nothing
        If Not _CachedDefaultObjectReaderAssociations.TryGetValue(objectType, cacheEntry) Then
          cacheEntry = New DefaultAssociationCacheEntry
          _CachedDefaultObjectReaderAssociations.Add(objectType, cacheEntry)
        End If
        Dim associationCacheHolder As RuntimeTypeAssociationCollection
        If strictResolution Then
          If cacheEntry.StrictAssociations IsNot Nothing Then
            ' Returns the shared cached collection itself, which other resolvers also receive.
            Return cacheEntry.StrictAssociations
          End If
          ' Stored before it is filled; filling finishes inside the lock, so no other caller sees
          ' it half built.
          cacheEntry.StrictAssociations = New RuntimeTypeAssociationCollection
          associationCacheHolder = cacheEntry.StrictAssociations
        Else
          If cacheEntry.NonStrictAssociations IsNot Nothing Then
            Return cacheEntry.NonStrictAssociations
          End If
          cacheEntry.NonStrictAssociations = New RuntimeTypeAssociationCollection
          associationCacheHolder = cacheEntry.NonStrictAssociations
        End If
        ' Each declaration info pairs a declaring type with its ObjectReaderAttribute instances;
        ' the inherit flag mirrors GetObjectReaderAttributes.
        For Each attribute As AttributeDeclarationInfo In AttributeTools.GetAttributeDeclarationInfo(objectType, GetType(ObjectReaderAttribute), Not strictResolution)
          Dim t = New RuntimeTypeAssociation(attribute.Type)
          For Each attr As ObjectReaderAttribute In attribute.Attributes
            If attr.HasReader Then t.AssociatedTypes.Add(attr.ReaderType)
          Next
          ' A nonzero count converts to True; declaring types whose attributes name no reader are
          ' left out of the collection.
          If t.AssociatedTypes.Count Then
            associationCacheHolder.Add(t)
          End If
        Next

        Return associationCacheHolder
      End SyncLock
    End Function

    ''' <summary>
    ''' Associates a specific <see cref="ObjectReader" /> type to an object, used to instantiate
    ''' readers for deserializing objects later.
    ''' </summary>
    ''' <param name="objectType">
    ''' A <see cref="System.Type" />.
    ''' The type of object to associate to.
    ''' </param>
    ''' <param name="readerType">
    ''' A <see cref="ObjectReader" />.
    ''' The reader type to register/associate with the object type.
    ''' </param>
    Public Sub RegisterObjectReader(ByVal objectType As Type, ByVal readerType As Type)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      If readerType Is Nothing Then Throw New ArgumentNullException("readerType", String.Format("{0} argument cannot be null.", "readerType"))
      ' Guarantees that every registered reader can later be cast to ObjectReader in CreateReader.
      If Not GetType(ObjectReader).IsAssignableFrom(readerType) Then Throw New InvalidOperationException(String.Format("{0} does not inherit from {1}.", readerType.FullName, "ObjectReader"))

      SyncLock m_RegisteredObjectReaders
        ' All cached results are dropped, since derived types may inherit this registration; the
        ' next lookup rebuilds them.
        ClearCachedObjectReaders()
        m_RegisteredObjectReaders.Add(New RuntimeTypeAssociation(objectType, readerType))
      End SyncLock
    End Sub

    Public Function UnregisterObjectReader(ByVal objectType As Type, ByVal readerType As Type) As Boolean
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      If readerType Is Nothing Then Throw New ArgumentNullException("readerType", String.Format("{0} argument cannot be null.", "readerType"))

      SyncLock m_RegisteredObjectReaders
        ' Caches are cleared even when nothing ends up removed.
        ClearCachedObjectReaders()
        ' Returns whether the collection reported removing a matching association.
        Return m_RegisteredObjectReaders.Remove(New RuntimeTypeAssociation(objectType, readerType))
      End SyncLock
    End Function

    ''' <summary>
    ''' Callers hold the lock on m_RegisteredObjectReaders.
    ''' </summary>
    Private Sub ClearCachedObjectReaders()
      m_CachedObjectReaderAssociations.Clear()
      m_CachedObjectReaderTypes.Clear()
      m_CachedResolvedObjectReaderTypes.Clear()
    End Sub

    Public Function GetRegisteredObjectReaders(ByVal objectType As Type) As List(Of Type)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      SyncLock m_RegisteredObjectReaders
        ' Only explicit registrations; attribute defaults are not included here, unlike
        ' ResolveObjectReaders.
        Return m_RegisteredObjectReaders.GetAssociatedTypes(objectType, Not Me.StrictResolution)
      End SyncLock
    End Function

    Public Function GetRegisteredObjectReaders(Of T)(ByVal objectType As Type) As List(Of Type)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      Return Me.GetRegisteredObjectReaders(objectType).Where(Function(r) GetType(T).IsAssignableFrom(r)).ToList
    End Function

    Public Function HasReader(Of T As ObjectReader)(ByVal objectType As Type) As Boolean
      ' Runs the full resolution, so the result is cached for later calls.
      Return (Me.GetReaderType(Of T)(objectType) IsNot Nothing)
    End Function

    Public Function GetReaderType(Of T As ObjectReader)(ByVal objectType As Type) As Type
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))

      ' The first type in resolved order wins, so resolution order decides which reader is used.
      Dim resolvedType As Type = Me.ResolveObjectReaders(Of T)(objectType).FirstOrDefault

      If resolvedType IsNot Nothing Then
        Return resolvedType
      End If
      Return Nothing
    End Function

    Public Function CreateReader(Of T As ObjectReader)(ByVal objectType As Type) As T
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      Dim readerType As Type = Me.GetReaderType(Of T)(objectType)
      If readerType Is Nothing Then Throw New InvalidOperationException(String.Format("{0} does not have a reader of type {1}.", objectType.FullName, GetType(T).Name))
      ' Requires a public parameterless constructor on the reader type; otherwise Activator
      ' throws.
      Dim reader = DirectCast(Activator.CreateInstance(readerType), ObjectReader)
      ' Links the reader back to the resolver that created it.
      reader.ReaderResolver = Me
      Return CType(reader, T)
    End Function

    ''' <summary>
    ''' Builds the merged associations for the type when they are not cached, then extracts its
    ''' reader types; both results stay cached until the next clear. SyncLock is reentrant, so
    ''' callers already holding the lock can call it.
    ''' </summary>
    Private Function GetAssociatedObjectReaders(ByVal objectType As Type) As List(Of Type)
      Dim types As List(Of Type) = Nothing
      SyncLock m_RegisteredObjectReaders
        If Not m_CachedObjectReaderTypes.TryGetValue(objectType, types) Then
          Dim associations As RuntimeTypeAssociationCollection = Nothing
          If Not m_CachedObjectReaderAssociations.TryGetValue(objectType, associations) Then
            ' Combines the explicit registrations with the shared attribute-derived collection for
            ' this type.
            associations = RuntimeTypeAssociationCollection.Merge(m_RegisteredObjectReaders, Me.GetDefaultObjectReadersAsRegisteredObjectReaders(objectType))
            m_CachedObjectReaderAssociations.Add(objectType, associations)
          End If
          types = associations.GetAssociatedTypes(objectType, Not Me.StrictResolution)
          m_CachedObjectReaderTypes.Add(objectType, types)
        End If
      End SyncLock
      Return types
    End Function

    ''' <summary>
    ''' Fills the list handed out by the cache in place, so the cached entry holds the finished
    ''' result once the lock is released.
    ''' </summary>
    Public Function ResolveObjectReaders(ByVal objectType As Type) As List(Of Type)
      Dim types As List(Of Type) = Nothing
      SyncLock m_RegisteredObjectReaders
        If Me.GetOrCreateResolvedObjectReaderTypesFromCache(objectType, Nothing, types) Then
          Return types
        End If
        For Each t As Type In Me.GetAssociatedObjectReaders(objectType)

          Dim targetType = t

          ' Skips t if an already kept type is t or derives from it. Example: with associated
          ' types [DerivedReader, BaseReader], BaseReader is skipped; with [BaseReader,
          ' DerivedReader] both are kept, so earlier entries take priority.
          If Not types.Any(AddressOf targetType.IsAssignableFrom) Then types.Add(t)

        Next
      End SyncLock
      Return types
    End Function

    Public Function ResolveObjectReaders(Of T As ObjectReader)(ByVal objectType As Type) As List(Of Type)
      Dim filterType = GetType(T)
      If objectType Is Nothing Then Throw New ArgumentNullException("objectType", String.Format("{0} argument cannot be null.", "objectType"))
      Dim types As List(Of Type) = Nothing
      SyncLock m_RegisteredObjectReaders
        ' GetType(T) is the cache key, so each reader base type gets its own resolved list per
        ' object type.
        If Me.GetOrCreateResolvedObjectReaderTypesFromCache(objectType, filterType, types) Then
          Return types
        End If
        For Each readerType As Type In Me.GetAssociatedObjectReaders(objectType)

          Dim targetType = readerType

          ' Filters to readers assignable to T first, then applies the same de-duplication as the
          ' unfiltered overload.
          If GetType(T).IsAssignableFrom(readerType) AndAlso Not types.Any(AddressOf targetType.IsAssignableFrom) Then types.Add(readerType)

        Next

      End SyncLock
      Return types
    End Function

    ''' <summary>
    ''' Returns True with the cached list when one exists. Otherwise it stores a new empty list
    ''' under the keys, hands it out through the ByRef argument and returns False, so the caller
    ''' fills it.
    ''' </summary>
    Private Function GetOrCreateResolvedObjectReaderTypesFromCache(ByVal objectType As Type, ByVal filterType As Type, ByRef resolvedObjectWriters As List(Of Type)) As Boolean

      ' A null filter is replaced by the resolver's own type, which cannot clash with an
      ' ObjectReader filter because the resolver does not derive from ObjectReader.
      If filterType Is Nothing Then filterType = Me.GetType

      SyncLock Me.m_CachedResolvedObjectReaderTypes
        Dim cache As Dictionary(Of Type, List(Of Type)) = Nothing
        If Not m_CachedResolvedObjectReaderTypes.TryGetValue(objectType, cache) Then
          resolvedObjectWriters = New List(Of Type)
          cache = New Dictionary(Of Type, List(Of Type))() From {{filterType, resolvedObjectWriters}}
          m_CachedResolvedObjectReaderTypes.Add(objectType, cache)
          Return False
        End If

        If Not cache.TryGetValue(filterType, resolvedObjectWriters) Then
          resolvedObjectWriters = New List(Of Type)
          cache.Add(filterType, resolvedObjectWriters)
          Return False
        End If
      End SyncLock

      Return True
    End Function

  End Class

  ''' <summary>
  ''' Exposes a way of obtaining a service from a <see cref="ObjectReadingContext"/>
  ''' through a scope.
  ''' </summary>
  ''' <remarks>
  ''' The <see cref="ObjectReadingContext"/> can be obtained inside a scope
  ''' using the ConcurrentExecutionContext.
  ''' Developers can use this class to avoid dealing with the complication that can 
  ''' rise from tracking nested scopes.
  ''' </remarks>
  Public Class ObjectReadingContextInjectionScope
    Inherits ConcurrentExecutionScope

    Private m_Context As ObjectReadingContext

    Public ReadOnly Property Context As ObjectReadingContext
      Get
        Return m_Context
      End Get
    End Property

    ''' <summary>
    ''' Reinterprets the base scope links as this type; DirectCast passes Nothing through but throws
    ''' InvalidCastException if a linked scope is of another type.
    ''' </summary>
    Public Overloads ReadOnly Property FirstScope As ObjectReadingContextInjectionScope
      Get
        Return DirectCast(MyBase.FirstScope, ObjectReadingContextInjectionScope)
      End Get
    End Property

    Public Overloads ReadOnly Property LastScope As ObjectReadingContextInjectionScope
      Get
        Return DirectCast(MyBase.LastScope, ObjectReadingContextInjectionScope)
      End Get
    End Property

    Public Overloads ReadOnly Property PreviousScope As ObjectReadingContextInjectionScope
      Get
        Return DirectCast(MyBase.PreviousScope, ObjectReadingContextInjectionScope)
      End Get
    End Property

    Public Overloads ReadOnly Property NextScope As ObjectReadingContextInjectionScope
      Get
        Return DirectCast(MyBase.NextScope, ObjectReadingContextInjectionScope)
      End Get
    End Property

    ''' <summary>
    ''' Create an <see cref="ObjectReadingContextInjectionScope"/>.
    ''' </summary>
    Public Sub New(ByVal context As ObjectReadingContext)
      ' Every instance uses the same shared monitor instance.
      MyBase.New(ObjectReadingContextInjectionMonitor.Instance)
      m_Context = context
    End Sub
  End Class

  ''' <summary>
  ''' A tree of ObjectReader nodes that also owns a list of service objects, which are disposed when
  ''' unregistered.
  ''' </summary>
  Public Class ObjectReaderTree
    Inherits Tree(Of ObjectReader)

    Private m_Services As New List(Of Object)

    Public ReadOnly Property Services As IEnumerable(Of Object)
      Get
        Return m_Services
      End Get
    End Property

    Public Sub RegisterService(ByVal service As Object)
      m_Services.Add(service)
    End Sub

    Public Function UnregisterService(ByVal service As Object) As Boolean
      ' Removes only the first equal occurrence.
      Dim isRemoved As Boolean = m_Services.Remove(service)

      If isRemoved Then
        ' A removed service that implements IDisposable is disposed here, so unregistering ends
        ' its life.
        If TypeOf (service) Is IDisposable Then service.Dispose()
      End If
      Return isRemoved
    End Function

    Public Sub UnregisterAllServices()
      ' Works on a snapshot because each call removes from the list, and the reverse order
      ' disposes the most recently registered services first. A service registered twice is
      ' removed, and disposed, twice.
      For Each context As Object In m_Services.ToArray.Reverse
        UnregisterService(context)
      Next
    End Sub

    Public Function HasService(Of T)() As Boolean
      Return m_Services.OfType(Of T).Any
    End Function

    Public Function GetService(Of T)() As T
      ' Returns the earliest registered match, or the default of T when there is none.
      Return m_Services.OfType(Of T).FirstOrDefault
    End Function

  End Class

End Namespace
