' Keeps a mutable, lock-guarded list of Attribute instances that can be queried by type, added to,
' removed from and batch-changed at run time, with cancelable events before each change and
' notification events after it. Each mutation follows the same path: a cancelable Adding or
' Removing event whose args hold a copy of the input, then an internal step that edits the list
' under the lock and collects what really changed, then Added or Removed plus AttributesChanged,
' raised only when that result is non-empty. An optional type predicate is checked on every add
' and throws before anything changes. The other classes are the event argument types that carry
' these lists.
Imports System.ComponentModel
Imports System.Reflection

Namespace Properties
''' <summary>
''' Queries return new lists built under the lock, so callers can keep or edit them without
''' affecting the collection.
''' </summary>
Public Class DynamicAttributeCollection
    Implements IEnumerable(Of Attribute)

    ''' <summary>
    ''' When Nothing, every attribute type is accepted; see IsAttributeTypeSupported.
    ''' </summary>
    Private m_SupportedAttributeTypePredicate As Predicate(Of Type)
    Private m_Attributes As List(Of Attribute)
    ''' <summary>
    ''' Wrapper created once over m_Attributes; it shows later changes live rather than being a
    ''' snapshot.
    ''' </summary>
    Private m_ReadOnlyAttributes As System.Collections.ObjectModel.ReadOnlyCollection(Of Attribute)
    ''' <summary>
    ''' Guards every read and write of m_Attributes. A caller-supplied object can replace it so
    ''' several collections share one lock, and the Lock property exposes it so callers can hold it
    ''' while walking AsReadOnly.
    ''' </summary>
    Private m_Lock As Object = New Object()

    Public ReadOnly Property SupportedAttributeTypePredicate As Predicate(Of Type)
        Get
            Return m_SupportedAttributeTypePredicate
        End Get
    End Property

    Public ReadOnly Property Lock As Object
        Get
            Return m_Lock
        End Get
    End Property

    Public ReadOnly Property AsReadOnly() As System.Collections.ObjectModel.ReadOnlyCollection(Of Attribute)
        Get
            Return m_ReadOnlyAttributes
        End Get
    End Property

    ''' <summary>
    ''' Adding and Removing carry CancelEventArgs; setting Cancel makes the whole call a no-op and
    ''' suppresses the after-events.
    ''' </summary>
    Public Event AttributesAdding(ByVal sender As Object, ByVal e As DynamicAttributesAddingEventArgs)
    Public Event AttributesAdded(ByVal sender As Object, ByVal e As DynamicAttributesAddedEventArgs)

    Public Event AttributesRemoving(ByVal sender As Object, ByVal e As DynamicAttributesRemovingEventArgs)
    Public Event AttributesRemoved(ByVal sender As Object, ByVal e As DynamicAttributesRemovedEventArgs)

    Public Event AttributesChanged(ByVal sender As Object, ByVal e As DynamicAttributesChangedEventArgs)

    Public Sub New()
        Me.New(Nothing, Nothing, New Attribute() {})
    End Sub

    Public Sub New(ByVal supportedAttributeTypePredicate As Predicate(Of Type))
        Me.New(Nothing, supportedAttributeTypePredicate, New Attribute() {})
    End Sub

    Public Sub New(ByVal lock As Object)
        Me.New(lock, Nothing, New Attribute() {})
    End Sub

    Public Sub New(ByVal lock As Object, ByVal supportedAttributeTypePredicate As Predicate(Of Type))
        Me.New(lock, supportedAttributeTypePredicate, New Attribute() {})
    End Sub

    Public Sub New(ByVal lock As Object, ByVal attribs As IEnumerable(Of Attribute))
        Me.New(lock, Nothing, attribs)
    End Sub

    ''' <summary>
    ''' The other constructors all end here. A Nothing lock keeps the private lock object created by
    ''' the field initializer.
    ''' </summary>
    Public Sub New(ByVal lock As Object, ByVal supportedAttributeTypePredicate As Predicate(Of Type), ByVal attribs As IEnumerable(Of Attribute))
        If lock IsNot Nothing Then
            m_Lock = lock
        End If

        m_SupportedAttributeTypePredicate = supportedAttributeTypePredicate
        m_Attributes = New List(Of Attribute)
        ' Must run before AddAttributes below, which writes into m_Attributes.
        m_ReadOnlyAttributes = m_Attributes.AsReadOnly()

        ' The initial attributes go through the normal add path, so the predicate is enforced and
        ' an unsupported type makes the constructor throw.
        AddAttributes(attribs)
    End Sub

    ''' <summary>
    ''' Has no effect on attributes already stored; only later adds are checked against the new
    ''' predicate.
    ''' </summary>
    Public Sub SetSupportedAttributeTypePredicate(ByVal predicate As Predicate(Of Type))
        m_SupportedAttributeTypePredicate = predicate
    End Sub

    ''' <summary>
    ''' With no predicate, every type is reported as supported and the result is True.
    ''' </summary>
    Public Function IsAttributeTypeSupported(ByVal attributeType As Type) As Boolean
        Dim handler As Predicate(Of Type) = Me.SupportedAttributeTypePredicate    'Work on an eventual multithreaded invokation scenario
        If handler IsNot Nothing Then
            Return handler(attributeType)
        Else
            Return True
        End If
    End Function

    Public Sub ValidateAttributeTypeSupported(ByVal attributeType As Type)
        If Not IsAttributeTypeSupported(attributeType) Then Throw New InvalidOperationException($"Attributes of type {attributeType.FullName} are not supported.")
    End Sub

    Public Function HasAttribute(ByVal attributeType As Type) As Boolean
        Return Me.GetAttributes(attributeType, True).Count > 0
    End Function

    Public Function HasAttribute(ByVal attributeType As Type,
                                 ByVal inherit As Boolean) As Boolean
        Return HasAttribute(attributeType, inherit, False)
    End Function

    ''' <summary>
    ''' Only the first match in insertion order is examined. If checkBooleanAttributeValue is set
    ''' and that match implements IBooleanAttribute, its IsTrue decides the result even though a
    ''' match exists; otherwise any match gives True.
    ''' </summary>
    Public Function HasAttribute(ByVal attributeType As Type, ByVal inherit As Boolean, ByVal checkBooleanAttributeValue As Boolean) As Boolean
        Dim attributeTypeOutput As List(Of Attribute) = Me.GetAttributes(attributeType, inherit)
        If checkBooleanAttributeValue AndAlso
            attributeTypeOutput.Count > 0 AndAlso
            TypeOf (attributeTypeOutput(0)) Is IBooleanAttribute Then Return (CType(attributeTypeOutput(0), IBooleanAttribute)).IsTrue

        Return attributeTypeOutput.Count > 0
    End Function

    Public Function HasAttribute(Of T)() As Boolean
        Return Me.GetAttributes(Of T)(True).Count > 0
    End Function

    ''' <summary>
    ''' Same rule as the non-generic overload; T may be an interface such as IBooleanAttribute
    ''' itself, since matching uses IsAssignableFrom.
    ''' </summary>
    Public Function HasAttribute(Of T)(ByVal inherit As Boolean,
                                         ByVal checkBooleanAttributeValue As Boolean) As Boolean
        Dim attributeTypeOutput As List(Of T) = Me.GetAttributes(Of T)(inherit)
        If checkBooleanAttributeValue AndAlso
            attributeTypeOutput.Count > 0 AndAlso
            TypeOf (attributeTypeOutput(0)) Is IBooleanAttribute Then Return (CType(attributeTypeOutput(0), IBooleanAttribute)).IsTrue

        Return attributeTypeOutput.Count > 0
    End Function

    ''' <summary>
    ''' Returns the first match in insertion order, with inherit fixed to True, or Nothing when none
    ''' matches.
    ''' </summary>
    Public Function GetAttribute(ByVal attributeType As Type) As Attribute
        Dim attributes As List(Of Attribute) = Me.GetAttributes(attributeType, True)
        If attributes.Count <> Nothing Then Return attributes(0)

        Return Nothing
    End Function

    ''' <summary>
    ''' With no match the result is the default of T, which is Nothing for reference types.
    ''' </summary>
    Public Function GetAttribute(Of T)() As T
        Dim attributes As List(Of T) = Me.GetAttributes(Of T)(True)
        If attributes.Count <> Nothing Then Return attributes(0)

        Return Nothing
    End Function

    Public Function GetAttribute(ByVal attributeType As Type, ByVal inherit As Boolean) As Attribute
        Dim attributes As List(Of Attribute) = Me.GetAttributes(attributeType, inherit)

        If attributes.Count <> Nothing Then Return attributes(0)

        Return Nothing
    End Function

    Public Function GetAttribute(Of T)(ByVal inherit As Boolean) As T
        Dim attributes As List(Of T) = Me.GetAttributes(Of T)(inherit)
        If attributes.Count <> Nothing Then Return attributes(0)

        Return Nothing
    End Function

    Public Function GetAttributes(ByVal attributeType As Type) As List(Of Attribute)
        Return Me.GetAttributes(attributeType, True)
    End Function

    Public Function GetAttributes(Of T)() As List(Of T)
        Return Me.GetAttributes(Of T)(True)
    End Function

    ''' <summary>
    ''' Copies matches into a new list while holding the lock, so the result stays valid after later
    ''' changes to the collection.
    ''' </summary>
    Public Function GetAttributes(ByVal attributeType As Type, ByVal inherit As Boolean) As List(Of Attribute)
        Dim attributes As New List(Of Attribute)()

        SyncLock Me.m_Lock
            For Each attribute As Attribute In Me.m_Attributes
                ' inherit True matches the type itself, derived types and implemented interfaces;
                ' inherit False needs the exact runtime type. Example: a stored subclass of
                ' DescriptionAttribute is found by GetAttributes(GetType(DescriptionAttribute),
                ' True) but not with False.
                If inherit AndAlso attributeType.IsAssignableFrom(attribute.GetType()) Then
                    attributes.Add(attribute)
                ElseIf Not inherit AndAlso attribute.GetType() Is attributeType Then
                    attributes.Add(attribute)
                End If
            Next
        End SyncLock

        Return attributes
    End Function

    ''' <summary>
    ''' The generic form applies the same matching to GetType(T), so T need not derive from
    ''' Attribute.
    ''' </summary>
    Public Function GetAttributes(Of T)(ByVal inherit As Boolean) As List(Of T)
        Dim attributes As New List(Of T)()

        SyncLock Me.m_Lock
            For Each attribute As Attribute In Me.m_Attributes
                If inherit AndAlso GetType(T).IsAssignableFrom(attribute.GetType()) Then
                    ' The cast goes through Object because T is unconstrained and cannot be
                    ' converted from Attribute directly.
                    attributes.Add(CType(CObj(attribute), T))
                ElseIf Not inherit AndAlso attribute.GetType() Is GetType(T) Then
                    attributes.Add(CType(CObj(attribute), T))
                End If
            Next
        End SyncLock

        Return attributes
    End Function

    ''' <summary>
    ''' The single-attribute and plain overloads default overwrite to True.
    ''' </summary>
    Public Sub AddAttribute(ByVal attr As Attribute)
        AddAttributes({attr}, True)
    End Sub

    Public Sub AddAttribute(ByVal attr As Attribute, overwrite As Boolean)
        AddAttributes({attr}, overwrite)
    End Sub

    Public Sub AddAttributes(ByVal attrs As IEnumerable(Of Attribute))
        AddAttributes(attrs, True)
    End Sub

    ''' <summary>
    ''' The args copy attrs into a list, so handlers see the input but editing e.Attributes does not
    ''' change what is added; InternalAddAttributes reads attrs again.
    ''' </summary>
    Public Sub AddAttributes(ByVal attrs As IEnumerable(Of Attribute), overwrite As Boolean)
        Dim e As New DynamicAttributesAddingEventArgs(attrs, overwrite)
        OnAttributesAdding(e)
        If Not e.Cancel Then
            Dim addedAttributes As New List(Of Attribute)
            InternalAddAttributes(attrs, overwrite, addedAttributes)
            ' Nothing is announced when every attribute was skipped as a duplicate.
            If addedAttributes.Count > 0 Then
                OnAttributesAdded(New DynamicAttributesAddedEventArgs(addedAttributes))
                OnAttributesChanged(New DynamicAttributesChangedEventArgs(addedAttributes, Nothing))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs entirely under the lock. The nested GetAttribute call takes the same lock again, which
    ''' SyncLock allows on the same thread.
    ''' </summary>
    Private Sub InternalAddAttributes(ByVal attrs As IEnumerable(Of Attribute), overwrite As Boolean, ByVal addedAttributes As List(Of Attribute))
        SyncLock Me.m_Lock
            For Each attr As Attribute In attrs
                Dim valid As Boolean = True
                ' The lookup uses inherit True, so an existing attribute whose type derives from
                ' attr's type also counts as present, and only the first such match is considered.
                Dim existingAttribute As Attribute = Me.GetAttribute(attr.GetType)
                ' With no existing match, or when the type has no AttributeUsageAttribute, the
                ' attribute is appended unconditionally.
                If existingAttribute IsNot Nothing AndAlso
                    attr.GetType.IsDefined(GetType(AttributeUsageAttribute), True) Then
                    Dim attributeUsageReference As AttributeUsageAttribute = CType(attr.GetType.GetCustomAttributes(GetType(AttributeUsageAttribute), True)(0), AttributeUsageAttribute)
                    ' An existing match is replaced only when the type disallows multiples and
                    ' overwrite is True. In every other case, including AllowMultiple True, the
                    ' new attribute is skipped and not reported as added.
                    If Not attributeUsageReference.AllowMultiple AndAlso overwrite Then
                        m_Attributes.Remove(existingAttribute)
                    Else
                        valid = False
                    End If
                End If
                If valid Then
                    m_Attributes.Add(attr)
                    addedAttributes.Add(attr)
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Validation runs before the event is raised, so an unsupported type throws
    ''' InvalidOperationException and neither handlers nor the list see the batch.
    ''' </summary>
    Protected Overridable Sub OnAttributesAdding(ByVal e As DynamicAttributesAddingEventArgs)
        If Me.SupportedAttributeTypePredicate IsNot Nothing Then
            ' Each distinct runtime type is validated once, however many attributes of it the
            ' batch holds.
            For Each attributeType As Type In (From attr As Attribute In e.Attributes Select attrType = attr.GetType).Distinct
                ValidateAttributeTypeSupported(attributeType)
            Next
        End If

        RaiseEvent AttributesAdding(Me, e)
    End Sub

    Protected Overridable Sub OnAttributesAdded(ByVal e As DynamicAttributesAddedEventArgs)
        RaiseEvent AttributesAdded(Me, e)
    End Sub

    Public Sub RemoveAttribute(ByVal attr As Attribute)
        RemoveAttributes({attr})
    End Sub

    Public Sub RemoveAttribute(ByVal attributeType As Type)
        RemoveAttribute(attributeType, True)
    End Sub

    Public Sub RemoveAttribute(Of T)()
        RemoveAttribute(Of T)(True)
    End Sub

    ''' <summary>
    ''' Removes only the first match; the RemoveAttributes overloads that take a type remove every
    ''' match.
    ''' </summary>
    Public Sub RemoveAttribute(ByVal attributeType As Type, ByVal inherit As Boolean)

        Dim attribute As Attribute = GetAttribute(attributeType, inherit)
        If attribute IsNot Nothing Then RemoveAttributes({attribute})
    End Sub

    Public Sub RemoveAttribute(Of T)(ByVal inherit As Boolean)
        RemoveAttribute(GetType(T), inherit)
    End Sub

    Public Sub RemoveAttributes(ByVal attributeType As Type)
        RemoveAttributes({attributeType}, True)
    End Sub

    Public Sub RemoveAttributes(ByVal attributeType As Type, ByVal inherit As Boolean)
        RemoveAttributes({attributeType}, inherit)
    End Sub

    Public Sub RemoveAttributes(Of T)()
        RemoveAttributes({GetType(T)}, True)
    End Sub

    Public Sub RemoveAttributes(Of T)(ByVal inherit As Boolean)
        RemoveAttributes({GetType(T)}, inherit)
    End Sub

    ''' <summary>
    ''' Matches are gathered under separate lock acquisitions, then removed in one batch.
    ''' Overlapping types can list an attribute twice, but the Contains check in
    ''' InternalRemoveAttributes skips the second copy.
    ''' </summary>
    Public Sub RemoveAttributes(ByVal attributeTypes As IEnumerable(Of Type), ByVal inherit As Boolean)
        Dim attributes As New List(Of Attribute)()
        For Each attributeType As Type In attributeTypes
            attributes.AddRange(GetAttributes(attributeType, inherit))
        Next

        RemoveAttributes(attributes)
    End Sub

    ''' <summary>
    ''' Overridable so a derived class can intercept every removal path except ChangeAttributes,
    ''' which calls the internal steps directly.
    ''' </summary>
    Public Overridable Sub RemoveAttributes(ByVal attrs As IEnumerable(Of Attribute))
        Dim e As New DynamicAttributesRemovingEventArgs(attrs)
        OnAttributesRemoving(e)
        If Not e.Cancel Then
            Dim attributesToRemove As New List(Of Attribute)
            InternalRemoveAttributes(attrs, attributesToRemove)
            If attributesToRemove.Count > 0 Then
                OnAttributesRemoved(New DynamicAttributesRemovedEventArgs(attributesToRemove))
                OnAttributesChanged(New DynamicAttributesChangedEventArgs(Nothing, attributesToRemove))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Contains and Remove rely on Attribute.Equals, which compares field values, so a different
    ''' instance with equal values counts as present and the first equal entry in the list is the
    ''' one removed.
    ''' </summary>
    Protected Overridable Sub InternalRemoveAttributes(ByVal attrs As IEnumerable(Of Attribute), ByVal removedAttributes As List(Of Attribute))
        SyncLock Me.m_Lock
            For Each attr As Attribute In attrs
                If m_Attributes.Contains(attr) Then
                    removedAttributes.Add(attr)
                    m_Attributes.Remove(attr)
                End If
            Next
        End SyncLock
    End Sub

    Protected Overridable Sub OnAttributesRemoving(ByVal e As DynamicAttributesRemovingEventArgs)
        RaiseEvent AttributesRemoving(Me, e)
    End Sub

    Protected Overridable Sub OnAttributesRemoved(ByVal e As DynamicAttributesRemovedEventArgs)
        RaiseEvent AttributesRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Changes with a Nothing attribute, and change kinds other than removal and addition, are
    ''' ignored. The changes are split into removals, overwriting additions and non-overwriting
    ''' additions.
    ''' </summary>
    Public Sub ChangeAttributes(ByVal changes As AttributeChangeCollection)
        Dim removals As New List(Of Attribute)
        Dim additionsWithOverwritting As New List(Of Attribute)
        Dim additionsWithoutOverwritting As New List(Of Attribute)
        For Each change As AttributeChangeInfo In changes
            If change.Attribute IsNot Nothing Then
                Select Case True
                    Case TypeOf (change) Is AttributeRemovalChangeInfo
                        removals.Add(change.Attribute)
                    Case TypeOf (change) Is AttributeAdditionChangeInfo
                        If CType(change, AttributeAdditionChangeInfo).AllowAtributeOverrite Then
                            additionsWithOverwritting.Add(change.Attribute)
                        Else
                            additionsWithoutOverwritting.Add(change.Attribute)
                        End If
                End Select
            End If
        Next

        ' All three cancelable events run before anything is edited, and a cancel from any of them
        ' aborts the whole batch. The adding events run even when their lists are empty, so the
        ' predicate check and handlers still run.
        Dim removingEventArg As New DynamicAttributesRemovingEventArgs(removals)
        OnAttributesRemoving(removingEventArg)
        If Not removingEventArg.Cancel Then
            Dim addingOVEventArg As New DynamicAttributesAddingEventArgs(additionsWithOverwritting, True)
            OnAttributesAdding(addingOVEventArg)
            If Not addingOVEventArg.Cancel Then
                Dim addingNOVEventArg As New DynamicAttributesAddingEventArgs(additionsWithoutOverwritting, False)
                OnAttributesAdding(addingNOVEventArg)
                If Not addingNOVEventArg.Cancel Then
                    Dim removedAttributes As New List(Of Attribute)
                    ' Removals are applied before additions, so an attribute removed and re-added
                    ' in the same batch does not count as a duplicate.
                    InternalRemoveAttributes(removals, removedAttributes)
                    Dim addedAttributes As New List(Of Attribute)
                    ' Overwriting additions go first; a non-overwriting addition of a type that
                    ' one of them just added is then skipped.
                    InternalAddAttributes(additionsWithOverwritting, True, addedAttributes)
                    InternalAddAttributes(additionsWithoutOverwritting, False, addedAttributes)

                    ' After-events mirror the single operations, but AttributesChanged fires once,
                    ' carrying both the added and removed lists.
                    If removedAttributes.Count > 0 Then OnAttributesRemoved(New DynamicAttributesRemovedEventArgs(removedAttributes))
                    If addedAttributes.Count > 0 Then OnAttributesAdded(New DynamicAttributesAddedEventArgs(addedAttributes))
                    If removedAttributes.Count > 0 OrElse addedAttributes.Count > 0 Then OnAttributesChanged(New DynamicAttributesChangedEventArgs(addedAttributes, removedAttributes))
                End If
            End If
        End If

    End Sub
    Protected Overridable Sub OnAttributesChanged(ByVal e As DynamicAttributesChangedEventArgs)
        RaiseEvent AttributesChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Enumerates the live list without taking the lock; changing the collection during a loop
    ''' makes the List enumerator throw InvalidOperationException, so callers on several threads
    ''' should hold Lock while iterating.
    ''' </summary>
    Private Function GetAttributesEnumerator() As System.Collections.Generic.IEnumerator(Of Attribute) Implements System.Collections.Generic.IEnumerable(Of Attribute).GetEnumerator
        Return Me.AsReadOnly.GetEnumerator
    End Function

    Private Function _GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.AsReadOnly.GetEnumerator
    End Function

End Class

''' <summary>
''' Pairs a key with its attribute collection for events raised by keyed owners of several
''' collections.
''' </summary>
Public Class DynamicAttributesDictionaryEntryEventArgs(Of TKey)
    Inherits EventArgs

    Private m_Key As TKey
    Private m_Attributes As DynamicAttributeCollection

    Public ReadOnly Property Key As TKey
        Get
            Return m_Key
        End Get
    End Property

    Public ReadOnly Property Attributes As DynamicAttributeCollection
        Get
            Return m_Attributes
        End Get
    End Property

    Public Sub New(ByVal key As TKey,
                   ByVal attributes As DynamicAttributeCollection)
        Me.m_Key = key
        Me.m_Attributes = attributes
    End Sub

End Class

''' <summary>
''' The Attributes list is a copy of the input; a Nothing input makes AddRange throw.
''' </summary>
Public Class DynamicAttributesRemovingEventArgs
    Inherits CancelEventArgs

    Private m_Attributes As List(Of Attribute)

    Public ReadOnly Property Attributes As List(Of Attribute)
        Get
            Return m_Attributes
        End Get
    End Property

    Public Sub New(ByVal attributes As IEnumerable(Of Attribute))
        m_Attributes = New List(Of Attribute)

        m_Attributes.AddRange(attributes)
    End Sub

End Class

''' <summary>
''' Overwrite reports the flag the add was requested with, so handlers can tell replacing adds from
''' non-replacing ones.
''' </summary>
Public Class DynamicAttributesAddingEventArgs
    Inherits CancelEventArgs

    Private m_Attributes As List(Of Attribute)
    Private m_Overwrite As Boolean

    Public ReadOnly Property Attributes As List(Of Attribute)
        Get
            Return m_Attributes
        End Get
    End Property

    Public ReadOnly Property Overwrite() As Boolean
        Get
            Return m_Overwrite
        End Get
    End Property

    Public Sub New(ByVal attributes As IEnumerable(Of Attribute), overwrite As Boolean)
        m_Attributes = New List(Of Attribute)

        m_Attributes.AddRange(attributes)
        Me.m_Overwrite = overwrite
    End Sub

End Class

''' <summary>
''' Copies the given list, so later reuse of the caller's list does not change what handlers see;
''' Nothing yields an empty list.
''' </summary>
Public Class DynamicAttributesAddedEventArgs
    Inherits EventArgs

    Private m_AddedAttributes As List(Of Attribute)

    Public ReadOnly Property AddedAttributes As List(Of Attribute)
        Get
            Return m_AddedAttributes
        End Get
    End Property

    Public Sub New(ByVal addedAttributes As List(Of Attribute))
        m_AddedAttributes = New List(Of Attribute)()

        If addedAttributes IsNot Nothing Then
            m_AddedAttributes.AddRange(addedAttributes)
        End If
    End Sub

End Class

''' <summary>
''' Either side may be passed as Nothing, as AddAttributes and RemoveAttributes do, and is then
''' exposed as an empty list rather than Nothing.
''' </summary>
Public Class DynamicAttributesChangedEventArgs
    Inherits EventArgs

    Private m_AddedAttributes As List(Of Attribute)
    Private m_RemovedAttributes As List(Of Attribute)

    Public ReadOnly Property AddedAttributes As List(Of Attribute)
        Get
            Return m_AddedAttributes
        End Get
    End Property

    Public ReadOnly Property RemovedAttributes As List(Of Attribute)
        Get
            Return m_RemovedAttributes
        End Get
    End Property

    Public Sub New(addedAttributes As List(Of Attribute), removedAttributes As List(Of Attribute))
        m_AddedAttributes = New List(Of Attribute)
        m_RemovedAttributes = New List(Of Attribute)

        If addedAttributes IsNot Nothing Then m_AddedAttributes.AddRange(addedAttributes)
        If removedAttributes IsNot Nothing Then m_RemovedAttributes.AddRange(removedAttributes)
    End Sub

End Class

''' <summary>
''' Lists only attributes actually taken out of the collection, not those requested but absent.
''' </summary>
Public Class DynamicAttributesRemovedEventArgs
    Inherits EventArgs

    Private m_RemovedAttributes As List(Of Attribute)

    Public ReadOnly Property RemovedAttributes As List(Of Attribute)
        Get
            Return m_RemovedAttributes
        End Get
    End Property

    Public Sub New(ByVal removedAttributes As List(Of Attribute))
        m_RemovedAttributes = New List(Of Attribute)()

        If removedAttributes IsNot Nothing Then m_RemovedAttributes.AddRange(removedAttributes)
    End Sub

End Class

End Namespace
