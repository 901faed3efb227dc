' Holds a list of Enumeration items and looks them up by key, full key, name, or a set of member
' values. Key and full-key lookups ignore case, and each lookup returns the first match found.
' Items are linked to this collection's ItemPropertyChanged event while they are in the list, so a
' change to any item is reported through the collection. The collection can also produce a copy
' built from each item's own clone, and it can pass a manager down to its current items.
Imports Braretix.Shared.Collections

Namespace CustomEnumerations
    <Serializable()> _
    Public Class EnumerationCollection
        Inherits PowerList(Of Enumeration)
        Implements ICloneable, INotifyItemPropertyChangedCollection


#Region " Events "

        Public Event ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Implements INotifyItemPropertyChangedCollection.ItemPropertyChanged

#End Region

#Region " Properties "

        ''' <summary>
        ''' Matches on Key, ignoring case. A missing key returns Nothing rather than throwing, so
        ''' callers must check the result.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(key As String) As Enumeration
            Get
                Dim index As Integer = IndexOf(key)

                If index = -1 Then Return Nothing
                Return MyBase.Item(index)
            End Get
        End Property

#End Region


#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region " Public Methods "


        ''' <summary>
        ''' A linear scan that returns the first matching position, so if two keys differ only in
        ''' case the earlier one wins. Returns -1 when nothing matches.
        ''' </summary>
        Public Overloads Function IndexOf(key As String) As Integer
            For i As Integer = 0 To Count - 1
                If String.Equals(Item(i).Key, key, StringComparison.InvariantCultureIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Overloads Function Contains(key As String) As Boolean
            Return IndexOf(key) <> -1
        End Function

        ''' <summary>
        ''' Goes through the name overload that ignores case.
        ''' </summary>
        Public Function ContainsName(name As String) As Boolean
            Return GetEnumerationFromName(name) IsNot Nothing
        End Function

        ''' <summary>
        ''' Fills a new collection with each item's own Clone, so the copy holds different
        ''' Enumeration objects from this list.
        ''' </summary>
        Public Function Clone() As EnumerationCollection
            Dim clonedCollection As New EnumerationCollection

            For Each e In Me
                clonedCollection.Add(e.Clone)
            Next

            Return clonedCollection
        End Function

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function

        ''' <summary>
        ''' Gives the manager only to the items present now. Items added later do not get it from
        ''' this call.
        ''' </summary>
        Friend Shadows Sub SetManager(manager As IEnumerationManager)
            For Each e In Me
                e.SetManager(manager)
            Next
        End Sub

        ''' <summary>
        ''' Compares FullKey ignoring case and returns the first match, or Nothing.
        ''' </summary>
        Public Function GetEnumerationFromFullKey(fullKey As String) As Enumeration
            For Each e In Me
                If String.Equals(e.FullKey, fullKey, StringComparison.InvariantCultureIgnoreCase) Then
                    Return e
                End If
            Next
            Return Nothing
        End Function

        Public Function GetEnumerationFromName(name As String) As Enumeration
            Return GetEnumerationFromName(name, StringComparison.InvariantCultureIgnoreCase)
        End Function

        Public Function GetEnumerationFromName(name As String, comparisonType As StringComparison) As Enumeration
            For Each e In Me
                If String.Equals(e.Name, name, comparisonType) Then
                    Return e
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first enumeration that satisfies every lookup entry, or Nothing. With
        ''' exactMembers set, the member counts must also be equal: two lookup entries skip an
        ''' enumeration that has three members.
        ''' </summary>
        Public Function GetEnumerationFromMembers(members As List(Of EnumMemberLookupInfo), exactMembers As Boolean) As Enumeration
            For Each e In Me
                If exactMembers AndAlso e.Members.Count <> members.Count Then Continue For

                Dim found As Boolean = True
                For Each lk In members
                    ' A numeric value takes priority. The member is found through the entry's
                    ' LookupMethod, and any text given must then equal that member's TextValue
                    ' exactly, case included.
                    If lk.NumericValue IsNot Nothing Then
                        Dim m = e.GetMemberFromNumericValue(lk.NumericValue, lk.LookupMethod)
                        If m Is Nothing Then found = False : Exit For
                        If lk.TextValue IsNot Nothing AndAlso Not String.Equals(m.TextValue, lk.TextValue) Then found = False : Exit For
                    Else
                        ' With no numeric value, the text only has to match some member,
                        ' case-sensitively. An entry with neither value matches any enumeration,
                        ' and an empty list with exactMembers False returns the first enumeration.
                        If lk.TextValue IsNot Nothing AndAlso Not e.Members.Any(Function(m) String.Equals(m.TextValue, lk.TextValue)) Then found = False : Exit For
                    End If
                Next
                If found Then Return e
            Next
            Return Nothing
        End Function

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' Subscribing after the base insert and unsubscribing before the base removal keeps the
        ''' handler attached only while the item is in the list.
        ''' </summary>
        Protected Overrides Sub OnInserted(index As Integer, value As Enumeration)
            MyBase.OnInserted(index, value)
            AddHandler value.PropertyChanged, AddressOf OnItemPropertyChanged
        End Sub

        Protected Overrides Sub OnRemoved(index As Integer, value As Enumeration)
            RemoveHandler value.PropertyChanged, AddressOf OnItemPropertyChanged
            MyBase.OnRemoved(index, value)
        End Sub

        Protected Overridable Sub OnItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Re-raises the change with this collection as sender and the item's position from
            ' IndexOf, passing on the old and new values.
            RaiseEvent ItemPropertyChanged(Me, New ItemPropertyChangedEventArgs(e.ModifiedObject, e.PropertyName, e, e.OldValue, e.NewValue, IndexOf(sender)))
        End Sub

#End Region

    End Class
End Namespace
