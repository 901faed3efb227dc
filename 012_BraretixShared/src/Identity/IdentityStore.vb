' Collection of identities keyed by string that stores clones of the items added to it. Membership
' tests and removal require both the same key and the same object reference. Lookup works in both
' directions, from key to object and from object to key, and an object can be moved to a new key.
' Keys are compared case-sensitively by the dictionary.
Namespace Identity
Public Class IdentityStore
    Implements ICollection(Of Identity)

#Region "Private members"
    ''' <summary>
    ''' Default comparer, so "A" and "a" are distinct keys here.
    ''' </summary>
    Private m_Entries As New Dictionary(Of String, Identity)
#End Region

#Region "Public members"
    Public ReadOnly Property Count As Integer Implements ICollection(Of Identity).Count
        Get
            Return m_Entries.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of Identity).IsReadOnly
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Public methods"
    Public Sub Clear() Implements ICollection(Of Identity).Clear
        m_Entries.Clear()
    End Sub

    Public Sub Add(item As Identity) Implements ICollection(Of Identity).Add
        Me.Add(item, False)
    End Sub

    ''' <summary>
    ''' With replaceExisting the entry for the key is overwritten; otherwise a duplicate key fails.
    ''' A clone is stored, so later reassigning the caller's Identity.Object does not change the
    ''' store.
    ''' </summary>
    Public Sub Add(item As Identity, replaceExisting As Boolean)
        If item Is Nothing Then Throw New ArgumentNullException("item")
        If replaceExisting Then
            m_Entries(item.Key) = DirectCast(item.Clone, Identity)
        Else
            Try
                m_Entries.Add(item.Key, DirectCast(item.Clone, Identity))
            Catch ex As Exception
                Throw New IdentityException(String.Format("Identity addition failed for identity key '{0}'!", item.Key))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' An entry under the same key but holding a different object is left in place and False is
    ''' returned.
    ''' </summary>
    Public Function Remove(item As Identity) As Boolean Implements ICollection(Of Identity).Remove
        Dim entry As Identity = Nothing
        If Not m_Entries.TryGetValue(item.Key, entry) Then Return False
        If entry.[Object] IsNot item.[Object] Then Return False
        Return Me.RemoveKey(entry.Key)
    End Function

    Public Function RemoveKey(key As String) As Boolean
        Return m_Entries.Remove(key)
    End Function

    Public Function Contains(item As Identity) As Boolean Implements ICollection(Of Identity).Contains
        Dim entry As Identity = Nothing
        If Not m_Entries.TryGetValue(item.Key, entry) Then Return False
        Return entry.[Object] Is item.[Object]
    End Function

    Public Function ContainsKey(key As String) As Boolean
        Return m_Entries.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Returns Nothing both for a missing key and for a key whose object is Nothing.
    ''' </summary>
    Public Function GetObjectFromKey(key As String) As Object
        Dim entry As Identity = Nothing
        Return If(m_Entries.TryGetValue(key, entry), entry.[Object], Nothing)
    End Function

    Public Function GetKeyFromObject(obj As Object) As String
        ' Linear scan by reference equality; returns the first match in dictionary order, or
        ' Nothing when no entry holds obj.
        Return m_Entries.Values.FirstOrDefault(Function(v) v.[Object] Is obj)?.Key
    End Function

    Public Sub ChangeKeyObject(key As String, obj As Object)
        ' Validate if key is present
        Dim entry As Identity = Nothing
        If Not m_Entries.TryGetValue(key, entry) Then Throw New ArgumentException("Unrecognized key", "key")

        ' Update
        entry.Object = obj
    End Sub

    ''' <summary>
    ''' The new key is checked first so a conflict leaves the store unchanged; moving an object to
    ''' the key it already has also throws.
    ''' </summary>
    Public Sub ChangeObjectKey(obj As Object, newKey As String)
        ' Validate if key is valid
        If Me.ContainsKey(newKey) Then Throw New ArgumentException("An element with the same key already exists", "newKey")

        Dim key As String = GetKeyFromObject(obj)
        If key Is Nothing Then Throw New ArgumentException("Unrecognized object", "obj")
        ' Removal then addition: moving "A1" to "B1" deletes the A1 entry and adds a fresh B1
        ' entry with the same object.
        Me.RemoveKey(key)
        Me.Add(New Identity(newKey, obj))
    End Sub

    Public Sub CopyTo(array() As Identity, arrayIndex As Integer) Implements ICollection(Of Identity).CopyTo
        Me.m_Entries.Values.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Identity) Implements IEnumerable(Of Identity).GetEnumerator
        Return Me.m_Entries.Values.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.m_Entries.Values.GetEnumerator
    End Function
#End Region
End Class
End Namespace
