' Wraps a List(Of T). Add, Insert, Remove, RemoveAt and the range methods built on them pass
' through OnInserting or OnRemoving, which can refuse or cancel, and then raise Inserted or
' Removed. Sorting, reversing, moving, exchanging and FastClear work on the inner list without
' those events. OnInserting applies the null and duplicate rules before any handler sees a value.
' The non-generic IList members check the object's type and then delegate to the generic ones. All
' fields are NonSerialized, so GetObjectData and SetObjectData write and rebuild the elements and
' three flags by hand.
Option Strict On

Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Imports Braretix.[Shared].Serialization
Imports Braretix.[Shared].Tools

Namespace Collections

	<System.Diagnostics.DebuggerDisplay("Count = {Count}")> _
	<System.Diagnostics.DebuggerTypeProxy(GetType(PowerListDebugView(Of )))> _
	<Serializable()> _
	Public Class PowerList(Of T)

		Inherits SerializableObject

		Implements IList(Of T)
		Implements IList
		Implements ISortable(Of T)

#Region " TYPES IMBRIQUÉS "

		''' <summary>
		''' Inserting and Removing handlers get cancellable arguments, and setting Cancel makes the
		''' calling method return without touching the list; Inserted and Removed report the index
		''' and value after the change.
		''' </summary>
		Public Delegate Sub InsertingEventHandler(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of T))
		Public Delegate Sub InsertedEventHandler(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))
		Public Delegate Sub RemovingEventHandler(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of T))
		Public Delegate Sub RemovedEventHandler(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))

#End Region

#Region " MEMBRES PRIVÉS "

		''' <summary>
		''' Defaults to False, so Nothing is refused until this is enabled; with a value-type T the
		''' null test never matches, and the flag has no effect.
		''' </summary>
		<NonSerialized()> _
		Private m_AllowNullValues As Boolean

		''' <summary>
		''' Defaults to True; when False, OnInserting refuses any value that Contains already finds,
		''' using the default equality of T.
		''' </summary>
		<NonSerialized()> _
		Private m_AllowMultipleInstances As Boolean = True

		''' <summary>
		''' Backing store for every member; it is NonSerialized because GetObjectData writes its
		''' contents under the "Items" key instead.
		''' </summary>
		<NonSerialized()> _
		Private m_Elements As List(Of T)

		<NonSerialized()> _
		Private m_ThrowExceptionOnNullValues As Boolean

		<NonSerialized()> _
		Private m_SyncRoot As Object

		''' <summary>
		''' GetObjectData does not write this flag, so a deserialized list starts on the List.Sort
		''' path.
		''' </summary>
		<NonSerialized()> _
		Private m_UseLegacySortAlgorithm As Boolean

#End Region

#Region " ÉVÉNEMENTS PUBLICS "

		Public Event Inserting As InsertingEventHandler

		Public Event Inserted As InsertedEventHandler

		Public Event Removing As RemovingEventHandler

		Public Event Removed As RemovedEventHandler

		''' <summary>
		''' Raised only by MoveItemToIndex, once the item is in place; ExchangeItems raises no
		''' event.
		''' </summary>
		Public Event Moved(ByVal sender As Object, ByVal e As PowerListMoveEventArgs(Of T))

#End Region

#Region " PROPRIÉTÉS PUBLIQUES "

		Default Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
			Get
				Return Me.m_Elements(index)
			End Get
			Set(ByVal value As T)

				' Replacing a slot raises Removed for the old value and Inserted for the new one,
				' but neither Removing nor Inserting, so it cannot be cancelled and the null and
				' duplicate rules are not applied.
				Me.OnRemoved(index, Me.m_Elements(index))
				Me.m_Elements(index) = value
				Me.OnInserted(index, value)

			End Set
		End Property

		Public ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
			Get
				Return Me.m_Elements.Count()
			End Get
		End Property

		Public Property Capacity() As Integer
			Get
				Return Me.m_Elements.Capacity
			End Get
			Set(ByVal value As Integer)
				Me.m_Elements.Capacity = value
			End Set
		End Property

		Public Property AllowNullValues() As Boolean
			Get
				Return Me.m_AllowNullValues
			End Get
			Set(ByVal value As Boolean)
				Me.m_AllowNullValues = value
			End Set
		End Property

		Public Property ThrowExceptionOnNullValues() As Boolean
			Get
				Return Me.m_ThrowExceptionOnNullValues
			End Get
			Set(ByVal value As Boolean)
				Me.m_ThrowExceptionOnNullValues = value
			End Set
		End Property

		Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
			Get
				Return False
			End Get
		End Property

		Public Property AllowMultipleInstances() As Boolean
			Get
				Return Me.m_AllowMultipleInstances
			End Get
			Set(ByVal value As Boolean)
				Me.m_AllowMultipleInstances = value
			End Set
		End Property

		Public Property UseLegacySortAlgorithm() As Boolean
			Get
				Return Me.m_UseLegacySortAlgorithm
			End Get
			Set(ByVal value As Boolean)
				Me.m_UseLegacySortAlgorithm = value
			End Set
		End Property

#End Region

#Region " CONSTRUCTEURS "

		Public Sub New()

			MyBase.New()

			Me.m_Elements = New List(Of T)

		End Sub

		''' <summary>
		''' Both this constructor and SetObjectData create the inner list only while it is still
		''' Nothing, so whichever runs first supplies it and the other keeps it.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.New(info, context)

			If Me.m_Elements Is Nothing Then
				Me.m_Elements = New List(Of T)
			End If

		End Sub

#End Region

#Region " MÉTHODES PUBLIQUES "

		Public Sub Add(ByVal value As T) Implements ICollection(Of T).Add

			' Appends through Insert at index Count, so additions get the same rules and events; a
			' refused value leaves Count unchanged and raises no error.
			Me.Insert(Me.Count, value)

		End Sub

		Public Sub AddRange(ByVal collection As IEnumerable(Of T))


			' Each element is inserted on its own with its own events; a refused element is
			' skipped while the rest are still added, but a null-value exception stops the loop
			' with earlier elements kept.
			For Each e As T In collection

				Me.Insert(Me.Count, e)

			Next

		End Sub

		Public Overridable Sub Insert(ByVal index As Integer, ByVal value As T) Implements IList(Of T).Insert

			' False means the null rule, the duplicate rule or an Inserting handler refused the
			' value, and the call returns quietly.
			If Not Me.OnInserting(index, value) Then
				Exit Sub
			End If

			Me.m_Elements.Insert(index, value)

			' If an Inserted handler throws, the value is taken out again at its index, Removed
			' is raised, and then the exception is rethrown.
			Try
				Me.OnInserted(index, value)
			Catch ex As Exception
				Me.m_Elements.RemoveAt(index)
				Me.OnRemoved(index, value)
				Throw
			End Try

		End Sub

		Public Sub InsertRange(ByVal index As Integer, ByVal collection As IEnumerable(Of T))

			For Each e As T In collection
				Me.Insert(index, e)
			Next

		End Sub

		Public Function Remove(ByVal value As T) As Boolean Implements ICollection(Of T).Remove

			' IndexOf and List.Remove both take the first match, so the index reported to the
			' events is the position actually removed.
			Dim index As Integer = Me.IndexOf(value)

			If index < 0 Then
				Return False
			End If

			If Not OnRemoving(index, value) Then
				Return False
			End If

			Dim result As Boolean = Me.m_Elements.Remove(value)

			Me.OnRemoved(index, value)

			Return result

		End Function

		Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)

			' Walks from the highest index down, so each removal leaves the lower indexes still to
			' visit unchanged; index 2 and count 3 removes 4, then 3, then 2. A cancelled removal
			' keeps that element and the loop goes on.
			For i As Integer = index + count - 1 To index Step -1
				Me.RemoveAt(i)
			Next

		End Sub

		Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt

			' Reading the value first means an out-of-range index throws from the List before any
			' event is raised.
			Dim value As T = Me.m_Elements(index)

			If Not Me.OnRemoving(index, value) Then
				Exit Sub
			End If

			Me.m_Elements.RemoveAt(index)

			Me.OnRemoved(index, value)

		End Sub

		Public Sub FastClear()

			' Empties the list at once, without Removing or Removed events.
			Me.m_Elements.Clear()

		End Sub

		Public Sub Clear() Implements ICollection(Of T).Clear

			' Unlike FastClear, each element gets Removing and Removed events, last to first, and
			' any cancelled element stays in the list.
			Me.RemoveRange(0, Me.Count)

		End Sub

		Public Function Contains(ByVal value As T) As Boolean Implements ICollection(Of T).Contains

			Return Me.m_Elements.Contains(value)

		End Function

		Public Function IndexOf(ByVal value As T) As Integer Implements IList(Of T).IndexOf

			Return Me.m_Elements.IndexOf(value)

		End Function

		Public Function IndexOf(ByVal value As T, ByVal index As Integer) As Integer

			Return Me.m_Elements.IndexOf(value, index)

		End Function

		Public Function IndexOf(ByVal value As T, ByVal index As Integer, ByVal count As Integer) As Integer

			Return Me.m_Elements.IndexOf(value, index, count)

		End Function

		Public Function LastIndexOf(ByVal value As T) As Integer

			Return Me.m_Elements.LastIndexOf(value)

		End Function

		Public Function LastIndexOf(ByVal value As T, ByVal index As Integer) As Integer

			Return Me.m_Elements.LastIndexOf(value, index)

		End Function

		Public Sub Reverse()

			Me.m_Elements.Reverse()

		End Sub

		Public Sub Reverse(ByVal index As Integer, ByVal count As Integer)

			Me.m_Elements.Reverse(index, count)

		End Sub

		''' <summary>
		''' Checks run null rule, then duplicate rule, then the Inserting event, so handlers only
		''' see values that passed both rules; an override can refuse more values by returning
		''' False.
		''' </summary>
		Protected Overridable Function OnInserting(ByVal index As Integer, ByVal value As T) As Boolean

			If value Is Nothing AndAlso Not Me.m_AllowNullValues Then

				If Me.m_ThrowExceptionOnNullValues Then
					Throw New NullReferenceException("This collection doesn't support null values.")
				End If

				Return False

			End If

			If Not Me.m_AllowMultipleInstances AndAlso Me.Contains(value) Then

				Return False

			End If

			Dim e As New CancelPowerListEventArgs(Of T)(index, value)

			RaiseEvent Inserting(Me, e)

			Return Not e.Cancel

		End Function

		Protected Overridable Sub OnInserted(ByVal index As Integer, ByVal value As T)

			RaiseEvent Inserted(Me, New PowerListEventArgs(Of T)(index, value))

		End Sub

		Protected Overridable Function OnRemoving(ByVal index As Integer, ByVal value As T) As Boolean

			Dim e As New CancelPowerListEventArgs(Of T)(index, value)

			RaiseEvent Removing(Me, e)

			Return Not e.Cancel

		End Function

		Protected Overridable Sub OnRemoved(ByVal index As Integer, ByVal value As T)

			RaiseEvent Removed(Me, New PowerListEventArgs(Of T)(index, value))

		End Sub

		Public Sub CopyTo(ByVal array() As T)

			Me.m_Elements.CopyTo(array)

		End Sub

		Public Sub CopyTo(ByVal index As Integer, ByVal array() As T, ByVal arrayIndex As Integer, ByVal count As Integer)


			Me.m_Elements.CopyTo(index, array, arrayIndex, count)

		End Sub

		Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo

			Me.m_Elements.CopyTo(array, arrayIndex)

		End Sub

		Public Function ToArray() As T()

			Return Me.m_Elements.ToArray()

		End Function

		Public Sub TrimExcess()

			Me.m_Elements.TrimExcess()

		End Sub

		Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator

			' Returns the inner List's own enumerator, so changing the list during a For Each
			' makes the next MoveNext throw InvalidOperationException.
			Return Me.m_Elements.GetEnumerator

		End Function

		Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

			Return DirectCast(Me.m_Elements, IEnumerable).GetEnumerator

		End Function

		Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.GetObjectData(info, context)

			Dim array() As T = Me.GetObjectsToSerialize()

			' Cnt is always written and Items only when the list is non-empty, so a reader must
			' check Cnt before asking for Items.
			info.AddValue("Cnt", array.Length)

			If array.Length > 0 Then
				info.AddValue("Items", array, GetType(T()))
			End If

			info.AddValue("AN", Me.m_AllowNullValues)
			info.AddValue("AMI", Me.m_AllowMultipleInstances)
			info.AddValue("TNV", Me.m_ThrowExceptionOnNullValues)

		End Sub

		Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)

			MyBase.SetObjectData(info)

			If Me.m_Elements Is Nothing Then
				Me.m_Elements = New List(Of T)
			End If

			Me.m_AllowNullValues = info.GetBoolean("AN")

			' An empty list stored no Items entry, and GetValue throws on a missing key, so Cnt
			' decides whether Items is read.
			Dim count As Integer = info.GetInt32("Cnt")

			If count > 0 Then

				Dim arr As Array = DirectCast(info.GetValue("Items", GetType(T())), Array)

				' Items go through Insert after the null flag is restored but before the flags
				' below. The duplicate and null-throwing checks therefore use the field values
				' current at this point, and the insert events fire.
				Me.AddRange(DirectCast(arr, IEnumerable(Of T)))

			End If

			Me.m_AllowMultipleInstances = info.GetBoolean("AMI")
			Me.m_ThrowExceptionOnNullValues = info.GetBoolean("TNV")

		End Sub

		''' <summary>
		''' Overridable hook deciding what GetObjectData stores; by default it is a snapshot of
		''' every element in order.
		''' </summary>
		Protected Overridable Function GetObjectsToSerialize() As T()

			Return Me.ToArray

		End Function

		Public Function AsReadOnly() As ObjectModel.ReadOnlyCollection(Of T)

			' The wrapper reads the inner list directly, so it shows later changes made through
			' this PowerList.
			Return Me.m_Elements.AsReadOnly

		End Function

		Public Overridable Sub Sort() Implements ISortable(Of T).Sort

			' The legacy path sorts a copy with ArrayTools.QuickSort and refills the inner list,
			' while the other path sorts in place with List.Sort; neither raises a list event.
			If Me.UseLegacySortAlgorithm Then

				Dim array() As T = Me.m_Elements.ToArray

				ArrayTools.QuickSort(Of T)(array, CType(Nothing, IComparer(Of T)))

				Me.m_Elements.Clear()
				Me.m_Elements.AddRange(array)

			Else

				Me.m_Elements.Sort()

			End If

		End Sub

		Public Sub Sort(ByVal comparer As IComparer(Of T)) Implements ISortable(Of T).Sort

			If Me.UseLegacySortAlgorithm Then

				Dim array() As T = Me.m_Elements.ToArray

				ArrayTools.QuickSort(Of T)(array, comparer)

				Me.m_Elements.Clear()
				Me.m_Elements.AddRange(array)

			Else

				Me.m_Elements.Sort(comparer)

			End If

		End Sub

		Public Sub Sort(ByVal comparison As Comparison(Of T)) Implements ISortable(Of T).Sort

			If Me.UseLegacySortAlgorithm Then

				Dim array() As T = Me.m_Elements.ToArray

				ArrayTools.QuickSort(Of T)(array, comparison)

				Me.m_Elements.Clear()
				Me.m_Elements.AddRange(array)

			Else

				Me.m_Elements.Sort(comparison)

			End If

		End Sub

		''' <summary>
		''' This overload uses List.Sort on the given range whatever UseLegacySortAlgorithm says.
		''' </summary>
		Public Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of T)) Implements ISortable(Of T).Sort

			Me.m_Elements.Sort(index, count, comparer)

		End Sub

		Private Sub CopyTo(ByVal destination As Array, ByVal index As Integer) Implements ICollection.CopyTo

			If Not destination Is Nothing AndAlso destination.Rank <> 1 Then

				Throw New ArgumentException("Multi-demsional array not supported.")

			End If

			Try

				' Copies a snapshot array; a destination element type that cannot hold T raises
				' ArrayTypeMismatchException, rethrown as ArgumentException. A Nothing destination
				' passes the rank check and makes Array.Copy throw ArgumentNullException.
				Array.Copy(Me.m_Elements.ToArray, 0, destination, index, Me.m_Elements.Count)

			Catch ex As ArrayTypeMismatchException

				Throw New ArgumentException("The type of the array is not compatible with the type supported with the current collection.")

			End Try

		End Sub

		Private ReadOnly Property Count_1() As Integer Implements ICollection.Count

			Get

				Return Me.Count

			End Get

		End Property

		Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized

			Get

				Return False

			End Get

		End Property

		Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot

			Get

				' CompareExchange stores the new object only if the field is still Nothing, so
				' threads racing on first access all get the same lock object.
				If Me.m_SyncRoot Is Nothing Then
					Threading.Interlocked.CompareExchange(Me.m_SyncRoot, New Object, Nothing)
				End If

				Return Me.m_SyncRoot

			End Get

		End Property

		Private Function Add_1(ByVal value As Object) As Integer Implements IList.Add

			VerifyValueType(value)

			' Add can refuse a value silently, so comparing counts shows whether it was stored: -1
			' if not, otherwise its index at the end.
			Dim oldCount As Integer = Me.Count

			Me.Add(CType(value, T))

			If Me.Count = oldCount Then
				Return -1
			End If

			Return Me.Count - 1

		End Function

		Private Sub Clear_1() Implements IList.Clear

			Me.Clear()

		End Sub

		Private Function Contains_1(ByVal value As Object) As Boolean Implements IList.Contains

			Return PowerList(Of T).IsCompatibleObject(value) AndAlso Me.Contains(CType(value, T))

		End Function

		Private Function IndexOf_1(ByVal value As Object) As Integer Implements IList.IndexOf

			If PowerList(Of T).IsCompatibleObject(value) Then

				Return Me.IndexOf(CType(value, T))

			Else

				Return -1

			End If

		End Function

		Private Sub Insert_1(ByVal index As Integer, ByVal value As Object) Implements IList.Insert

			VerifyValueType(value)

			Me.Insert(index, CType(value, T))

		End Sub

		Private ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize

			Get

				Return False

			End Get

		End Property

		Private ReadOnly Property IsReadOnly_1() As Boolean Implements IList.IsReadOnly

			Get

				Return False

			End Get

		End Property

		Private Property Item_1(ByVal index As Integer) As Object Implements IList.Item

			Get

				Return Me(index)

			End Get
			Set(ByVal value As Object)

				VerifyValueType(value)

				Me(index) = CType(value, T)

			End Set
		End Property

		Private Sub Remove_1(ByVal value As Object) Implements IList.Remove

			If PowerList(Of T).IsCompatibleObject(value) Then

				Me.Remove(CType(value, T))

			End If

		End Sub

		Private Sub RemoveAt_1(ByVal index As Integer) Implements IList.RemoveAt

			Me.RemoveAt(index)

		End Sub

		Private Shared Sub VerifyValueType(ByVal value As Object)

			If Not PowerList(Of T).IsCompatibleObject(value) Then

				Throw New ArgumentException("The type being added is not compatible with the type supported with the current collection.")

			End If

		End Sub

		Private Shared Function IsCompatibleObject(ByVal value As Object) As Boolean

			' True for instances of T and, only when T is a reference type, for Nothing; for
			' PowerList(Of String), Nothing passes here and then meets the null rule in
			' OnInserting, while for PowerList(Of Integer) it fails here.
			Return ((TypeOf value Is T) OrElse ((value Is Nothing) AndAlso (Not GetType(T).IsValueType)))

		End Function

		Public Sub MoveItemToIndex(ByVal item As T, ByVal newIndex As Integer)

			' A missing item gives IndexOf -1, which the index overload rejects as an out-of-range
			' currentIndex; ExchangeItems by item behaves the same way.
			Me.MoveItemToIndex(Me.IndexOf(item), newIndex)

		End Sub

		Public Sub MoveItemToIndex(ByVal currentIndex As Integer, ByVal newIndex As Integer)

			If newIndex < 0 Then
				Throw New ArgumentOutOfRangeException("newIndex")
			End If

			If currentIndex < 0 OrElse currentIndex >= Me.Count Then
				Throw New ArgumentOutOfRangeException("currentIndex")
			End If

			If newIndex = currentIndex Then
				Exit Sub
			End If

			Dim item As T = Me(currentIndex)

			'** Déplacement de l'élément dans la liste

			Me.m_Elements.RemoveAt(currentIndex)

			' newIndex counts positions after the item is taken out: moving 0 to 2 in [A,B,C,D]
			' gives [B,C,A,D]. Any newIndex at or beyond the reduced Count appends, so moving 1 to
			' 10 among four items lands at 3.
			If newIndex >= Me.Count Then

				Me.m_Elements.Add(item)

			Else

				Me.m_Elements.Insert(newIndex, item)

			End If

			' The new index is looked up after the move, so a clamped newIndex is reported as the
			' place the item landed; no insert or remove events fire.
			RaiseEvent Moved(Me, New PowerListMoveEventArgs(Of T)(currentIndex, Me.IndexOf(item), item))

		End Sub

		Public Sub ExchangeItems(ByVal item1 As T, ByVal item2 As T)

			Me.ExchangeItems(Me.IndexOf(item1), Me.IndexOf(item2))

		End Sub

		Public Sub ExchangeItems(ByVal itemIndex1 As Integer, ByVal itemIndex2 As Integer)

			If itemIndex1 < 0 OrElse itemIndex1 >= Me.Count Then
				Throw New ArgumentOutOfRangeException("itemIndex1")
			End If

			If itemIndex2 < 0 OrElse itemIndex2 >= Me.Count Then
				Throw New ArgumentOutOfRangeException("itemIndex2")
			End If

			If itemIndex1 = itemIndex2 Then
				Exit Sub
			End If

			Dim item1 As T = Me(itemIndex1)
			Dim item2 As T = Me(itemIndex2)

			'** Échange des éléments

			If itemIndex1 < itemIndex2 Then

				' The higher index is removed first so the lower one still points at its element;
				' swapping 1 and 3 in [A,B,C,D] removes D, removes B, inserts D at 1 and B at 3,
				' giving [A,D,C,B].
				Me.m_Elements.RemoveAt(itemIndex2)
				Me.m_Elements.RemoveAt(itemIndex1)

				Me.m_Elements.Insert(itemIndex1, item2)
				Me.m_Elements.Insert(itemIndex2, item1)

			Else

				Me.m_Elements.RemoveAt(itemIndex1)
				Me.m_Elements.RemoveAt(itemIndex2)

				Me.m_Elements.Insert(itemIndex2, item1)
				Me.m_Elements.Insert(itemIndex1, item2)

			End If

		End Sub

		Public Overloads Function Find(ByVal query As String) As T

			Return Me.Find(query, False)

		End Function

		Public Overloads Function Find(ByVal query As String, ByVal caseSensitive As Boolean) As T

			' The query is prefixed with "This:" and handed to ObjectTools, and the returned
			' object is cast to T.
			Return CType(ObjectTools.GetObjectFromQuery(Me, "This:" + query, caseSensitive), T)

		End Function

		Public Overloads Function FindAll(ByVal query As String) As PowerList(Of T)

			Return FindAll(query, False)

		End Function

		Public Overloads Function FindAll(ByVal query As String, ByVal caseSensitive As Boolean) As PowerList(Of T)

			Dim result As PowerList(Of T)
			Dim list As List(Of T) = ObjectTools.GetAllObjectsFromQuery(Of T)(Me, "This:" + query, caseSensitive, Integer.MaxValue)

			' The result is a new PowerList with default settings, filled through AddRange, so
			' null matches are dropped because nulls are refused by default.
			result = New PowerList(Of T)
			result.AddRange(list)

			Return result

		End Function

#End Region

	End Class

End Namespace
