' Holds the settings of a network variable binding as read-write properties over private fields. A
' caller creates one with New, changes only the settings it needs, and reads them back exactly as
' stored. No setting depends on another.
Namespace Lon
    ''' <summary>
    ''' Settings for a network variable binding; no property validates its value.
    ''' </summary>
    Public Class NetworkVariableBindingInfo
        ''' <summary>
        ''' Starts as UnacknowledgedRepeated because the constructor assigns it, not the enum's zero
        ''' value.
        ''' </summary>
        Private m_ServiceType As NetworkVariableLinkServiceType
        ''' <summary>
        ''' A Boolean field starts False, so True comes only from the constructor's assignment.
        ''' </summary>
        Private m_Authenticated As Boolean
        ''' <summary>
        ''' The constructor leaves this unset, so priority starts False.
        ''' </summary>
        Private m_Priority As Boolean
        ''' <summary>
        ''' The class fixes no unit for this or the other two timers, and each starts at zero.
        ''' </summary>
        Private m_RepeatTimer As Integer
        Private m_ReceiveTimer As Integer
        Private m_TransmitTimer As Integer
        ''' <summary>
        ''' Starts at zero, and any Integer, including a negative one, is stored unchanged.
        ''' </summary>
        Private m_Retries As Integer

        ''' <summary>
        ''' Defaults are unacknowledged repeated service with authentication on, priority off, and
        ''' all timers and the retry count zero.
        ''' </summary>
        Public Sub New()
            m_ServiceType = NetworkVariableLinkServiceType.UnacknowledgedRepeated
            m_Authenticated = True
        End Sub

        ''' <summary>
        ''' The setter also stores a value cast from a number that names no member of the enum.
        ''' </summary>
        Public Property ServiceType() As NetworkVariableLinkServiceType
            Get
                Return m_ServiceType
            End Get
            Set(ByVal value As NetworkVariableLinkServiceType)
                m_ServiceType = value
            End Set
        End Property

        Public Property Authenticated() As Boolean
            Get
                Return m_Authenticated
            End Get
            Set(ByVal value As Boolean)
                m_Authenticated = value
            End Set
        End Property

        Public Property Priority() As Boolean
            Get
                Return m_Priority
            End Get
            Set(ByVal value As Boolean)
                m_Priority = value
            End Set
        End Property

        ''' <summary>
        ''' Setting any one timer leaves the other two as they were.
        ''' </summary>
        Public Property RepeatTimer() As Integer
            Get
                Return m_RepeatTimer
            End Get
            Set(ByVal value As Integer)
                m_RepeatTimer = value
            End Set
        End Property

        Public Property ReceiveTimer() As Integer
            Get
                Return m_ReceiveTimer
            End Get
            Set(ByVal value As Integer)
                m_ReceiveTimer = value
            End Set
        End Property

        Public Property TransmitTimer() As Integer
            Get
                Return m_TransmitTimer
            End Get
            Set(ByVal value As Integer)
                m_TransmitTimer = value
            End Set
        End Property

        Public Property Retries() As Integer
            Get
                Return m_Retries
            End Get
            Set(ByVal value As Integer)
                m_Retries = value
            End Set
        End Property
    End Class
End Namespace
