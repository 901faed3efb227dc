' Base event data shared by the user-added and user-removed events. It holds the custom image and
' the user involved, both set once by the constructor and never changed afterwards.
Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
Public Class SmartSenseCustomImageUserEventArgs
    Inherits System.EventArgs
    '* ====================================================================== *'

    Public ReadOnly Property CustomImage() As SmartSenseCustomImage
    '----------------------------------------------------------------------- *'
        Get
            Return m_CustomImage
        End Get
    End Property 'CustomImage

    Public ReadOnly Property User() As ISmartSenseCustomImageUser
    '----------------------------------------------------------------------- *'
        Get
            Return m_User
        End Get
    End Property 'User

    ''' <summary>
    ''' Either argument may be Nothing, since no check is made. Both values are stored as given.
    ''' </summary>
    Public Sub New(ByVal customImage As SmartSenseCustomImage, ByVal user As ISmartSenseCustomImageUser)
    '----------------------------------------------------------------------- *'
        m_CustomImage = customImage
        ' The user is stored by its interface type, so any ISmartSenseCustomImageUser
        ' implementation can be carried.
        m_User = user
    End Sub 'New

    Private m_CustomImage As SmartSenseCustomImage
    Private m_User As ISmartSenseCustomImageUser

End Class
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
