Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Services

''' <summary>
''' Base of the network object tree. The owner is set at construction or through SetOwner, child
''' collections are created on first use, and services are found by type.
''' </summary>
<DebuggerDisplay("Name = {Name}   Owner={Owner.Name}")>
Public MustInherit Class RootEntity
    Implements Braretix.Shared.Tools.ISupportsQueryPath, INetworkObject, IChildObjectCollectionManager

    Private m_SubObjects As NetworkObjectCollectionCollection
    Private m_Owner As RootEntity
    Private m_CacheValues As Hashtable
    Private m_Tag As Object

    ''' <summary>
    '''     Provides to users a friendly name for the given entity.
    ''' </summary>
    Public MustOverride Property Name As String

    ''' <summary>
    ''' Through INetworkObject the name is the programmatic name, and the setter ignores every
    ''' assignment.
    ''' </summary>
    Private Property INetworkObject_Name As String Implements INetworkObject.Name
        Get
            Return ProgrammaticName
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    '''     Provides to code a unique identifier for the entity. Programmer can assume this is unique in the parent container.
    ''' </summary>
    Public Overridable ReadOnly Property ProgrammaticName() As String
        Get
            ' Defaults to the user name. Override it when the user name may not be unique in
            ' the container, because Path and relative paths are built from this value.
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Computed on every call by walking the owners, e.g. Root, Device and Point give "Root",
    ''' separator, "Device", separator, "Point". The root gets no leading separator.
    ''' </summary>
    Public ReadOnly Property Path() As String Implements INetworkObject.Path
        Get
            If Owner Is Nothing Then Return ProgrammaticName
            Return Owner.Path & DataObjectServer.ObjectPathSeparator & ProgrammaticName
        End Get
    End Property

    'Implementation in subclasses
    Public MustOverride ReadOnly Property QueryPath As String Implements Braretix.Shared.Tools.ISupportsQueryPath.QueryPath

    Public ReadOnly Property Owner() As RootEntity
        Get
            Return m_Owner
        End Get
    End Property

    ''' <summary>
    ''' Returns this object if it is the server, else the nearest server among its owners, else
    ''' Nothing for a tree that has no server at its root.
    ''' </summary>
    Public ReadOnly Property ObjectServer() As DataObjectServer
        Get
            If TypeOf Me Is DataObjectServer Then Return CType(Me, DataObjectServer)
            If TypeOf Owner Is DataObjectServer Then Return CType(Owner, DataObjectServer)
            If Owner Is Nothing Then Return Nothing
            Return Owner.ObjectServer
        End Get
    End Property

    ''' <summary>
    '''     Provides a list of child objects that can be contained in this object.
    ''' </summary>
    Public ReadOnly Property SubObjects() As NetworkObjectCollectionCollection
        Get
            ' Created on first access, so reading HasChildren also allocates it.
            If m_SubObjects Is Nothing Then m_SubObjects = New NetworkObjectCollectionCollection()
            Return m_SubObjects
        End Get
    End Property

    ''' <summary>
    ''' Counts child collections, not objects, so this is True once any collection is
    ''' registered, even an empty one.
    ''' </summary>
    Public ReadOnly Property HasChildren() As Boolean
        Get
            Return (SubObjects.Count > 0)
        End Get
    End Property

    Public Property Tag As Object
        Get
            Return m_Tag
        End Get
        Set(value As Object)
            m_Tag = value
        End Set
    End Property

    Protected Sub New(ByVal owner As RootEntity)
        m_Owner = owner
    End Sub

    '''<summary>
    '''     When adding an object in a container, it first checks with the container if the object can belong to this container.
    '''     This has for effect that the objects should not be added by code directly to the collection, but using the SubObjects.Add
    '''     because it will enforce the right business rules.
    '''</summary>
    ''' <remarks>
    ''' Default implementation is never rejecting anything
    ''' </remarks>
    Friend Overridable Function IsChildValidInCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean Implements IChildObjectCollectionManager.IsChildValidInCollection
        ' Returning False rejects the child. Subclasses override this to enforce which objects
        ' a container accepts.
        Return True
    End Function

    ''' <summary>
    ''' Provides a string representation for humans to view a data item tree.
    ''' </summary>
    ''' <remarks>
    ''' Default implementation is the name by itself.
    ''' </remarks>
    Public Overridable Function Display() As String
        Return Name
    End Function

    ''' <summary>
    ''' Exposes the typed Owner through the interface member.
    ''' </summary>
    Private ReadOnly Property Owner1() As INetworkObject Implements INetworkObject.Owner
        Get
            Return Owner
        End Get
    End Property

    ''' <summary>
    ''' Provides access to an owner of the desired eneterity type.
    ''' </summary>
    ''' <typeparam name="T">Expected Type</typeparam>
    ''' <remarks>
    ''' Shortcut to improve readability instead of doing .Owner.Owner.Owner
    ''' </remarks>
    Public Function GetOwnerOfType(Of T As INetworkObject)() As T Implements INetworkObject.GetOwnerOfType
        ' The search starts at the direct owner and never tests this object. It returns
        ' Nothing when no ancestor is a T.
        If Owner Is Nothing Then Return Nothing
        If TypeOf CObj(Owner) Is T Then Return DirectCast(CObj(Owner), T)
        Return Owner.GetOwnerOfType(Of T)()
    End Function

    ''' <summary>
    ''' Gets a parent of a specific type in the hierarchy of the parents.
    ''' </summary>
    Public Function GetOwnerOfType(type As Type) As INetworkObject Implements INetworkObject.GetOwnerOfType
        'base case
        If Owner Is Nothing Then Return Nothing

        'Starts by direct owner
        If type.IsAssignableFrom(Owner.GetType()) Then Return Owner
        ' Like the generic overload, this skips this object and returns Nothing once the root
        ' is passed without a match.
        Return Owner.GetOwnerOfType(type)
    End Function

    ''' <summary>
    ''' Gets the root of the current object.
    ''' </summary>
    ''' <remarks>
    ''' This will provider the root of the network tree if the object has a network.
    ''' </remarks>
    Public Function GetRoot() As INetworkObject Implements INetworkObject.GetRoot
        ' An object without an owner is its own root.
        If Owner Is Nothing Then Return Me
        Return Owner.GetRoot()
    End Function

    ''' <summary>
    '''     Provides access to subobject collections without the explicit type.
    ''' </summary>
    Private Function GetChildLists() As System.Collections.Generic.IEnumerable(Of System.Collections.Generic.IEnumerable(Of INetworkObject)) Implements INetworkObject.GetChildLists
        ' Returns one sequence per child collection, in registration order. OfType drops items
        ' that are not INetworkObject.
        Dim results As New List(Of System.Collections.Generic.IEnumerable(Of INetworkObject))

        For Each objectCollection As NetworkObjectCollection In SubObjects
            results.Add(objectCollection.OfType(Of INetworkObject)())
        Next
        Return results
    End Function

    ''' <summary>
    ''' Services are looked up by assignability, not by exact type. When several match, the
    ''' earliest added wins.
    ''' </summary>
    Private m_Services As List(Of Object) = New List(Of Object)

    ''' <summary>
    ''' Adds a service to an entity
    ''' </summary>
    Public Sub AddService(ByVal service As IService) Implements INetworkObject.AddService
        If service Is Nothing Then Return

        ' Replaces the first service of the same type or a derived type, and the new service
        ' goes to the end of the list. A service that only shares an interface is kept.
        Dim existingService As IService = Me.GetService(service.GetType())
        If existingService IsNot Nothing Then m_Services.Remove(existingService)

        m_Services.Add(service)
    End Sub

    ''' <summary>
    ''' Obtains a service from the entity
    ''' </summary>
    Public Function GetService(Of T As IService)() As T Implements INetworkObject.GetService
        ' Returns the first service assignable to T, e.g. the oldest implementation of an
        ' interface, or Nothing when none matches.
        Dim result As Object = m_Services.Find(Function(service As Object)
                                                   Return GetType(T).IsAssignableFrom(service.GetType())
                                               End Function)

        Return CType(result, T)
    End Function

    ''' <summary>
    ''' Obtains a service from the entity
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As IService Implements INetworkObject.GetService
        Dim result As IService = DirectCast(m_Services.Find(Function(service As Object)
                                                                Return serviceType.IsAssignableFrom(service.GetType())
                                                            End Function), IService)

        Return result
    End Function

    ''' <summary>
    ''' Removes a service from the entity
    ''' </summary>
    Public Function RemoveService(Of T As IService)() As T Implements INetworkObject.RemoveService
        ' Only the first matching service is removed; any others assignable to T stay.
        Dim service As T = Me.GetService(Of T)()
        If service IsNot Nothing Then
            m_Services.Remove(service)
        End If

        Return CType(service, T)
    End Function

    ''' <summary>
    ''' Removes a service from the entity
    ''' </summary>
    Public Function RemoveService(ByVal serviceType As Type) As IService Implements INetworkObject.RemoveService
        Dim service As IService = Me.GetService(serviceType)
        If service IsNot Nothing Then
            m_Services.Remove(service)
        End If

        Return DirectCast(service, IService)
    End Function

    '''<summary>
    '''     Browses recursively the list of objects and applies the predicate on each one.
    ''' 
    ''' The resulting enumerable will be in deterministic order : results of its owner first, then its sub-objects (in the order they were added).
    ''' </summary>
    Public Function FindFirstObject(Of T As INetworkObject)(ByVal predicate As Predicate(Of T)) As T Implements INetworkObject.FindFirstObject
        ' Maximum 1 stops the walk at the first match. This object is tested before its
        ' children.
        Return Me.FindObjects(predicate, Nothing, 1).FirstOrDefault()
    End Function

    '''<summary>
    '''     Browses recursively the list of objects and provides the objects matching the predicate.
    ''' 
    ''' The resulting enumerable will be in deterministic order : results of its owner first, then its sub-objects (in the order they were added).
    ''' </summary>
    Public Function FindObjects(Of T As INetworkObject)(ByVal predicate As Predicate(Of T), result As IList(Of T), maximum As Integer) As IEnumerable(Of T) Implements INetworkObject.FindObjects
        ' A caller can pass a list to collect into; the recursion always shares one list. The
        ' walk is depth-first and tests each object before its children. With maximum 0 or
        ' less, only this object itself can be added.
        If result Is Nothing Then result = New List(Of T)()

        'See if this object should be exposed in the result
        'Logical choice if only looking for the object itself: Test this object first
        If TypeOf CObj(Me) Is T Then
            'Yes current owner is supporting the interface
            If predicate(DirectCast(CObj(Me), T)) Then result.Add(DirectCast(CObj(Me), T))
        End If

        For Each objectCollection As NetworkObjectCollection In SubObjects
            'Verify if we have completed our search
            If result.Count >= maximum Then Exit For

            For Each value As INetworkObject In objectCollection
                'Before testing new object, verify if we have completed our search
                If result.Count >= maximum Then Exit For

                ' The children add to the shared list, so their return value is not needed.
                value.FindObjects(predicate, result, maximum)
            Next
        Next

        Return result
    End Function

    '''<summary>
    '''     Gets the path of this object relative to the another object, as it is seen from an UI tree or path provider.
    ''' 
    '''     If persisting the path of an object REFERENCE (as seen from it --s cods for example), it is recommended to used
    '''     a path relative to the owner of the reference that we want to point. This makes the path more readable, and more importantly provides robusteness in
    '''     case of move. The object provided by the relativeToObject is normally the owner of a reference.
    ''' 
    '''     On the contrary when persisting information about an HTML object owned by the scriptenvrionment, a
    '''     path like "devices\ultimate\scripts\toto.htm" must be stored. In this case, the relativeToObject provided would be
    '''     the script environhment.
    ''' 
    '''     Note that when designing the overload to work with names adapted to objects (vs. programmatic names) we would use the user
    '''     names for the names of data objects, but internally (ex. COD file) we would always use a path representing the name. This would avoid the
    '''     problem that a name change in the lifeline of the object would not corrupt other objects referring to it.
    ''' 
    '''     Object like folder, properties or methods are thus addressed only through their programmatic name, since their user name is not required
    '''     to be unique, and does not have a path. This is okay, since we never refer to them in COD files (thus their move in
    '''     the lifeline of the code is not tracked as well).
    '''</summary>
    Public Function GetRelativePath(ByVal relativeToObject As INetworkObject) As String Implements INetworkObject.GetRelativePath
        ' Without this case the relative path of an object to itself would be empty.
        If relativeToObject Is Me Then
            'Special cases used by the UI
            Return ProgrammaticName
        End If

        ' relativeToObject must not be Nothing because its Path is read. The tree paths are
        ' compared with the file-system relative-path helper.
        Dim relativePath As String = Braretix.Shared.Tools.FileSystem.GetRelativePath(Path, relativeToObject.Path)
        'Remove the starting marker
        Return relativePath.TrimStart("."c, "\"c, "/"c)
    End Function

    ''' <summary>
    '''     Provides the first object found from the query path.
    ''' </summary>
    Public Function GetObjectFromQuery(ByVal query As String, ByVal caseSensitive As Boolean) As Object
        Return ObjectTools.GetObjectFromQuery(Me, query, caseSensitive)
    End Function

    ''' <summary>
    '''     Provides the entity from the query path.
    ''' </summary>
    Public Function GetEntityFromQuery(ByVal query As String) As RootEntity
        ' The search is case-insensitive. The result is Nothing when the found object is not a
        ' RootEntity.
        Return TryCast(ObjectTools.GetObjectFromQuery(Me, query, False), RootEntity)
    End Function

    ''' <summary>
    '''     Provides the entity from the query path.
    ''' </summary>
    Public Function GetEntityFromQuery(ByVal query As String, ByVal caseSensitive As Boolean) As RootEntity
        Return TryCast(ObjectTools.GetObjectFromQuery(Me, query, caseSensitive), RootEntity)
    End Function

    ''' <summary>
    '''     Provides the entity of a given type from the query path.
    ''' </summary>
    Public Function GetEntityFromQuery(Of T)(ByVal query As String) As T
        ' The search is case-insensitive.
        Return ObjectTools.GetObjectFromQuery(Of T)(Me, query, False)
    End Function

    ''' <summary>
    '''     Provides the entity of a given type from the query path.
    ''' </summary>
    Public Function GetEntityFromQuery(Of T)(ByVal query As String, ByVal caseSensitive As Boolean) As T
        Return ObjectTools.GetObjectFromQuery(Of T)(Me, query, caseSensitive)
    End Function

    ''' <summary>
    '''     Provides all objects of the expected type from the query path to the requested type.
    ''' </summary>
    Public Function GetAllEntitiesFromQuery(Of T)(ByVal query As String) As List(Of T)
        Return ObjectTools.GetAllObjectsFromQuery(Of T)(Me, query)
    End Function

    ''' <summary>
    '''     Provides all objects of the expected type that are matching the query.
    ''' </summary>
    Public Function GetAllEntitiesFromQuery(ByVal query As String) As List(Of RootEntity)
        Return ObjectTools.GetAllObjectsFromQuery(Of RootEntity)(Me, query)
    End Function

    ''' <summary>
    '''     Gets all occurrences of entities that can match the query based on the query format.
    ''' </summary>
    Public Function GetAllEntitiesFromQuery(Of T)(ByVal query As String, ByVal caseSensitive As Boolean, _
        ByVal maximumNumber As Integer) As List(Of T)
        Return ObjectTools.GetAllObjectsFromQuery(Of T)(Me, query, caseSensitive, maximumNumber)
    End Function

    ''' <summary>
    '''     Gets all occurrences of entities that can match the query based on the query format.
    ''' </summary>
    Public Function GetAllEntitiesFromQuery(ByVal query As String, ByVal caseSensitive As Boolean, _
        ByVal maximumNumber As Integer) As List(Of RootEntity)
        Return ObjectTools.GetAllObjectsFromQuery(Of RootEntity)(Me, query, caseSensitive, maximumNumber)
    End Function

    Public Overrides Function ToString() As String
        ' Overriding Display also changes the text shown in lists and the debugger.
        Return Display()
    End Function

    Protected Sub AddSubObjectCollection(ByVal collection As NetworkObjectCollection)
        ' The order of registration sets the order used by FindObjects and GetChildLists.
        SubObjects.Add(collection)
    End Sub

    Protected Sub RemoveSubObjectCollection(ByVal collection As NetworkObjectCollection)
        SubObjects.Remove(collection)
    End Sub

    ''' <summary>
    ''' Path, ObjectServer and GetRoot are recomputed on each call, so they follow the new owner
    ''' at once. The object is not moved between collections here.
    ''' </summary>
    Protected Sub SetOwner(ByVal owner As RootEntity)
        m_Owner = owner
    End Sub
End Class
