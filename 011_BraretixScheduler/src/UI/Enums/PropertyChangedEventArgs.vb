' Describes one property change as event data: the property's name, the object it belongs to, and
' its value before and after, all set by the constructor.
Namespace UI.Enums
    Public Class PropertyChangedEventArgs
        Inherits EventArgs

        Private m_Name As String
        ''' <summary>
        ''' Both values are typed as Object so any property type fits, and handlers must cast them
        ''' back.
        ''' </summary>
        Private m_OldValue As Object
        Private m_NewValue As Object
        Private m_Owner As Object

        Public ReadOnly Property Owner() As Object
            Get
                Return m_Owner
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property OldValue() As Object
            Get
                Return m_OldValue
            End Get
        End Property

        Public ReadOnly Property NewValue() As Object
            Get
                Return m_NewValue
            End Get
        End Property

        ''' <summary>
        ''' Constructor order is name, owner, old value, new value. The values cannot be changed
        ''' after construction.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal owner As Object, ByVal oldValue As Object, ByVal newValue As Object)
            ' Nothing is checked, so a null or empty name, owner or value is stored as given.
            m_Name = name
            m_Owner = owner
            m_OldValue = oldValue
            m_NewValue = newValue
        End Sub

    End Class

End Namespace
