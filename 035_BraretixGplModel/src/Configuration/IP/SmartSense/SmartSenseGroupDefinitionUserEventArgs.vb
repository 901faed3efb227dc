' Event data for a user starting or stopping use of a group definition. The base class holds the
' definition and the user, and the added and removed subclasses pass both to it and each add one
' flag. The flags are only stored here, so whoever raises the event decides whether the user
' counts as the first or the last.
Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' <see cref="SmartSenseGroupDefinition"/> user event data.
    ''' </summary>
    Public Class SmartSenseGroupDefinitionUserEventArgs
        Inherits EventArgs

        Private m_GroupDefinition As SmartSenseGroupDefinition
        Public ReadOnly Property GroupDefinition As SmartSenseGroupDefinition
            Get
                Return m_GroupDefinition
            End Get
        End Property

        Private m_User As ISmartSenseGroupDefinitionUser
        Public ReadOnly Property User As ISmartSenseGroupDefinitionUser
            Get
                Return m_User
            End Get
        End Property

        ''' <summary>
        ''' Neither argument is checked, so a Nothing definition or user reaches handlers as
        ''' Nothing.
        ''' </summary>
        Public Sub New(groupDefinition As SmartSenseGroupDefinition, user As ISmartSenseGroupDefinitionUser)
            m_GroupDefinition = groupDefinition
            m_User = user
        End Sub
    End Class

    ''' <summary>
    ''' Raised when a user starts using a group definition.
    ''' </summary>
    Public Class SmartSenseGroupDefinitionUserAddedEventArgs
        Inherits SmartSenseGroupDefinitionUserEventArgs

        ''' <summary>
        ''' Set once by the constructor and never written again, since the property has no setter.
        ''' </summary>
        Private m_IsFirstUser As Boolean
        Public ReadOnly Property IsFirstUser As Boolean
            Get
                Return m_IsFirstUser
            End Get
        End Property

        Public Sub New(groupDefinition As SmartSenseGroupDefinition, user As ISmartSenseGroupDefinitionUser, isFirstUser As Boolean)
            MyBase.New(groupDefinition, user)
            m_IsFirstUser = isFirstUser
        End Sub
    End Class

    ''' <summary>
    ''' Raised when a user stops using a group definition.
    ''' </summary>
    Public Class SmartSenseGroupDefinitionUserRemovedEventArgs
        Inherits SmartSenseGroupDefinitionUserEventArgs

        ''' <summary>
        ''' The counterpart of IsFirstUser for removals, with the same rule: its value is given by
        ''' whoever raises the event.
        ''' </summary>
        Private m_IsLastUser As Boolean
        Public ReadOnly Property IsLastUser As Boolean
            Get
                Return m_IsLastUser
            End Get
        End Property

        Public Sub New(groupDefinition As SmartSenseGroupDefinition, user As ISmartSenseGroupDefinitionUser, isLastUser As Boolean)
            MyBase.New(groupDefinition, user)
            m_IsLastUser = isLastUser
        End Sub
    End Class
End Namespace
