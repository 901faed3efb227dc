' Extends the changed event for list-valued properties by also carrying snapshots of the items
' involved on each side. Each constructor copies the given enumerables into fresh lists at
' construction time, so later edits to the sources do not alter what handlers see. A Nothing
' enumerable leaves the matching list Nothing. ValueChanged reports a change when the list values
' differ or, failing that, when the item snapshots differ as judged by CollectionTools.ListsEqual.
Imports Braretix.Shared.Tools

Namespace Properties

Public Class PropertyValueItemsChangedEventArgs
    Inherits PropertyValueChangedEventArgs

    Private m_OldItems As List(Of Object)
    Private m_NewItems As List(Of Object)

    Public ReadOnly Property OldItems As List(Of Object)
        Get
            Return m_OldItems
        End Get
    End Property

    Public ReadOnly Property NewItems As List(Of Object)
        Get
            Return m_NewItems
        End Get
    End Property

    Public Overrides ReadOnly Property ValueChanged As Boolean
        Get
            ' Even when the same list object is on both sides, the result is True if the snapshots
            ' differ, e.g. OldItems {a} and NewItems {b}.
            If MyBase.ValueChanged Then
                Return True
            End If

            Return Not CollectionTools.ListsEqual(m_OldItems, m_NewItems)
        End Get
    End Property

    Public Sub New(ByVal prop As ObjectProperty, ByVal oldValue As System.Collections.IList, ByVal oldItems As System.Collections.IEnumerable, ByVal newValue As System.Collections.IList, ByVal newItems As System.Collections.IEnumerable)
        MyBase.New(prop, oldValue, newValue)

        ' The source is enumerated immediately into a private copy, so a lazily evaluated sequence
        ' is forced here.
        If oldItems IsNot Nothing Then
            m_OldItems = New List(Of Object)
            For Each item In oldItems
                m_OldItems.Add(item)
            Next
        End If

        If newItems IsNot Nothing Then
            m_NewItems = New List(Of Object)
            For Each item In newItems
                m_NewItems.Add(item)
            Next
        End If
    End Sub


    Public Sub New(ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangedEventArgs, ByVal oldValue As System.Collections.IList, ByVal oldItems As System.Collections.IEnumerable, ByVal newValue As System.Collections.IList, ByVal newItems As System.Collections.IEnumerable)
        ' Goes through the chaining base constructor, so this event becomes the source's
        ' NextEvent.
        MyBase.New(prop, sourceEvent, oldValue, newValue)

        If oldItems IsNot Nothing Then
            m_OldItems = New List(Of Object)
            For Each item In oldItems
                m_OldItems.Add(item)
            Next
        End If

        If newItems IsNot Nothing Then
            m_NewItems = New List(Of Object)
            For Each item In newItems
                m_NewItems.Add(item)
            Next
        End If
    End Sub

End Class

End Namespace
