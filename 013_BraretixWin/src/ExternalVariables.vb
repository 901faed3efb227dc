''' <summary>
''' Holds named values as a dictionary and, beside it, a sorted flat index of dotted paths into
''' nested dictionaries. Both Add overloads write the entry to m_Source and then pass it to
''' AddToFlatList. AddToFlatList records the top-level key and recurses into any value that is
''' itself an IDictionary(Of String, Object), joining keys with dots. SetSource empties both stores
''' and re-adds each entry through Add. Count, Item, Keys, Values, Contains, Remove, TryGetValue and
''' enumeration act on m_Source only. Within this class the flat index is written only by Add,
''' AddToFlatList, Clear and SetSource.
''' </summary>
Public Class ExternalVariables
    Implements IDictionary(Of String, Object)

    ''' <summary>
    ''' Top-level entries exactly as added; every IDictionary member reads or writes this store.
    ''' </summary>
    Private m_Source As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
    ''' <summary>
    ''' Every node reachable from the top-level entries, keyed by its dotted path and kept in key
    ''' order by the SortedDictionary.
    ''' </summary>
    Private m_FlatList As SortedDictionary(Of String, Object) = New SortedDictionary(Of String, Object)()

    Public ReadOnly Property FlatList As SortedDictionary(Of String, Object)
        Get
            Return Me.m_FlatList
        End Get
    End Property

    ''' <summary>
    ''' Stores the value under chain, then, if that value is a nested IDictionary(Of String,
    ''' Object), recurses into each child with chain &amp; "." &amp; child key. For example
    ''' Add("config", {"db": {"port": 5432}}) yields "config" and "config.db", both holding
    ''' dictionaries, and "config.db.port" holding 5432. A path already present makes
    ''' SortedDictionary.Add throw, and paths added earlier in the same call stay in place.
    ''' </summary>
    Public Sub AddToFlatList(parent As KeyValuePair(Of String, Object), chain As String)

        Me.FlatList.Add(chain, parent.Value)

        If TypeOf parent.Value Is IDictionary(Of String, Object) Then
            For Each keyValue As KeyValuePair(Of String, Object) In parent.Value
                Me.AddToFlatList(keyValue, chain & "." & keyValue.Key)
            Next
        End If

    End Sub

    Public Sub SetSource(source As Dictionary(Of String, Object))

        ' Clearing first means no entries from an earlier source survive; the loop then rebuilds
        ' the flat index through Add.
        Me.Clear()
        Me.FlatList.Clear()

        For Each keyVaule As KeyValuePair(Of String, Object) In source
            Me.Add(keyVaule.Key, keyVaule.Value)
        Next

    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of String, Object)).Count
        Get
            Return Me.m_Source.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of String, Object)).IsReadOnly
        Get
            Return DirectCast(Me.m_Source, ICollection(Of KeyValuePair(Of String, Object))).IsReadOnly
        End Get
    End Property

    Public Property Item(key As String) As Object Implements IDictionary(Of String, Object).Item
        Get
            Return Me.m_Source(key)
        End Get
        Set(value As Object)
            Me.m_Source(key) = value
        End Set
    End Property

    Public ReadOnly Property Keys As ICollection(Of String) Implements IDictionary(Of String, Object).Keys
        Get
            Return Me.m_Source.Keys
        End Get
    End Property

    Public ReadOnly Property Values As ICollection(Of Object) Implements IDictionary(Of String, Object).Values
        Get
            Return Me.m_Source.Values
        End Get
    End Property

    Public Sub Add(item As KeyValuePair(Of String, Object)) Implements ICollection(Of KeyValuePair(Of String, Object)).Add
        ' m_Source.Add runs first and throws on a duplicate key, so a rejected entry never reaches
        ' the flat index.
        Me.m_Source.Add(item.Key, item.Value)
        Me.AddToFlatList(item, item.Key)
    End Sub

    Public Sub Add(key As String, value As Object) Implements IDictionary(Of String, Object).Add
        ' Same order as the KeyValuePair overload: a duplicate key throws here before
        ' AddToFlatList runs.
        Me.m_Source.Add(key, value)
        Me.AddToFlatList(New KeyValuePair(Of String, Object)(key, value), key)
    End Sub

    Public Sub Clear() Implements ICollection(Of KeyValuePair(Of String, Object)).Clear
        Me.m_Source.Clear()
        Me.m_FlatList.Clear()
    End Sub

    Public Sub CopyTo(array() As KeyValuePair(Of String, Object), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of String, Object)).CopyTo
        DirectCast(Me.m_Source, ICollection(Of KeyValuePair(Of String, Object))).CopyTo(array, arrayIndex)
    End Sub

    Public Function Contains(item As KeyValuePair(Of String, Object)) As Boolean Implements ICollection(Of KeyValuePair(Of String, Object)).Contains
        Return DirectCast(Me.m_Source, ICollection(Of KeyValuePair(Of String, Object))).Contains(item)
    End Function

    Public Function ContainsKey(key As String) As Boolean Implements IDictionary(Of String, Object).ContainsKey
        Return Me.m_Source.ContainsKey(key)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of String, Object)) Implements IEnumerable(Of KeyValuePair(Of String, Object)).GetEnumerator
        Return Me.m_Source.GetEnumerator
    End Function

    Public Function Remove(item As KeyValuePair(Of String, Object)) As Boolean Implements ICollection(Of KeyValuePair(Of String, Object)).Remove
        Return DirectCast(Me.m_Source, ICollection(Of KeyValuePair(Of String, Object))).Remove(item)
    End Function

    Public Function Remove(key As String) As Boolean Implements IDictionary(Of String, Object).Remove
        Return Me.m_Source.Remove(key)
    End Function

    Public Function TryGetValue(key As String, ByRef value As Object) As Boolean Implements IDictionary(Of String, Object).TryGetValue
        Return Me.m_Source.TryGetValue(key, value)
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.m_Source.GetEnumerator
    End Function

End Class
