' Carries a pending property change before it is applied and, through CancelEventArgs, lets any
' handler veto it by setting Cancel. ReflectionMemberProperty.SetValue builds one, raises it, and
' writes the member only if Cancel is still False afterwards. Unlike the changed event, the
' chaining constructor stores only SourceEvent and sets no forward link, so these events can be
' walked back to the root but not forward.
Namespace Properties

Public Class PropertyValueChangingEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private m_Property As ObjectProperty
    Private m_SourceEvent As PropertyValueChangingEventArgs
    Private m_CurrentValue As Object
    Private m_NewValue As Object

    Public ReadOnly Property [Property] As ObjectProperty
        Get
            Return m_Property
        End Get
    End Property

    Public ReadOnly Property CurrentValue As Object
        Get
            Return m_CurrentValue
        End Get
    End Property

    Public ReadOnly Property NewValue As Object
        Get
            Return m_NewValue
        End Get
    End Property

    Public ReadOnly Property SourceEvent As PropertyValueChangingEventArgs
        Get
            Return m_SourceEvent
        End Get
    End Property

    ''' <summary>
    ''' Recurses through SourceEvent; an event with no source is its own root.
    ''' </summary>
    Public ReadOnly Property RootEvent As PropertyValueChangingEventArgs
        Get
            If m_SourceEvent Is Nothing Then
                Return Me
            End If

            Return m_SourceEvent.RootEvent
        End Get
    End Property

    ''' <summary>
    ''' True when the new value differs from the current one (Object.Equals), as ValueChanged of
    ''' the changed event.
    ''' </summary>
    Public Overridable ReadOnly Property ValueChanging As Boolean
        Get
            Return Not Object.Equals(m_CurrentValue, m_NewValue)
        End Get
    End Property

    Public Sub New(ByVal prop As ObjectProperty, ByVal currentValue As Object, ByVal newValue As Object)
        m_Property = prop
        m_CurrentValue = currentValue
        m_NewValue = newValue
    End Sub

    Public Sub New(ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangingEventArgs, ByVal currentValue As Object, ByVal newValue As Object)
        m_Property = prop
        ' Only the backward link is kept; nothing is set on the source event.
        m_SourceEvent = sourceEvent
        m_CurrentValue = currentValue
        m_NewValue = newValue
    End Sub

End Class

End Namespace
