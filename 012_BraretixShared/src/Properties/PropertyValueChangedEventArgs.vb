' Carries one property change (property, old value, new value) and links it into a chain of events
' raised in response to one another. The second constructor stores the triggering event as
' SourceEvent and calls back into it to set that event's NextEvent. The chain can therefore be
' walked back to RootEvent and forward again from there. TreeNodeComponent walks it this way to
' find which node a change started on.
Namespace Properties

Public Class PropertyValueChangedEventArgs
    Inherits EventArgs

    Private m_Property As ObjectProperty
    Private m_SourceEvent As PropertyValueChangedEventArgs
    Private m_NextEvent As PropertyValueChangedEventArgs
    Private m_OldValue As Object
    Private m_NewValue As Object

    Public ReadOnly Property [Property] As ObjectProperty
        Get
            Return m_Property
        End Get
    End Property

    Public ReadOnly Property OldValue As Object
        Get
            Return m_OldValue
        End Get
    End Property

    Public ReadOnly Property NewValue As Object
        Get
            Return m_NewValue
        End Get
    End Property

    Public ReadOnly Property SourceEvent As PropertyValueChangedEventArgs
        Get
            Return m_SourceEvent
        End Get
    End Property

    ''' <summary>
    ''' Recursively follows SourceEvent links. For a chain A &lt;- B &lt;- C, C.RootEvent returns A,
    ''' and an event built with the first constructor is its own root.
    ''' </summary>
    Public ReadOnly Property RootEvent As PropertyValueChangedEventArgs
        Get
            If m_SourceEvent Is Nothing Then
                Return Me
            End If

            Return m_SourceEvent.RootEvent
        End Get
    End Property

    Public ReadOnly Property NextEvent As PropertyValueChangedEventArgs
        Get
            Return m_NextEvent
        End Get
    End Property

    ''' <summary>
    ''' Object.Equals treats two Nothing values as equal and otherwise defers to the old value's
    ''' Equals, so replacing a value with an equal one reports False.
    ''' </summary>
    Public Overridable ReadOnly Property ValueChanged As Boolean
        Get
            Return Not Object.Equals(m_OldValue, m_NewValue)
        End Get
    End Property

    Public Sub New(ByVal prop As ObjectProperty, ByVal oldValue As Object, ByVal newValue As Object)
        m_Property = prop
        m_OldValue = oldValue
        m_NewValue = newValue
    End Sub

    Public Sub New(ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangedEventArgs, ByVal oldValue As Object, ByVal newValue As Object)
        m_Property = prop
        m_SourceEvent = sourceEvent
        ' Links the source forward to this event. A source holds a single NextEvent, so a second
        ' event built from the same source replaces the link.
        If sourceEvent IsNot Nothing Then
            sourceEvent.SetSourceEvent(Me)
        End If
        m_OldValue = oldValue
        m_NewValue = newValue
    End Sub

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub SetSourceEvent(ByVal nextEvent As PropertyValueChangedEventArgs)
        m_NextEvent = nextEvent
    End Sub

End Class

End Namespace
