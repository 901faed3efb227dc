' Event data for a user removed from a custom image. It adds a flag telling whether the image is
' now left without any users.
Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
Public Class SmartSenseCustomImageUserRemovedEventArgs
    Inherits SmartSenseCustomImageUserEventArgs
    '* ====================================================================== *'

    Public ReadOnly Property IsLastUser() As Boolean
        '------------------------------------------------------------------ *'
        Get
            ' True when the collection was empty right after the removal.
            Return m_IsLastUser
        End Get
    End Property 'IsLastUser

    ''' <summary>
    ''' The image and user go to the base class. SmartSenseCustomImage computes isLastUser as
    ''' Users.Count = 0 after the removal.
    ''' </summary>
    Public Sub New(ByVal customImage As SmartSenseCustomImage, ByVal user As ISmartSenseCustomImageUser, ByVal isLastUser As Boolean)
        MyBase.New(customImage, user)

        m_IsLastUser = isLastUser
    End Sub 'New

    Private m_IsLastUser As Boolean

End Class
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
