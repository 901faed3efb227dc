' Event data for a user added to a custom image. It adds a flag telling whether this user is the
' image's first.
Imports Braretix.Shared

Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
Public Class SmartSenseCustomImageUserAddedEventArgs
    Inherits SmartSenseCustomImageUserEventArgs
    '* ====================================================================== *'

    Public ReadOnly Property IsFirstUser() As Boolean
        '------------------------------------------------------------------ *'
        Get
            ' True when the collection held exactly one user right after the insertion, meaning it
            ' was empty before.
            Return m_IsFirstUser
        End Get
    End Property 'IsFirstUser

    ''' <summary>
    ''' The image and user go to the base class. SmartSenseCustomImage computes isFirstUser as
    ''' Users.Count = 1 after the insert.
    ''' </summary>
    Public Sub New(ByVal customImage As SmartSenseCustomImage, ByVal user As ISmartSenseCustomImageUser, ByVal isFirstUser As Boolean)
        MyBase.New(customImage, user)

        m_IsFirstUser = isFirstUser
    End Sub 'New

    Private m_IsFirstUser As Boolean

End Class
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
