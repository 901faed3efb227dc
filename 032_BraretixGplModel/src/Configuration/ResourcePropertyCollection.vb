' Keeps a list of resource properties that can be looked up by name regardless of case, and
' re-raises each member's ValueChanged as one collection-level ResourcePropertyChanged event. The
' insert and remove hooks attach and detach the handler, so only properties currently in the list
' feed the collection event.
Imports Braretix.Shared.Properties

Namespace Configuration
    Public Class ResourcePropertyCollection
        Inherits Braretix.Shared.Collections.PowerList(Of ResourceProperty)

        Public Default ReadOnly Property Item(ByVal name As String) As ResourceProperty
            Get
                ' This is a linear scan that returns the first match. If two names differ only in
                ' case, the later one cannot be reached by name, and an unknown name returns
                ' Nothing.
                For Each prop In Me
                    If String.Equals(prop.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                        Return prop
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Event ResourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

        Protected Overrides Sub OnInserted(index As Integer, value As ResourceProperty)
            MyBase.OnInserted(index, value)
            ' The handler is attached after the base insert, so every property added through the
            ' list is forwarded.
            AddHandler value.ValueChanged, AddressOf OnResourcePropertyChanged
        End Sub

        Protected Overrides Sub OnRemoved(index As Integer, value As ResourceProperty)
            MyBase.OnRemoved(index, value)
            RemoveHandler value.ValueChanged, AddressOf OnResourcePropertyChanged
        End Sub

        Private Sub OnResourcePropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
            RaiseEvent ResourcePropertyChanged(sender, e)
        End Sub

        Public Function Contains(ByVal name As String) As Boolean
            Return Me(name) IsNot Nothing
        End Function
    End Class
End Namespace
