' Re-raises the add and remove events of an inner resource tag observer for LogicalTreeTag, but
' only for tags named "dataTree" (ignoring case) whose path is not null or empty. A change to a
' tag's Data property becomes a removal for the old path followed by an addition for the new path,
' and each side is filtered on its own. The Notify methods build event args holding the resource,
' tag and path, then pass them to the public OnResourceTagAdded or OnResourceTagRemoved, which
' raise the events.
Namespace Configuration.IP
    Public Class LogicalTreeTagObserver
        Implements IDisposable

#Region " Fields "
        ''' <summary>
        ''' Makes Dispose run only once; later calls do nothing.
        ''' </summary>
        Private m_Disposed As Boolean

        ''' <summary>
        ''' WithEvents connects the Handles clauses below; setting the field to Nothing in Dispose
        ''' disconnects them.
        ''' </summary>
        Private WithEvents m_ResourceTagObserver As ResourceTagObserver(Of LogicalTreeTag)
#End Region

#Region " Events "
        Public Event ResourceTagAdded(ByVal sender As Object, ByVal e As LogicalTreeTagObserverEventArgs)

        Public Event ResourceTagRemoved(ByVal sender As Object, ByVal e As LogicalTreeTagObserverEventArgs)

#End Region

#Region " Constructor & Dispose "
        Public Sub New(ByVal resourceManager As ResourceManager)
            Me.m_ResourceTagObserver = New ResourceTagObserver(Of LogicalTreeTag)(resourceManager)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            If Not Me.m_Disposed Then
                ' The flag is set before the inner observer is disposed, so a re-entrant call
                ' returns at once.
                Me.m_Disposed = True
                Me.m_ResourceTagObserver.Dispose()
                Me.m_ResourceTagObserver = Nothing
            End If
        End Sub
#End Region

#Region " Private methods "
        ''' <summary>
        ''' The path reported is the tag's current Data value.
        ''' </summary>
        Private Sub OnResourceTagAdded(ByVal sender As Object, ByVal e As ResourceTagEventArgs(Of LogicalTreeTag)) Handles m_ResourceTagObserver.ResourceTagAdded
            If Me.ShouldNotifyTag(e.Tag) Then
                Me.NotifyResourceTagAdded(e.Resource, e.Tag)
            End If
        End Sub

        Private Sub OnResourceTagRemoved(ByVal sender As Object, ByVal e As ResourceTagEventArgs(Of LogicalTreeTag)) Handles m_ResourceTagObserver.ResourceTagRemoved
            If Me.ShouldNotifyTag(e.Tag) Then
                Me.NotifyResourceTagRemoved(e.Resource, e.Tag)
            End If
        End Sub

        Private Sub OnResourceTagPropertyChanged(ByVal sender As Object, ByVal e As ResourceTagPropertyChangedEventArgs(Of LogicalTreeTag)) Handles m_ResourceTagObserver.ResourceTagPropertyChanged
            ' Only a real change of a LogicalTreeTag's Data property passes; other property
            ' changes are ignored.
            If e.ChangedEvent.RootEvent.ValueChanged AndAlso TypeOf e.ChangedEvent.RootEvent.Property.Owner Is LogicalTreeTag AndAlso String.Equals(e.ChangedEvent.RootEvent.Property.Name, NameOf(LogicalTreeTag.Data)) Then
                ' Example: on a dataTree tag, Data going from empty to "a/b" raises only added,
                ' while "a/b" to "c/d" raises removed("a/b") and then added("c/d").
                If Me.ShouldNotifyTag(e.Tag, CType(e.ChangedEvent.RootEvent.OldValue, String)) Then
                    Me.NotifyResourceTagRemoved(e.Resource, e.Tag, CType(e.ChangedEvent.RootEvent.OldValue, String))
                End If
                If Me.ShouldNotifyTag(e.Tag, CType(e.ChangedEvent.RootEvent.NewValue, String)) Then
                    Me.NotifyResourceTagAdded(e.Resource, e.Tag, CType(e.ChangedEvent.RootEvent.NewValue, String))
                End If
            End If
        End Sub

#End Region

#Region " Public methods "
        Public Function ShouldNotifyTag(ByVal tag As LogicalTreeTag) As Boolean
            Return Me.ShouldNotifyTag(tag, CType(tag.Data.Value, String))
        End Function

        Public Function ShouldNotifyTag(ByVal tag As LogicalTreeTag, ByVal path As String) As Boolean
            ' The name is read from tag.Name.Value; the path is checked separately so old and new
            ' Data values can be tested against the same tag.
            Return String.Equals(tag.Name.Value, "dataTree", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(path)
        End Function

        Public Sub NotifyResourceTagAdded(ByVal resource As AdvancedConfigurableResource, ByVal tag As LogicalTreeTag)
            Me.OnResourceTagAdded(Me, New LogicalTreeTagObserverEventArgs(resource, tag, CType(tag.Data.Value, String)))
        End Sub

        ''' <summary>
        ''' Used when the path to report differs from the tag's current Data value.
        ''' </summary>
        Public Sub NotifyResourceTagAdded(ByVal resource As AdvancedConfigurableResource, ByVal tag As LogicalTreeTag, ByVal path As String)
            Me.OnResourceTagAdded(Me, New LogicalTreeTagObserverEventArgs(resource, tag, path))
        End Sub

        ''' <summary>
        ''' The argument types select this public overload, not the private handler with the same
        ''' name.
        ''' </summary>
        Public Sub OnResourceTagAdded(ByVal sender As Object, ByVal e As LogicalTreeTagObserverEventArgs)
            RaiseEvent ResourceTagAdded(sender, e)
        End Sub

        Public Sub NotifyResourceTagRemoved(ByVal resource As AdvancedConfigurableResource, ByVal tag As LogicalTreeTag)
            Me.OnResourceTagRemoved(Me, New LogicalTreeTagObserverEventArgs(resource, tag, CType(tag.Data.Value, String)))
        End Sub

        ''' <summary>
        ''' Receives the old Data value in the change handler.
        ''' </summary>
        Public Sub NotifyResourceTagRemoved(ByVal resource As AdvancedConfigurableResource, ByVal tag As LogicalTreeTag, ByVal path As String)
            Me.OnResourceTagRemoved(Me, New LogicalTreeTagObserverEventArgs(resource, tag, path))
        End Sub

        Public Sub OnResourceTagRemoved(ByVal sender As Object, ByVal e As LogicalTreeTagObserverEventArgs)
            RaiseEvent ResourceTagRemoved(sender, e)
        End Sub
#End Region

    End Class
End Namespace
