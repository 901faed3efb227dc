' Stand-in for Infragistics.Shared (the commercial Infragistics base library): the called members only.
Imports System.ComponentModel

Namespace Infragistics.Shared

    ''' <summary>Base of the Infragistics sub-objects: a Tag and a change notification.</summary>
    Public MustInherit Class SubObjectBase
        Public Overridable Property Tag As Object
        ''' <summary>
        ''' The event carries no change details in this stub. In Infragistics it hands on a
        ''' PropChangeInfo naming the property that changed.
        ''' </summary>
        Public Event SubObjectPropChanged As EventHandler
        Protected Overridable Sub NotifyPropChange()
            RaiseEvent SubObjectPropChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A sub-object with a key, the name the collections find it by.</summary>
    Public MustInherit Class KeyedSubObjectBase
        Inherits SubObjectBase
        Public Overridable Property Key As String
        Public Overrides Function ToString() As String
            Return Key
        End Function
    End Class

    Public Interface ISelectableItem
    End Interface

    ''' <summary>A span of date and time parts, added to a date by <see cref="Add"/>.</summary>
    Public Class DateTimeIncrement
        Public Sub New()
        End Sub
        Public Sub New(years As Integer, months As Integer, days As Integer, hours As Integer, minutes As Integer, seconds As Integer)
            Me.Years = years : Me.Months = months : Me.Days = days
            Me.Hours = hours : Me.Minutes = minutes : Me.Seconds = seconds
        End Sub
        Public Property Years As Integer
        Public Property Months As Integer
        Public Property Days As Integer
        Public Property Hours As Integer
        Public Property Minutes As Integer
        Public Property Seconds As Integer
        Public Function Add(value As Date) As Date
            Return value.AddYears(Years).AddMonths(Months).AddDays(Days).AddHours(Hours).AddMinutes(Minutes).AddSeconds(Seconds)
        End Function
    End Class

    ''' <summary>A keyed collection: by index or by key, enumerable.</summary>
    Public Class KeyedSubObjectsCollectionBase(Of T As KeyedSubObjectBase)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Public Event CollectionChanged As EventHandler

        Default Public Overloads ReadOnly Property Item(key As String) As T
            Get
                For Each i In Me
                    If String.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
                Next
                Throw New ArgumentException("Key not found: " & key)
            End Get
        End Property

        Default Public Overloads Property Item(index As Integer) As T
            Get
                Return MyBase.Item(index)
            End Get
            Set(value As T)
                MyBase.Item(index) = value
            End Set
        End Property

        Public Function Exists(key As String) As Boolean
            Return IndexOf(key) >= 0
        End Function

        Public Overloads Function IndexOf(key As String) As Integer
            For i = 0 To Count - 1
                If String.Equals(Me(i).Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Overloads Sub Remove(key As String)
            Dim i = IndexOf(key)
            If i >= 0 Then RemoveAt(i)
        End Sub

        Public Sub AddRange(items As IEnumerable(Of T))
            For Each i In items
                Add(i)
            Next
        End Sub

        Public ReadOnly Property All As Object()
            Get
                Return Me.Cast(Of Object).ToArray()
            End Get
        End Property

        ''' <summary>
        ''' Adds with no key check, so duplicate keys are kept and a lookup by key returns the first
        ''' one. Infragistics keyed collections refuse a duplicate key.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            OnItemAdded(item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item = Me(index)
            MyBase.RemoveItem(index)
            OnItemRemoved(item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            Dim items = Me.ToList()
            MyBase.ClearItems()
            For Each i In items
                OnItemRemoved(i)
            Next
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnItemAdded(item As T)
        End Sub

        Protected Overridable Sub OnItemRemoved(item As T)
        End Sub
    End Class

End Namespace
