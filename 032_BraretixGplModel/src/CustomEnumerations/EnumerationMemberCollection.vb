' Holds the members of an enumeration, which are either fixed values or ranges. Members are found
' by their TextValue, ignoring case. The list can be sorted by numeric position. Members that
' report their own property changes are subscribed while they are in the list, and those changes
' are re-raised as ItemPropertyChanged with the member's index.
Imports Braretix.Shared.Collections

Namespace CustomEnumerations
Public Class EnumerationMemberCollection
    Inherits PowerList(Of IEnumerationMember)
    Implements INotifyItemPropertyChangedCollection


#Region " Events "

    Public Event ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) Implements INotifyItemPropertyChangedCollection.ItemPropertyChanged

#End Region

#Region " Properties "

    ''' <summary>
    ''' The string key is the member's TextValue, matched ignoring case. Returns Nothing when no
    ''' member has that text.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(name As String) As IEnumerationMember
        Get
            Dim index As Integer = IndexOf(name)

            If index = -1 Then Return Nothing
            Return MyBase.Item(index)
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The first match wins. Returns -1 when no member has that text.
    ''' </summary>
    Public Overloads Function IndexOf(name As String) As Integer
        For i As Integer = 0 To Count - 1
            If String.Equals(Item(i).TextValue, name, StringComparison.InvariantCultureIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Public Overloads Function Contains(name As String) As Boolean
        Return IndexOf(name) <> -1
    End Function

    ''' <summary>
    ''' Reorders the list in place using the value comparer below.
    ''' </summary>
    Public Sub SortByValue()
        Sort(AddressOf OnSortMembersByValue)
    End Sub

    ''' <summary>
    ''' Fixed members compare by NumericValue and ranges by StartValue. Any other member type keeps
    ''' the Double default of 0. For example, a fixed 5, a range starting at 2 and some other member
    ''' sort as other (0), range (2), fixed (5).
    ''' </summary>
    Private Function OnSortMembersByValue(memberX As IEnumerationMember, memberY As IEnumerationMember) As Integer
        Dim aValueX As Double
        If TypeOf memberX Is FixedValueEnumerationMember Then
            aValueX = DirectCast(memberX, FixedValueEnumerationMember).NumericValue
        ElseIf TypeOf memberX Is RangeEnumerationMember Then
            aValueX = DirectCast(memberX, RangeEnumerationMember).StartValue
        End If

        Dim aValueY As Double
        If TypeOf memberY Is FixedValueEnumerationMember Then
            aValueY = DirectCast(memberY, FixedValueEnumerationMember).NumericValue
        ElseIf TypeOf memberY Is RangeEnumerationMember Then
            aValueY = DirectCast(memberY, RangeEnumerationMember).StartValue
        End If

        Return System.Collections.Comparer.Default.Compare(aValueX, aValueY)
    End Function


#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Only members that implement INotifyPropertyChanged are subscribed. OnRemoved repeats the
    ''' same type check, so those handlers are detached again.
    ''' </summary>
    Protected Overrides Sub OnInserted(index As Integer, value As IEnumerationMember)
        MyBase.OnInserted(index, value)
        If TypeOf value Is INotifyPropertyChanged Then AddHandler DirectCast(value, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
    End Sub

    Protected Overrides Sub OnRemoved(index As Integer, value As IEnumerationMember)
        If TypeOf value Is INotifyPropertyChanged Then RemoveHandler DirectCast(value, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
        MyBase.OnRemoved(index, value)
    End Sub

    Protected Overridable Sub OnItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Forwards the change with this collection as sender and the member's index from IndexOf.
        RaiseEvent ItemPropertyChanged(Me, New ItemPropertyChangedEventArgs(e.ModifiedObject, e.PropertyName, e, e.OldValue, e.NewValue, IndexOf(sender)))
    End Sub

#End Region

End Class
End Namespace
