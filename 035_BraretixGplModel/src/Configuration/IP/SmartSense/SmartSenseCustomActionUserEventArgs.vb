Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' <see cref="SmartSenseCustomAction"/> value event data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCustomActionUserAddedEventArgs
        Inherits SmartSenseCustomActionUserEventArgs

#Region "Properties"
        ''' <summary>
        ''' Flag indicating that the value is the first user of this custom action.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_IsFirstUser As Boolean
        ''' <summary>
        ''' Set by whoever raises the event; this class does not compute it.
        ''' </summary>
        Public ReadOnly Property IsFirstUser As Boolean
            Get
                Return m_IsFirstUser
            End Get
        End Property

#End Region ' Properties

#Region "Methods"
        ''' <summary>
        ''' The first-user flag is the only state added to the base event data.
        ''' </summary>
        Public Sub New(customAction As SmartSenseCustomAction, user As ISmartSenseCustomActionUser, isFirstUser As Boolean)
            MyBase.New(customAction, user)

            m_IsFirstUser = isFirstUser
        End Sub
#End Region ' Methods
    End Class

    ''' <summary>
    ''' <see cref="SmartSenseCustomAction"/> user event data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCustomActionUserEventArgs
        Inherits EventArgs

#Region "Properties"
        Private m_CustomAction As SmartSenseCustomAction
        Public ReadOnly Property CustomAction As SmartSenseCustomAction
            Get
                Return m_CustomAction
            End Get
        End Property

        ''' <summary>
        ''' The user.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_User As ISmartSenseCustomActionUser
        Public ReadOnly Property User As ISmartSenseCustomActionUser
            Get
                Return m_User
            End Get
        End Property
#End Region ' Properties

#Region "Methods"
        Public Sub New(customAction As SmartSenseCustomAction, user As ISmartSenseCustomActionUser)
            m_CustomAction = customAction
            m_User = user
        End Sub
#End Region ' Methods
    End Class

    ''' <summary>
    ''' <see cref="SmartSenseCustomAction"/> user event data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCustomActionUserRemovedEventArgs
        Inherits SmartSenseCustomActionUserEventArgs

#Region "Properties"
        ''' <summary>
        ''' Flag indicating that the value is the latest user of this custom action.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_IsLastUser As Boolean
        ''' <summary>
        ''' Set by the raiser and only meaningful for removal; no value is computed here.
        ''' </summary>
        Public ReadOnly Property IsLastUser As Boolean
            Get
                Return m_IsLastUser
            End Get
        End Property
#End Region ' Properties

#Region "Methods"
        ''' <summary>
        ''' The last-user flag is the only state added to the base event data.
        ''' </summary>
        Public Sub New(customAction As SmartSenseCustomAction, user As ISmartSenseCustomActionUser, isLastUser As Boolean)
            MyBase.New(customAction, user)

            m_IsLastUser = isLastUser
        End Sub
#End Region ' Methods
    End Class
End Namespace
